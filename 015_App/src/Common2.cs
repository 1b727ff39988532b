namespace App.Common2
{
    /// <summary>
    /// The status of a value read over SNMP; a new value starts Unknown.
    /// </summary>
    public enum Enum
    {
        Unknown,
        Success,
        Failed
    }
}
