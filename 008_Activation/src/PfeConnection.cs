using DalmeBex.Common;

namespace Activation
{
    /// <summary>
    /// The PFE server a connection goes to and the proxy it goes through; ConnectionFormControl
    /// loads its fields from one and saves them back.
    /// </summary>
    internal class PfeConnection
    {
        internal static readonly Logger log = new Logger("Activation.PfeConnection", "NotSet");

        internal ServerTarget target = new ServerTarget();
        internal ProxyConfiguration proxySettings = new ProxyConfiguration();

        internal class ServerTarget
        {
            internal string Address;
        }
    }
}
