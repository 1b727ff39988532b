using System;
using System.Globalization;
using System.Text;

namespace App
{
    /// <summary>
    /// A value read over SNMP, typed as T, with its name, description and status.
    /// </summary>
    public class TypedSnmpObject<T>
    {
        public string Name;
        public string Description;
        public Common2.Enum Status;
        public object Value;

        public TypedSnmpObject()
        {
        }

        /// <summary>
        /// Takes name, description and status from the entry and converts its octet string value
        /// to T; a value that does not convert leaves Value unset and the status Failed.
        /// </summary>
        public TypedSnmpObject(OidEntry entry)
        {
            Name = entry.Name;
            Description = entry.Description;
            Status = entry.Status;
            if (entry.RawValue != null)
            {
                try
                {
                    Value = Convert.ChangeType(Encoding.ASCII.GetString(entry.RawValue).Trim(), typeof(T), CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    Status = Common2.Enum.Failed;
                }
            }
        }

        /// <summary>
        /// Value as T; the default of T while no value is set.
        /// </summary>
        public T TypedValue
        {
            get { return Value == null ? default(T) : (T)Value; }
        }
    }
}
