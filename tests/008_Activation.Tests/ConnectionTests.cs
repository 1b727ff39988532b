using Activation;
using Activation.ProxyOptions;
using Xunit;

public class ConnectionTests
{
    [Fact]
    public void ServerAddressSplitsIntoParts()
    {
        ServerInfo server = new ServerInfo("https://example.com/activation/");

        Assert.Equal("example.com", server.Hostname);
        Assert.Equal("www.example.com", server.InverseHostname);
        Assert.Equal(443, server.Port);
        Assert.Equal("https", server.Protocol);
        Assert.Equal("/activation/", server.Path);
    }

    [Fact]
    public void CustomProxySettingsSurviveLoadAndSave()
    {
        PfeConnection connection = new PfeConnection();
        connection.target.Address = "127.0.0.1";
        connection.proxySettings.ProxyServerType = ProxyType.Custom;
        connection.proxySettings.ProxyServer = "proxy.local";
        connection.proxySettings.ProxyPort = 8080;
        connection.proxySettings.ProxyAuthenticationType = ProxyAuth.Custom;
        connection.proxySettings.ProxyUser = "user";
        connection.proxySettings.ProxyPassword = "secret";
        connection.proxySettings.ProxyDomain = "dom";

        using (ConnectionFormControl control = new ConnectionFormControl())
        {
            control.LoadConfiguration(connection);
            PfeConnection saved = new PfeConnection();
            control.SaveConfiguration(ref saved);

            Assert.Equal("127.0.0.1", saved.target.Address);
            Assert.Equal(ProxyType.Custom, saved.proxySettings.ProxyServerType);
            Assert.Equal("proxy.local", saved.proxySettings.ProxyServer);
            Assert.Equal(8080, saved.proxySettings.ProxyPort);
            Assert.Equal(ProxyAuth.Custom, saved.proxySettings.ProxyAuthenticationType);
            Assert.Equal("user", saved.proxySettings.ProxyUser);
            Assert.Equal("secret", saved.proxySettings.ProxyPassword);
            Assert.Equal("dom", saved.proxySettings.ProxyDomain);

            connection.proxySettings.ProxyServerType = ProxyType.None;
            control.LoadConfiguration(connection);
            control.SaveConfiguration(ref saved);
            Assert.Equal(ProxyType.None, saved.proxySettings.ProxyServerType);
            Assert.Null(saved.proxySettings.ProxyServer);
            Assert.Equal(0, saved.proxySettings.ProxyPort);
        }
    }
}
