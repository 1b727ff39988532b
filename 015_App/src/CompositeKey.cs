/*
 * Wraps a string value read from an SNMP OID entry and gives it a name. Equality and hashing both
 * use the same four fields (name, description, typed value and status), so keys that compare equal
 * also hash alike.
 */
namespace App
{
    /// <summary>
    /// A named text value read over SNMP.
    /// </summary>
    public class CompositeKey : TypedSnmpObject<string>
    {
        public CompositeKey(string name, OidEntry entry)
            : base(entry)
        {
            Name = name;
        }

        public override bool Equals(object o)
        {
            // Null and any object that is not a CompositeKey fail this cast and compare unequal.
            CompositeKey data = o as CompositeKey;

            if (data == null)
            {
                return false;
            }
            
            if (Name == data.Name)
            {
                if (Description == data.Description)
                {
                    if (TypedValue == data.TypedValue)
                    {
                        return Status == data.Status;
                    }
                }
            }

            return false;
        }

        public override int GetHashCode()
        {
            // Null fields hash as empty strings, so a null Name and an empty Name hash alike, even
            // though Equals treats them as different.
            return (Name ?? "").GetHashCode() + (Description ?? "").GetHashCode() +
                (TypedValue ?? "").GetHashCode() + Status.GetHashCode();
        }

        public override string ToString()
        {
            return string.Format(Resources.CommonResources.EventViewerConfigurationFormatSTring, Name,
                Description, TypedValue, Status);
        }
    }
}
