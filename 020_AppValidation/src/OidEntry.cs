namespace App.Validation
{
    /// <summary>
    /// The text columns of a row shown for an entry or a meter.
    /// </summary>
    public interface IDisplayRow
    {
        string Name { get; set; }
        string Description { get; set; }
        string Label { get; set; }
        OidConstants.Enum Status { get; set; }
    }

    public interface IReading<T>
    {
        T Value { get; }
    }

    /// <summary>
    /// A supply or alert entry read from a device: its level (Capacity) out of Total, and what it
    /// stands for.
    /// </summary>
    public class OidEntry : IDisplayRow
    {
        public OidKind Kind;
        public OidKind Category;
        public int TypeCode;
        public int Detail;
        public int Capacity;
        public int Total;
        public double Percent;
        public OidConstants.EntrySource Source;

        public string Name { get; set; }
        public string Description { get; set; }
        public string Label { get; set; }
        public OidConstants.Enum Status { get; set; }

        public OidEntry(OidKind category, int typeCode, int detail, int percent, string name, string description,
            int capacity, int total, OidConstants.Enum status)
            : this(typeCode, detail, name, capacity, total, status)
        {
            Category = category;
            Percent = percent;
            Description = description;
        }

        public OidEntry(int typeCode, int detail, string name, int capacity, int total, OidConstants.Enum status)
        {
            TypeCode = typeCode;
            Detail = detail;
            Name = name;
            Capacity = capacity;
            Total = total;
            Status = status;
        }

        public OidEntry(int typeCode, int detail, string name, int capacity, int total, OidConstants.EntrySource source)
            : this(typeCode, detail, name, capacity, total, OidConstants.Enum.Valid)
        {
            Source = source;
        }
    }
}
