using System.Collections.Generic;

namespace App.Validation
{
    /// <summary>
    /// One OID read from a device, with its value as text and the status of the read.
    /// </summary>
    public class OidNode
    {
        public string OidString;
        public string Value;
        public OidConstants.Enum Status;

        public OidNode(string oidString, string value, OidConstants.Enum status)
        {
            OidString = oidString;
            Value = value;
            Status = status;
        }

        /// <summary>
        /// The value of a node read from a table of meter names.
        /// </summary>
        public string MeterName
        {
            get { return Value; }
        }
    }

    /// <summary>
    /// The nodes a walk returned, in order.
    /// </summary>
    public class NodeSet : List<OidNode>
    {
        public bool ContainsOid(string oid)
        {
            return this[oid] != null;
        }

        /// <summary>
        /// The first node with this OID, or null.
        /// </summary>
        public OidNode this[string oid]
        {
            get { return Find(node => node != null && node.OidString == oid); }
        }
    }

    /// <summary>
    /// A node under another name.
    /// </summary>
    public class NamedOid
    {
        public readonly string Name;
        public readonly OidNode Node;

        public NamedOid(string name, OidNode node)
        {
            Name = name;
            Node = node;
        }
    }
}
