/*
 * A fixed dialog asking for one password, masked with '*' until Show Password is ticked. Enter and
 * Escape act as OK and Cancel, and GetPassword returns the typed text.
 */
using System;
using System.Windows.Forms;

namespace PaymentGateway
{
	internal class PasswordPromptForm : Form {
		private Button okButton;
		private Button cancelButton;
		private TextBox passwordTextBox;
		private Label passwordLabel;
		private CheckBox showPasswordCheckBox;
		private System.ComponentModel.IContainer components = null;

		public PasswordPromptForm() { InitializeComponent(); }
		public string GetPassword() { return passwordTextBox.Text; }

		private void showPasswordCheckBox_CheckedChanged(object sender, EventArgs e) {
			if (showPasswordCheckBox.Checked)
				passwordTextBox.PasswordChar = '\0';
			else
				passwordTextBox.PasswordChar = '*';
		}

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.passwordTextBox = new TextBox();
			this.passwordLabel = new Label();
			this.showPasswordCheckBox = new CheckBox();
			this.SuspendLayout();
			// 
			// okButton
			// 
			this.okButton.DialogResult = DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(260, 38);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(75, 23);
			this.okButton.TabIndex = 3;
			this.okButton.Text = "&OK";
			this.okButton.UseVisualStyleBackColor = true;
			// 
			// cancelButton
			// 
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.cancelButton.Location = new System.Drawing.Point(341, 38);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(75, 23);
			this.cancelButton.TabIndex = 4;
			this.cancelButton.Text = "&Cancel";
			this.cancelButton.UseVisualStyleBackColor = true;
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Location = new System.Drawing.Point(74, 12);
			this.passwordTextBox.Name = "passwordTextBox";
			this.passwordTextBox.Size = new System.Drawing.Size(342, 20);
			this.passwordTextBox.TabIndex = 1;
			this.passwordTextBox.PasswordChar = '*';
			// 
			// passwordLabel
			// 
			this.passwordLabel.AutoSize = true;
			this.passwordLabel.Location = new System.Drawing.Point(12, 15);
			this.passwordLabel.Name = "passwordLabel";
			this.passwordLabel.Size = new System.Drawing.Size(56, 13);
			this.passwordLabel.TabIndex = 0;
			this.passwordLabel.Text = "&Password:";
			// 
			// showPasswordCheckBox
			// 
			this.showPasswordCheckBox.AutoSize = true;
			this.showPasswordCheckBox.Location = new System.Drawing.Point(15, 38);
			this.showPasswordCheckBox.Name = "showPasswordCheckBox";
			this.showPasswordCheckBox.Size = new System.Drawing.Size(102, 17);
			this.showPasswordCheckBox.TabIndex = 2;
			this.showPasswordCheckBox.Text = "&Show Password";
			this.showPasswordCheckBox.UseVisualStyleBackColor = true;
			this.showPasswordCheckBox.CheckedChanged += new EventHandler(this.showPasswordCheckBox_CheckedChanged);
			// 
			// PasswordPromptForm
			// 
			this.AcceptButton = this.okButton;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(428, 73);
			this.Controls.Add(this.showPasswordCheckBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Name = "PasswordPromptForm";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Enter Password";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
