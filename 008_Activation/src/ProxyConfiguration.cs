using Activation.ProxyOptions;

namespace Activation
{
    /// <summary>
    /// The proxy settings of a PfeConnection, as ConnectionFormControl loads and saves them.
    /// </summary>
    internal class ProxyConfiguration
    {
        internal ProxyType ProxyServerType;
        internal string ProxyServer;
        internal int ProxyPort;
        internal ProxyAuth ProxyAuthenticationType;
        internal ProxyCredential ProxyCredentialType;
        internal string ProxyUser;
        internal string ProxyPassword;
        internal string ProxyDomain;
    }
}
