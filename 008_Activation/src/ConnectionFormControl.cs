/*
 * Edits a connection's server address and proxy settings. LoadConfiguration pushes a PfeConnection
 * into the controls through the properties. The radio-button and checkbox event handlers then
 * update the proxySource and authenticationSource fields and enable, disable or clear the nested
 * panels. SaveConfiguration reads the properties back into a fresh ProxyConfiguration. The
 * ProxySource and AuthenticationSource setters only check controls, so their backing fields change
 * solely through those handlers.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Activation.ProxyOptions;
namespace Activation
{
	internal class ConnectionFormControl : UserControl
	{

	#region object globals

		/// <summary>
		/// Holds the ProxySource of whichever proxy radio button is checked; only
		/// ProxyOption_CheckedChanged writes it.
		/// </summary>
		private ProxyType proxySource;
		/// <summary>
		/// Written by Authentication_Changed; it is ProxyAuth.None whenever the authentication
		/// checkbox is unchecked or disabled.
		/// </summary>
		private ProxyAuth authenticationSource;

		#endregion

	#region Control event handlers

       private System.ComponentModel.IContainer components;
		private TextBox uiPFEServer;
		private Label uiLabelPFEServer;
		private GroupBox uiGroupProxyMain;
		private CheckBox uiAuthenticationCheckBox;
		private Panel uiGroupAuthenticationOptions;
		private Panel uiGroupCredentials;
		private ComboBox uiCredentialType;
		private TextBox uiAuthenticationDomain;
		private TextBox uiAuthenticationPassword;
		private TextBox uiAuthenticationUsername;
		private Label uiLabelDomain;
		private Label uiLabelPassword;
		private Label uiLabelUsername;
		private Label uiLabelCredentialType;
		private Panel uiGroupProxyOptions;
		private Panel uiGroupCustomProxy;
		private Label uiLabelProxyPort;
		private Label uiLabelProxyServer;
		private TextBox uiProxyServer;
        
		internal Button okButton;
		private MaskedTextBox uiProxyPort;
		private Button uiLoadUserCredentials;

       private ProxyTypeRadioButton uiProxyOptionCustom;

       private ProxyTypeRadioButton uiProxyOptionWindows;

       private ProxyTypeRadioButton uiProxyOptionNone;

       private ProxyAuthRadioButton uiAuthenticationOptionDefault;

       private ProxyAuthRadioButton uiAuthenticationOptionCustom;

        /// <summary>
        /// The combobox holds enum names as strings, so the CredentialType getter and setter
        /// convert through names rather than values.
        /// </summary>
        private void InitializeCredentialTypes()
        {
            // Populates the credential type combobox
            uiCredentialType.DataSource = Enum.GetNames(typeof(ProxyCredential));
        }

		#endregion

	#region Public Properties
		
		internal string PfeServer 
		{ 
			get 
			{
				return uiPFEServer.Text;
			}
			set 
			{
				uiPFEServer.Text =  value ?? string.Empty;
			}
		}
		
		internal ProxyType ProxySource
		{
			get 
			{
				return proxySource;
			}
			set 
			{
				// Checking a radio button raises CheckedChanged, and that handler updates
				// proxySource; any value other than Windows or Custom selects None.
				switch (value)
				{
                    case ProxyType.Windows:

						uiProxyOptionWindows.Checked = true;
						break;
                    case ProxyType.Custom:

						uiProxyOptionCustom.Checked = true;
						break;
					default:
						uiProxyOptionNone.Checked = true;
						break;
				}
			}
		}	
		
		internal string ProxyServer 
		{ 
			get 
			{
				return uiProxyServer.Text;
			}
			set 
			{
				uiProxyServer.Text = value ?? string.Empty;
			}
		}	
	
		internal string ProxyPort 
		{ 
			get 
			{
				return uiProxyPort.Text;
			}
			set 
			{
				// TryParse leaves 0 on failure, so text such as "abc", "0" or "-5" shows as empty,
				// while "8080" shows as "8080".
				var port  = default(int);
				int.TryParse(value, out port);
                
				uiProxyPort.Text = port > 0 ? port.ToString() : string.Empty;
			}
		}	

		internal ProxyAuth AuthenticationSource
		{
			get 
			{
				return authenticationSource;
			}
			set 
			{
				// The checkbox is set first because checking it runs Authentication_Changed, which
				// enables the options panel and checks Default. Checking Custom afterwards then
				// overrides that default.
				switch (value)
				{
                    case ProxyAuth.Default:

						uiAuthenticationCheckBox.Checked = true;
						uiAuthenticationOptionDefault.Checked = true;
						break;
					case ProxyAuth.Custom:
						
						uiAuthenticationCheckBox.Checked = true;
						uiAuthenticationOptionCustom.Checked = true;
						break;
					default:
						
						uiAuthenticationCheckBox.Checked = false;
						break;
				}
			}
		}	
		
		internal ProxyCredential CredentialType
		{
			get
			{
                // SelectedValue is an enum name string from the data source, parsed back into
                // ProxyCredential.
                return (ProxyCredential)Enum.Parse(typeof(ProxyCredential), uiCredentialType.SelectedValue.ToString());
			}
			set
			{
				uiCredentialType.SelectedItem = Enum.GetName(typeof(ProxyCredential), value);
			}
		}			

		internal string ProxyUser 
		{ 
			get 
			{
				return uiAuthenticationUsername.Text;
			}
			set 
			{
				uiAuthenticationUsername.Text = value;
			}
		}	
	
		internal string ProxyPassword 
		{ 
			get 
			{
				return uiAuthenticationPassword.Text;
			}
			set 
			{
				uiAuthenticationPassword.Text = value;
			}
		}	
	
		internal string ProxyDomain 
		{ 
			get 
			{
				return uiAuthenticationDomain.Text;
			}
			set 
			{
				uiAuthenticationDomain.Text = value;
			}
		}	

		#endregion

	#region Public Methods

		#region ID Card
		
		/// <summary>
		/// Order matters here. ProxySource must come before server and port, because its handler
		/// clears those fields when the custom panel is disabled. It also enables the
		/// authentication checkbox, which AuthenticationSource needs. Credentials come last because
		/// choosing Custom resets them to CurrentUser and empty strings.
		/// </summary>
		internal void LoadConfiguration(PfeConnection connection)
		
		{
			PfeServer = connection.target.Address;
			
			ProxySource = connection.proxySettings.ProxyServerType;
			
			if(connection.proxySettings.ProxyServerType != ProxyType.None)
			{
				ProxyServer = connection.proxySettings.ProxyServer;
				
				ProxyPort = connection.proxySettings.ProxyPort.ToString();
				
				AuthenticationSource = connection.proxySettings.ProxyAuthenticationType;
				
				if(connection.proxySettings.ProxyAuthenticationType != ProxyAuth.None)
				{
					CredentialType = connection.proxySettings.ProxyCredentialType;
					
					ProxyUser = connection.proxySettings.ProxyUser;
					
					ProxyPassword = connection.proxySettings.ProxyPassword;
					
					ProxyDomain = connection.proxySettings.ProxyDomain;
				}
			}
		}

		
		/// <summary>
		/// A new ProxyConfiguration replaces the old one, so fields not written keep its defaults.
		/// Credentials are saved only for Custom authentication, and a port that fails to parse
		/// becomes 0.
		/// </summary>
		internal void SaveConfiguration(ref PfeConnection connection)
		
		{
			connection.proxySettings = new ProxyConfiguration();
			
			connection.target.Address = PfeServer;

			connection.proxySettings.ProxyServerType = ProxySource;
			
			if(ProxySource != ProxyType.None)
			{
				connection.proxySettings.ProxyServer = ProxyServer;
				
				int.TryParse(ProxyPort, out connection.proxySettings.ProxyPort);
				
				connection.proxySettings.ProxyAuthenticationType = AuthenticationSource;
								
				if(AuthenticationSource == ProxyAuth.Custom)
				{
					connection.proxySettings.ProxyCredentialType = CredentialType;
					
					connection.proxySettings.ProxyUser = ProxyUser;
					
					connection.proxySettings.ProxyPassword = ProxyPassword;
					
					connection.proxySettings.ProxyDomain = ProxyDomain;
				}
			}
		}

		#endregion

	#endregion

	#region Private Methods

		/// <summary>
		/// Only enabling resets the credential fields, to CurrentUser and empty strings; disabling
		/// leaves their text in place.
		/// </summary>
		private void SetCredentialsEnabled(bool enabled)
		{
			if((uiGroupCredentials.Enabled != enabled))
			{
				uiGroupCredentials.Enabled = enabled;
			}
			
			if(enabled)
			{
				CredentialType = ProxyCredential.CurrentUser;
				
				ProxyUser = string.Empty;
				
				ProxyPassword = string.Empty;
				
				ProxyDomain = string.Empty;
			}
		}

		/// <summary>
		/// This runs for both the button being unchecked and the one being checked, so the current
		/// choice is read from the panel. Disabling the authentication checkbox raises
		/// EnabledChanged, which resets authentication to None.
		/// </summary>
		private void ProxyOption_CheckedChanged(object sender, System.EventArgs e)
		{
			proxySource = ((ProxyTypeRadioButton)GetCheckedRadioButton(uiGroupProxyOptions)).ProxySource;
			
			uiGroupCustomProxy.Enabled = uiProxyOptionCustom.Checked;
			
			if((!uiGroupCustomProxy.Enabled))
			{
				ProxyServer = string.Empty;
				
				ProxyPort = string.Empty;
			}
			
			uiAuthenticationCheckBox.Enabled = uiProxyOptionNone.Checked == false;
		}

		/// <summary>
		/// This is wired to the checkbox's CheckedChanged and EnabledChanged, the options panel's
		/// EnabledChanged, and both authentication radios. Enabling the panel on the else branch
		/// re-enters this method, which then records the checked radio; checking Default re-enters
		/// it again.
		/// </summary>
		private void Authentication_Changed(object sender, System.EventArgs e)
		{
			if(uiAuthenticationCheckBox.Enabled && uiAuthenticationCheckBox.Checked)
			{
				if(uiGroupAuthenticationOptions.Enabled)
				{
					authenticationSource = ((ProxyAuthRadioButton)GetCheckedRadioButton(uiGroupAuthenticationOptions)).AuthenticationSource;
					
					if(uiAuthenticationOptionCustom.Checked)
					{
						if((!uiGroupCredentials.Enabled))
						{
							SetCredentialsEnabled(true);
						}
					}
					else
					{
						SetCredentialsEnabled(false);
					}
				}
				else
				{
					uiGroupAuthenticationOptions.Enabled = true;
					
					uiAuthenticationOptionDefault.Checked = true;
				}
			}
			else
			{
				authenticationSource = ProxyAuth.None;
				
				SetCredentialsEnabled(false);
				
				uiGroupAuthenticationOptions.Enabled = false;
			}
		}

		/// <summary>
		/// Checking Custom first may enable the credentials group and clear it, so the domain and
		/// user written afterwards are kept.
		/// </summary>
		private void uiLoadUserCredentials_Click(object sender, System.EventArgs e)
		{
			uiAuthenticationOptionCustom.Checked = true;
			
			ProxyDomain = Environment.UserDomainName;
			
			ProxyUser = Environment.UserName;
		}

	#endregion

	#region Private Methods

		/// <summary>
		/// Searches only the container's direct children and returns the first checked RadioButton,
		/// or null if none is checked.
		/// </summary>
		private RadioButton GetCheckedRadioButton(Control container)
		{
		    var e = container.Controls.GetEnumerator();
		    while (e.MoveNext())
		    {
                RadioButton radioButton = e.Current as RadioButton;
				if((radioButton != null))
				{
					if((radioButton.Checked))
					{
						return radioButton;
					}
				}

		    }

			return null;
		}
		
		/// <summary>
		/// Moves focus forward from the given control, including nested controls, and wraps around
		/// at the end; a null control does nothing.
		/// </summary>
		private void FocusNextControl(Control control = null)
		{
			if((control != null))
			{
				this.SelectNextControl(control, true, true, true, true);
			}
		}

	#endregion
		
		
		#region constructors/destructors
		/// <summary>
		/// InitializeComponent must run first because it creates the combobox that
		/// InitializeCredentialTypes binds.
		/// </summary>
		public ConnectionFormControl()
		{
			InitializeComponent();
			InitializeCredentialTypes();
		}
		
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			
			base.Dispose(disposing);
		}
		
		#endregion

		/// <summary>
		/// Starts with None checked, and with the custom proxy panel, authentication checkbox,
		/// authentication options and credentials all disabled. The port mask "09999" takes one
		/// required digit and up to four optional ones.
		/// </summary>
		private void InitializeComponent()
		{
            this.okButton = new System.Windows.Forms.Button();
            this.uiPFEServer = new System.Windows.Forms.TextBox();
            this.uiLabelPFEServer = new System.Windows.Forms.Label();
            this.uiGroupProxyMain = new System.Windows.Forms.GroupBox();
            this.uiAuthenticationCheckBox = new System.Windows.Forms.CheckBox();
            this.uiGroupAuthenticationOptions = new System.Windows.Forms.Panel();
            this.uiLoadUserCredentials = new System.Windows.Forms.Button();
            this.uiGroupCredentials = new System.Windows.Forms.Panel();
            this.uiCredentialType = new System.Windows.Forms.ComboBox();
            this.uiAuthenticationDomain = new System.Windows.Forms.TextBox();
            this.uiAuthenticationPassword = new System.Windows.Forms.TextBox();
            this.uiAuthenticationUsername = new System.Windows.Forms.TextBox();
            this.uiAuthenticationOptionCustom = new Activation.ProxyAuthRadioButton();
            this.uiAuthenticationOptionDefault = new Activation.ProxyAuthRadioButton();
            this.uiLabelDomain = new System.Windows.Forms.Label();
            this.uiLabelPassword = new System.Windows.Forms.Label();
            this.uiLabelUsername = new System.Windows.Forms.Label();
            this.uiLabelCredentialType = new System.Windows.Forms.Label();
            this.uiGroupProxyOptions = new System.Windows.Forms.Panel();
            this.uiGroupCustomProxy = new System.Windows.Forms.Panel();
            this.uiProxyPort = new System.Windows.Forms.MaskedTextBox();
            this.uiLabelProxyPort = new System.Windows.Forms.Label();
            this.uiLabelProxyServer = new System.Windows.Forms.Label();
            this.uiProxyOptionCustom = new Activation.ProxyTypeRadioButton();
            this.uiProxyOptionNone = new Activation.ProxyTypeRadioButton();
            this.uiProxyOptionWindows = new Activation.ProxyTypeRadioButton();
            this.uiProxyServer = new System.Windows.Forms.TextBox();
            this.uiGroupProxyMain.SuspendLayout();
            this.uiGroupAuthenticationOptions.SuspendLayout();
            this.uiGroupCredentials.SuspendLayout();
            this.uiGroupProxyOptions.SuspendLayout();
            this.uiGroupCustomProxy.SuspendLayout();
            this.SuspendLayout();
            // 
            // okButton
            // 
            this.okButton.AccessibleName = "";
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(218, 357);
            this.okButton.Name = "OKButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 80;
            this.okButton.Text = "OK";
            this.okButton.UseVisualStyleBackColor = true;
            // 
            // uiPFEServer
            // 
            this.uiPFEServer.Location = new System.Drawing.Point(85, 13);
            this.uiPFEServer.Name = "uiPFEServer";
            this.uiPFEServer.Size = new System.Drawing.Size(202, 20);
            this.uiPFEServer.TabIndex = 10;
            // 
            // uiLabelPFEServer
            // 
            this.uiLabelPFEServer.AutoSize = true;
            this.uiLabelPFEServer.Location = new System.Drawing.Point(19, 16);
            this.uiLabelPFEServer.Name = "uiLabelPFEServer";
            this.uiLabelPFEServer.Size = new System.Drawing.Size(64, 13);
            this.uiLabelPFEServer.TabIndex = 9;
            this.uiLabelPFEServer.Text = "PFE Server:";
            // 
            // uiGroupProxyMain
            // 
            this.uiGroupProxyMain.Controls.Add(this.uiAuthenticationCheckBox);
            this.uiGroupProxyMain.Controls.Add(this.uiGroupAuthenticationOptions);
            this.uiGroupProxyMain.Controls.Add(this.uiGroupProxyOptions);
            this.uiGroupProxyMain.Location = new System.Drawing.Point(5, 39);
            this.uiGroupProxyMain.Name = "uiGroupProxyMain";
            this.uiGroupProxyMain.Size = new System.Drawing.Size(297, 312);
            this.uiGroupProxyMain.TabIndex = 20;
            this.uiGroupProxyMain.TabStop = false;
            this.uiGroupProxyMain.Text = "Proxy Settings";
            // 
            // uiAuthenticationCheckBox
            // 
            this.uiAuthenticationCheckBox.AutoSize = true;
            this.uiAuthenticationCheckBox.Enabled = false;
            this.uiAuthenticationCheckBox.Location = new System.Drawing.Point(15, 135);
            this.uiAuthenticationCheckBox.Name = "uiAuthenticationCheckBox";
            this.uiAuthenticationCheckBox.Size = new System.Drawing.Size(94, 17);
            this.uiAuthenticationCheckBox.TabIndex = 50;
            this.uiAuthenticationCheckBox.Text = "Authentication";
            this.uiAuthenticationCheckBox.UseVisualStyleBackColor = true;
            this.uiAuthenticationCheckBox.CheckedChanged += new System.EventHandler(this.Authentication_Changed);
            this.uiAuthenticationCheckBox.EnabledChanged += new System.EventHandler(this.Authentication_Changed);
            // 
            // uiGroupAuthenticationOptions
            // 
            this.uiGroupAuthenticationOptions.Controls.Add(this.uiAuthenticationOptionCustom);
            this.uiGroupAuthenticationOptions.Controls.Add(this.uiAuthenticationOptionDefault);
            this.uiGroupAuthenticationOptions.Controls.Add(this.uiLoadUserCredentials);
            this.uiGroupAuthenticationOptions.Controls.Add(this.uiGroupCredentials);
            this.uiGroupAuthenticationOptions.Enabled = false;
            this.uiGroupAuthenticationOptions.Location = new System.Drawing.Point(12, 152);
            this.uiGroupAuthenticationOptions.Name = "uiGroupAuthenticationOptions";
            this.uiGroupAuthenticationOptions.Size = new System.Drawing.Size(276, 160);
            this.uiGroupAuthenticationOptions.TabIndex = 55;
            this.uiGroupAuthenticationOptions.EnabledChanged += new System.EventHandler(this.Authentication_Changed);
            // 
            // uiAuthenticationOptionCustom
            // 
            this.uiAuthenticationOptionCustom.AuthenticationSource = Activation.ProxyOptions.ProxyAuth.Custom;
            this.uiAuthenticationOptionCustom.AutoSize = true;
            this.uiAuthenticationOptionCustom.Location = new System.Drawing.Point(18, 26);
            this.uiAuthenticationOptionCustom.Name = "uiAuthenticationOptionCustom";
            this.uiAuthenticationOptionCustom.Size = new System.Drawing.Size(60, 17);
            this.uiAuthenticationOptionCustom.TabIndex = 58;
            this.uiAuthenticationOptionCustom.TabStop = true;
            this.uiAuthenticationOptionCustom.Text = "Custom";
            this.uiAuthenticationOptionCustom.UseVisualStyleBackColor = true;
            this.uiAuthenticationOptionCustom.CheckedChanged += new System.EventHandler(this.Authentication_Changed);
            // 
            // uiAuthenticationOptionDefault
            // 
            this.uiAuthenticationOptionDefault.AuthenticationSource = Activation.ProxyOptions.ProxyAuth.Default;
            this.uiAuthenticationOptionDefault.AutoSize = true;
            this.uiAuthenticationOptionDefault.Checked = true;
            this.uiAuthenticationOptionDefault.Location = new System.Drawing.Point(18, 5);
            this.uiAuthenticationOptionDefault.Name = "uiAuthenticationOptionDefault";
            this.uiAuthenticationOptionDefault.Size = new System.Drawing.Size(59, 17);
            this.uiAuthenticationOptionDefault.TabIndex = 57;
            this.uiAuthenticationOptionDefault.TabStop = true;
            this.uiAuthenticationOptionDefault.Text = "Default";
            this.uiAuthenticationOptionDefault.UseVisualStyleBackColor = true;
            this.uiAuthenticationOptionDefault.CheckedChanged += new System.EventHandler(this.Authentication_Changed);
            // 
            // uiLoadUserCredentials
            // 
            this.uiLoadUserCredentials.Location = new System.Drawing.Point(132, 16);
            this.uiLoadUserCredentials.Name = "uiLoadUserCredentials";
            this.uiLoadUserCredentials.Size = new System.Drawing.Size(121, 22);
            this.uiLoadUserCredentials.TabIndex = 56;
            this.uiLoadUserCredentials.Text = "Load Current";
            this.uiLoadUserCredentials.UseVisualStyleBackColor = true;
            this.uiLoadUserCredentials.Click += new System.EventHandler(this.uiLoadUserCredentials_Click);
            // 
            // uiGroupCredentials
            // 
            this.uiGroupCredentials.Controls.Add(this.uiCredentialType);
            this.uiGroupCredentials.Controls.Add(this.uiAuthenticationDomain);
            this.uiGroupCredentials.Controls.Add(this.uiAuthenticationPassword);
            this.uiGroupCredentials.Controls.Add(this.uiAuthenticationUsername);
            this.uiGroupCredentials.Controls.Add(this.uiLabelDomain);
            this.uiGroupCredentials.Controls.Add(this.uiLabelPassword);
            this.uiGroupCredentials.Controls.Add(this.uiLabelUsername);
            this.uiGroupCredentials.Controls.Add(this.uiLabelCredentialType);
            this.uiGroupCredentials.Enabled = false;
            this.uiGroupCredentials.Location = new System.Drawing.Point(3, 44);
            this.uiGroupCredentials.Name = "uiGroupCredentials";
            this.uiGroupCredentials.Size = new System.Drawing.Size(270, 110);
            this.uiGroupCredentials.TabIndex = 60;
            // 
            // uiCredentialType
            // 
            this.uiCredentialType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.uiCredentialType.FormattingEnabled = true;
            this.uiCredentialType.Location = new System.Drawing.Point(129, 5);
            this.uiCredentialType.Name = "uiCredentialType";
            this.uiCredentialType.Size = new System.Drawing.Size(121, 21);
            this.uiCredentialType.TabIndex = 65;
            // 
            // uiAuthenticationDomain
            // 
            this.uiAuthenticationDomain.Location = new System.Drawing.Point(129, 84);
            this.uiAuthenticationDomain.Name = "uiAuthenticationDomain";
            this.uiAuthenticationDomain.Size = new System.Drawing.Size(121, 20);
            this.uiAuthenticationDomain.TabIndex = 68;
            // 
            // uiAuthenticationPassword
            // 
            this.uiAuthenticationPassword.Location = new System.Drawing.Point(129, 58);
            this.uiAuthenticationPassword.Name = "uiAuthenticationPassword";
            this.uiAuthenticationPassword.Size = new System.Drawing.Size(121, 20);
            this.uiAuthenticationPassword.TabIndex = 67;
            this.uiAuthenticationPassword.UseSystemPasswordChar = true;
            // 
            // uiAuthenticationUsername
            // 
            this.uiAuthenticationUsername.Location = new System.Drawing.Point(129, 32);
            this.uiAuthenticationUsername.Name = "uiAuthenticationUsername";
            this.uiAuthenticationUsername.Size = new System.Drawing.Size(121, 20);
            this.uiAuthenticationUsername.TabIndex = 66;
            // 
            // uiLabelDomain
            // 
            this.uiLabelDomain.AutoSize = true;
            this.uiLabelDomain.Location = new System.Drawing.Point(20, 87);
            this.uiLabelDomain.Name = "uiLabelDomain";
            this.uiLabelDomain.Size = new System.Drawing.Size(46, 13);
            this.uiLabelDomain.TabIndex = 32;
            this.uiLabelDomain.Text = "Domain:";
            // 
            // uiLabelPassword
            // 
            this.uiLabelPassword.AutoSize = true;
            this.uiLabelPassword.Location = new System.Drawing.Point(20, 61);
            this.uiLabelPassword.Name = "uiLabelPassword";
            this.uiLabelPassword.Size = new System.Drawing.Size(56, 13);
            this.uiLabelPassword.TabIndex = 31;
            this.uiLabelPassword.Text = "Password:";
            // 
            // uiLabelUsername
            // 
            this.uiLabelUsername.AutoSize = true;
            this.uiLabelUsername.Location = new System.Drawing.Point(20, 35);
            this.uiLabelUsername.Name = "uiLabelUsername";
            this.uiLabelUsername.Size = new System.Drawing.Size(58, 13);
            this.uiLabelUsername.TabIndex = 30;
            this.uiLabelUsername.Text = "Username:";
            // 
            // uiLabelCredentialType
            // 
            this.uiLabelCredentialType.AutoSize = true;
            this.uiLabelCredentialType.Location = new System.Drawing.Point(20, 9);
            this.uiLabelCredentialType.Name = "uiLabelCredentialType";
            this.uiLabelCredentialType.Size = new System.Drawing.Size(105, 13);
            this.uiLabelCredentialType.TabIndex = 29;
            this.uiLabelCredentialType.Text = "Authentication Type:";
            // 
            // uiGroupProxyOptions
            // 
            this.uiGroupProxyOptions.Controls.Add(this.uiProxyOptionCustom);
            this.uiGroupProxyOptions.Controls.Add(this.uiProxyOptionWindows);
            this.uiGroupProxyOptions.Controls.Add(this.uiProxyOptionNone);
            this.uiGroupProxyOptions.Controls.Add(this.uiGroupCustomProxy);
            this.uiGroupProxyOptions.Location = new System.Drawing.Point(12, 22);
            this.uiGroupProxyOptions.Name = "uiGroupProxyOptions";
            this.uiGroupProxyOptions.Size = new System.Drawing.Size(276, 107);
            this.uiGroupProxyOptions.TabIndex = 30;
            // 
            // uiProxyOptionCustom
            // 
            this.uiProxyOptionCustom.AutoSize = true;
            this.uiProxyOptionCustom.Location = new System.Drawing.Point(3, 49);
            this.uiProxyOptionCustom.Name = "uiProxyOptionCustom";
            this.uiProxyOptionCustom.ProxySource = Activation.ProxyOptions.ProxyType.Custom;
            this.uiProxyOptionCustom.Size = new System.Drawing.Size(148, 17);
            this.uiProxyOptionCustom.TabIndex = 35;
            this.uiProxyOptionCustom.TabStop = true;
            this.uiProxyOptionCustom.Text = "Use custom proxy settings";
            this.uiProxyOptionCustom.UseVisualStyleBackColor = true;
            this.uiProxyOptionCustom.CheckedChanged += new System.EventHandler(this.ProxyOption_CheckedChanged);
            // 
            // uiProxyOptionWindows
            // 
            this.uiProxyOptionWindows.AutoSize = true;
            this.uiProxyOptionWindows.Location = new System.Drawing.Point(3, 26);
            this.uiProxyOptionWindows.Name = "uiProxyOptionWindows";
            this.uiProxyOptionWindows.ProxySource = Activation.ProxyOptions.ProxyType.Windows;
            this.uiProxyOptionWindows.Size = new System.Drawing.Size(158, 17);
            this.uiProxyOptionWindows.TabIndex = 34;
            this.uiProxyOptionWindows.TabStop = true;
            this.uiProxyOptionWindows.Text = "Use Windows proxy settings";
            this.uiProxyOptionWindows.UseVisualStyleBackColor = true;
            this.uiProxyOptionWindows.CheckedChanged += new System.EventHandler(this.ProxyOption_CheckedChanged);
            // 
            // uiProxyOptionNone
            // 
            this.uiProxyOptionNone.AutoSize = true;
            this.uiProxyOptionNone.Checked = true;
            this.uiProxyOptionNone.Location = new System.Drawing.Point(3, 3);
            this.uiProxyOptionNone.Name = "uiProxyOptionNone";
            this.uiProxyOptionNone.ProxySource = Activation.ProxyOptions.ProxyType.None;
            this.uiProxyOptionNone.Size = new System.Drawing.Size(51, 17);
            this.uiProxyOptionNone.TabIndex = 33;
            this.uiProxyOptionNone.TabStop = true;
            this.uiProxyOptionNone.Text = "None";
            this.uiProxyOptionNone.UseVisualStyleBackColor = true;
            this.uiProxyOptionNone.CheckedChanged += new System.EventHandler(this.ProxyOption_CheckedChanged);
            // 
            // uiGroupCustomProxy
            // 
            this.uiGroupCustomProxy.Controls.Add(this.uiProxyPort);
            this.uiGroupCustomProxy.Controls.Add(this.uiLabelProxyPort);
            this.uiGroupCustomProxy.Controls.Add(this.uiLabelProxyServer);
            this.uiGroupCustomProxy.Controls.Add(this.uiProxyServer);
            this.uiGroupCustomProxy.Enabled = false;
            this.uiGroupCustomProxy.Location = new System.Drawing.Point(3, 72);
            this.uiGroupCustomProxy.Name = "uiGroupCustomProxy";
            this.uiGroupCustomProxy.Size = new System.Drawing.Size(270, 32);
            this.uiGroupCustomProxy.TabIndex = 43;
            // 
            // uiProxyPort
            // 
            this.uiProxyPort.Location = new System.Drawing.Point(207, 7);
            this.uiProxyPort.Mask = "09999";
            this.uiProxyPort.Name = "uiProxyPort";
            this.uiProxyPort.Size = new System.Drawing.Size(43, 20);
            this.uiProxyPort.TabIndex = 48;
            // 
            // uiLabelProxyPort
            // 
            this.uiLabelProxyPort.AutoSize = true;
            this.uiLabelProxyPort.Location = new System.Drawing.Point(177, 10);
            this.uiLabelProxyPort.Name = "uiLabelProxyPort";
            this.uiLabelProxyPort.Size = new System.Drawing.Size(29, 13);
            this.uiLabelProxyPort.TabIndex = 47;
            this.uiLabelProxyPort.Text = "Port:";
            // 
            // uiLabelProxyServer
            // 
            this.uiLabelProxyServer.AutoSize = true;
            this.uiLabelProxyServer.Location = new System.Drawing.Point(26, 10);
            this.uiLabelProxyServer.Name = "uiLabelProxyServer";
            this.uiLabelProxyServer.Size = new System.Drawing.Size(41, 13);
            this.uiLabelProxyServer.TabIndex = 45;
            this.uiLabelProxyServer.Text = "Server:";
            // 
            // uiProxyServer
            // 
            this.uiProxyServer.Location = new System.Drawing.Point(68, 7);
            this.uiProxyServer.Name = "uiProxyServer";
            this.uiProxyServer.Size = new System.Drawing.Size(100, 20);
            this.uiProxyServer.TabIndex = 46;
            // 
            // ConnectionFormControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.uiPFEServer);            
            this.Controls.Add(this.uiLabelPFEServer);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.uiGroupProxyMain);
            this.Name = "ConnectionFormControl";
            this.Size = new System.Drawing.Size(307, 391);
            this.uiGroupProxyMain.ResumeLayout(false);
            this.uiGroupProxyMain.PerformLayout();
            this.uiGroupAuthenticationOptions.ResumeLayout(false);
            this.uiGroupAuthenticationOptions.PerformLayout();
            this.uiGroupCredentials.ResumeLayout(false);
            this.uiGroupCredentials.PerformLayout();
            this.uiGroupProxyOptions.ResumeLayout(false);
            this.uiGroupProxyOptions.PerformLayout();
            this.uiGroupCustomProxy.ResumeLayout(false);
            this.uiGroupCustomProxy.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
	}	
}
