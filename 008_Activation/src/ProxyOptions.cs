// The radio buttons name these enums as ProxySettings.ProxyType and ProxySettings.ProxyAuth, the
// designer code as Activation.ProxyOptions.*: one set of enums under both names.
global using ProxySettings = Activation.ProxyOptions;

namespace Activation.ProxyOptions
{
    public enum ProxyType
    {
        None,
        Windows,
        Custom
    }

    public enum ProxyAuth
    {
        None,
        Default,
        Custom
    }

    public enum ProxyCredential
    {
        CurrentUser
    }
}
