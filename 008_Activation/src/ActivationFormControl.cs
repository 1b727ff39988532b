/*
 * Windows Forms user control that collects a server address and a PIN code, with an Activate
 * button that returns OK to a hosting dialog. Assigning either value, or the control changing
 * visibility, moves focus past fields that already hold text toward the button.
 */
namespace Activation
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    internal class ActivationFormControl : UserControl
    {
        private IContainer components;
        private Label serverLabel;
        private Label pinCodeLabel;
        private MaskedTextBox pinCodeTextBox;
        private TextBox serverTextBox;
        private BackgroundWorker backgroundWorker;
        internal Button activateButton;

        public ActivationFormControl()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Assigning null stores empty text, then refocuses.
        /// </summary>
        internal string Server
        {
            get
            {
                return this.serverTextBox.Text;
            }
            set
            {
                this.serverTextBox.Text = value ?? string.Empty;
                this.UpdateFocus();
            }
        }

        internal string PinCode
        {
            get
            {
                return this.pinCodeTextBox.Text;
            }
            set
            {
                this.pinCodeTextBox.Text = value ?? string.Empty;
                this.UpdateFocus();
            }
        }

        /// <summary>
        /// Both checks run in order, so with both fields filled the button ends up focused; with
        /// only the PIN filled, focus still lands on the button.
        /// </summary>
        private void UpdateFocus()
        {
            if (!string.IsNullOrEmpty(this.serverTextBox.Text))
            {
                this.pinCodeTextBox.Focus();
            }
            if (!string.IsNullOrEmpty(this.pinCodeTextBox.Text))
            {
                this.activateButton.Focus();
            }
        }

        private void OnVisibleChanged(object sender, EventArgs e)
        {
            this.UpdateFocus();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The mask uppercases input and requires eight alphanumeric characters around a hyphen.
        /// </summary>
        private void InitializeComponent()
        {
            this.backgroundWorker = new BackgroundWorker();
            this.serverLabel = new Label();
            this.pinCodeLabel = new Label();
            this.pinCodeTextBox = new MaskedTextBox();
            this.serverTextBox = new TextBox();
            this.activateButton = new Button();
            base.SuspendLayout();
            this.serverLabel.AutoSize = true;
            this.serverLabel.Location = new Point(15, 0x10);
            this.serverLabel.Name = "uiLabelServer";
            this.serverLabel.Size = new Size(0x29, 13);
            this.serverLabel.TabIndex = 0;
            this.serverLabel.Text = "Server:";
            this.pinCodeLabel.AutoSize = true;
            this.pinCodeLabel.Location = new Point(15, 0x2a);
            this.pinCodeLabel.Name = "uiLabelPinCode";
            this.pinCodeLabel.Size = new Size(0x38, 13);
            this.pinCodeLabel.TabIndex = 1;
            this.pinCodeLabel.Text = "PIN Code:";
            this.pinCodeTextBox.Location = new Point(0x60, 0x27);
            this.pinCodeTextBox.Mask = ">AAAA-AAAA";
            this.pinCodeTextBox.Name = "uiPinCode";
            this.pinCodeTextBox.Size = new Size(0x100, 20);
            this.pinCodeTextBox.TabIndex = 3;
            this.serverTextBox.Location = new Point(0x60, 13);
            this.serverTextBox.Name = "uiServer";
            this.serverTextBox.Size = new Size(0x100, 20);
            this.serverTextBox.TabIndex = 2;
            this.activateButton.DialogResult = DialogResult.OK;
            this.activateButton.Location = new Point(0x12, 0x41);
            this.activateButton.Name = "uiActivate";
            this.activateButton.Size = new Size(0x14e, 0x17);
            this.activateButton.TabIndex = 4;
            this.activateButton.Text = "Activate";
            this.activateButton.UseVisualStyleBackColor = true;
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.Controls.Add(this.activateButton);
            base.Controls.Add(this.serverTextBox);
            base.Controls.Add(this.pinCodeTextBox);
            base.Controls.Add(this.pinCodeLabel);
            base.Controls.Add(this.serverLabel);
            base.Name = "ActivationFormControl";
            base.Size = new Size(0x173, 98);
            base.VisibleChanged += new EventHandler(this.OnVisibleChanged);
            base.ResumeLayout(false);
            base.PerformLayout();
        }
    }
}
