/*
 * Radio button that stores a ProxySettings.ProxyType value, the proxy choice it represents when
 * checked.
 */
namespace Activation
{
	internal class ProxyTypeRadioButton : System.Windows.Forms.RadioButton
	{
		private ProxySettings.ProxyType proxySource;

		internal ProxyTypeRadioButton()
		{
		}

		internal ProxyTypeRadioButton(System.ComponentModel.IContainer container)
		{
			// The container then disposes this button along with itself.
			container.Add(this);
		}

		public ProxySettings.ProxyType ProxySource
		{
			get
			{
				return this.proxySource;
			}
			set
			{
				this.proxySource = value;
			}
		}
	}
}
