/*
 * Holds a decimal reading with a status, and Add or Subtract combine two readings into a new one
 * whose status says whether the result can be used. The result is Unknown only when both inputs
 * are Unknown. It carries a value with Success when both inputs are available, and is Failed
 * otherwise. Equals and GetHashCode work on name, description, the untyped Value and status.
 */
using System;

namespace App
{
    /// <summary>
    /// A decimal meter reading and its status.
    /// </summary>
    public class MeterReading : TypedSnmpObject<decimal>
    {
        public MeterReading()
            : base()
        {
        }

        public MeterReading(OidEntry entry)
            : base(entry)
        {
        }

        public static MeterReading Subtract(MeterReading dtd1, MeterReading dtd2)
        {
            MeterReading result = new MeterReading();

            // If only one side is Unknown, this branch is skipped. Unknown still counts as
            // available, so the next branch subtracts using that reading's TypedValue and marks
            // the result Success.
            if (dtd1.Status == Common2.Enum.Unknown && dtd2.Status == Common2.Enum.Unknown)
            {
                result.Status = Common2.Enum.Unknown;
            }
            else if (dtd1.IsAvailable() && dtd2.IsAvailable() && dtd1.TypedValue >= dtd2.TypedValue)
            {
                // Reached only when the difference cannot be negative: 10 - 4 gives 6 with
                // Success, while 4 - 10 falls through to Failed.
                result.Value = dtd1.TypedValue - dtd2.TypedValue;
                result.Status = Common2.Enum.Success;
            }
            else
            {
                result.Status = Common2.Enum.Failed;
            }

            return result;
        }

        public static MeterReading Add(MeterReading dtd1, MeterReading dtd2)
        {
            MeterReading result = new MeterReading();

            if (dtd1.Status == Common2.Enum.Unknown && dtd2.Status == Common2.Enum.Unknown)
            {
                result.Status = Common2.Enum.Unknown;
            }
            else if (dtd1.IsAvailable() && dtd2.IsAvailable())
            {
                // Unlike Subtract, there is no ordering check, so any two available readings add:
                // 3 + 4 gives 7 with Success.
                result.Value = dtd1.TypedValue + dtd2.TypedValue;
                result.Status = Common2.Enum.Success;
            }
            else
            {
                result.Status = Common2.Enum.Failed;
            }

            return result;
        }

        public bool IsAvailable()
        {
            // Treating Unknown as available means Unknown inputs do not by themselves make Add or
            // Subtract fail.
            return (IsPositive() || Status == Common2.Enum.Unknown);
        }

        public bool IsPositive()
        {
            // Zero passes this check because Math.Sign returns -1 only for negative values, so 0
            // with Success is positive here.
            return (Status == Common2.Enum.Success && Math.Sign(TypedValue) != -1);
        }

        public override bool Equals(object o)
        {
            MeterReading reading = o as MeterReading;

            if (reading == null)
            {
                return false;
            }

            if (Name == reading.Name)
            {
                // object.Equals handles a null Value on either side without throwing.
                if (Description == reading.Description && object.Equals(Value, reading.Value))
                {
                    return Status == reading.Status;
                }
            }

            return false;
        }

        public override int GetHashCode()
        {
            return (Name ?? "").GetHashCode() + (Description ?? "").GetHashCode() +
                (Value == null ? 0 : Value.GetHashCode()) + Status.GetHashCode();
        }

        public override string ToString()
        {
            return string.Format(Resources.CommonResources.EventViewerConfigurationFormatSTring, Name,
                Description, TypedValue, Status);
        }
    }
}
