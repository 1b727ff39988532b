namespace App.Validation
{
    /// <summary>
    /// A meter count and its status; Add, Subtract and Sum derive counts from others.
    /// </summary>
    public class MeterExpression : IReading<decimal>, IDisplayRow
    {
        public decimal Value { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Label { get; set; }
        public OidConstants.Enum Status { get; set; }

        public MeterExpression()
        {
        }

        /// <summary>
        /// A good read whose value is not a number, and a missing node, are NotAvailable.
        /// </summary>
        public MeterExpression(OidNode node)
        {
            Status = OidConstants.Enum.NotAvailable;
            if (node == null) return;

            Name = node.OidString;
            decimal value;
            if (node.Status != OidConstants.Enum.Valid)
                Status = node.Status;
            else if (decimal.TryParse(node.Value, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out value))
            {
                Value = value;
                Status = OidConstants.Enum.Valid;
            }
        }

        /// <summary>
        /// A good read of zero or more.
        /// </summary>
        public bool IsValid()
        {
            return Status == OidConstants.Enum.Valid && Value >= 0;
        }

        /// <summary>
        /// Counts the valid operands, an invalid one as zero; NotAvailable when neither is valid.
        /// </summary>
        public static MeterExpression Add(MeterExpression a, MeterExpression b)
        {
            if (!a.IsValid() && !b.IsValid())
                return new MeterExpression { Status = OidConstants.Enum.NotAvailable };

            return new MeterExpression
            {
                Value = (a.IsValid() ? a.Value : 0) + (b.IsValid() ? b.Value : 0),
                Status = OidConstants.Enum.Valid
            };
        }

        /// <summary>
        /// Needs both valid and no negative result: 1200 minus 1150 is 50, 5 minus 8 NotAvailable.
        /// </summary>
        public static MeterExpression Subtract(MeterExpression a, MeterExpression b)
        {
            if (!a.IsValid() || !b.IsValid() || a.Value < b.Value)
                return new MeterExpression { Status = OidConstants.Enum.NotAvailable };

            return new MeterExpression { Value = a.Value - b.Value, Status = OidConstants.Enum.Valid };
        }

        public static MeterExpression Sum(params MeterExpression[] terms)
        {
            MeterExpression sum = new MeterExpression { Status = OidConstants.Enum.NotAvailable };
            foreach (MeterExpression term in terms)
                sum = Add(sum, term);
            return sum;
        }
    }
}
