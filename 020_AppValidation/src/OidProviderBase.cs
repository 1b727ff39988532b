using System.Collections.Generic;

namespace App.Validation
{
    /// <summary>
    /// A reader of one device's OIDs through the handlers it is given. The first constructor
    /// argument is the device's address or description text, the second an option of the reader
    /// (colour device, extended meters).
    /// </summary>
    public abstract class OidProviderBase
    {
        protected OidProviderBase(string address, bool option, OidDelegates.FindHandler findHandler,
            OidDelegates.ExpandHandler expandHandler, string community = "public")
        {
            Address = address;
            Option = option;
            FindNode = findHandler;
            ExpandNodes = expandHandler;
            Community = community;
        }

        public string Address { get; private set; }
        public string Description { get { return Address; } }
        public bool Option { get; private set; }
        public bool IsColor { get { return Option; } }
        public string Community { get; private set; }
        protected string Target { get { return Community; } }
        protected OidDelegates.FindHandler FindNode { get; private set; }
        protected OidDelegates.FindHandler GetHandler { get { return FindNode; } }
        protected OidDelegates.ExpandHandler ExpandNodes { get; private set; }
        protected OidDelegates.ExpandHandler WalkHandler { get { return ExpandNodes; } }

        protected OidNode FindOid(string oid, string community)
        {
            return FindNode(oid, community);
        }

        protected NodeSet ExpandOid(string oid, string community)
        {
            return ExpandNodes(oid, community);
        }

        protected static bool IsValid(OidNode node)
        {
            return node != null && node.Status == OidConstants.Enum.Valid;
        }

        public virtual IEnumerable<OidEntry> Walk()
        {
            yield break;
        }

        public virtual IEnumerable<OidEntry> GetEntries()
        {
            yield break;
        }

        public virtual IEnumerable<OidEntry> GetRecords()
        {
            yield break;
        }
    }
}
