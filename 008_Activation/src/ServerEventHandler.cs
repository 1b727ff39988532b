using System.CodeDom.Compiler;

namespace Activation
{
    /// <param name="sender">The source of the event. </param>
    /// <param name="e">A <see cref="ProcessCompletedEventArgs" /> that contains the event data. </param>
    [GeneratedCode("System.Web.Services", "4.0.30319.33440")]
    public delegate void ServerEventHandler(
        object sender,
        ProcessCompletedEventArgs e);
}
