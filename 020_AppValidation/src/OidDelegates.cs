namespace App.Validation
{
    /// <summary>
    /// The SNMP reads a provider is given: FindHandler gets one OID, ExpandHandler walks the
    /// subtree under an OID; both with the community given.
    /// </summary>
    public class OidDelegates
    {
        public delegate OidNode FindHandler(string oid, string community);

        public delegate NodeSet ExpandHandler(string oid, string community);
    }
}
