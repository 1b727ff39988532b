/*
 * Radio button that stores a ProxySettings.ProxyAuth value, so a form can read which
 * authentication choice a checked button stands for.
 */
namespace Activation
{
    internal class ProxyAuthRadioButton : System.Windows.Forms.RadioButton
    {
        private ProxySettings.ProxyAuth auth;

        internal ProxyAuthRadioButton()
        {
        }

        internal ProxyAuthRadioButton(System.ComponentModel.IContainer container)
        {
            // Registering with the container ties this button's disposal to the container's own.
            container.Add(this);
        }

        public ProxySettings.ProxyAuth AuthenticationSource
        {
            get
            {
                return this.auth;
            }
            set
            {
                this.auth = value;
            }
        }
    }
}
