/*
 * A fixed dialog that collects a username and a masked password, with Enter and Escape bound to OK
 * and Cancel. GetUsername and GetPassword read the fields after it closes.
 */
using System.Windows.Forms;

namespace PaymentGateway
{
	/// <summary>
	/// A simple UI component for retrieving a username and password from the user.
	/// </summary>
	internal sealed class UserChangeForm : Form
	{
		private Label usernameLabel;
		private TextBox usernameTextBox;
		private TextBox passwordTextBox;
		private Button okButton;
		private Button cancelButton;
		private Label passwordLabel;

		/// <summary> Returns the username entered by the user. </summary>
		public string GetUsername() {
			return usernameTextBox.Text;
		}
		
		/// <summary> Returns the password entered by the user. </summary>
		public string GetPassword() {
			return passwordTextBox.Text;
		}
		
		/// <summary>
		/// Replaces the title and captions with strings from these resource keys; with a null
		/// manager the built-in English texts stay. Call it after construction, since the controls
		/// must exist first.
		/// </summary>
		public void ApplyResources(System.Resources.ResourceManager rm) {
			if (rm != null) {
				Text = rm.GetString("Logon_Title");
				usernameLabel.Text = rm.GetString("Username");
				passwordLabel.Text = rm.GetString("Password");
				okButton.Text = rm.GetString("OK");
				cancelButton.Text = rm.GetString("Cancel");
			}
		}
		
		/// <summary> Constructor </summary>
		public UserChangeForm()
		{
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			this.usernameLabel = new Label();
			this.passwordLabel = new Label();
			this.usernameTextBox = new TextBox();
			this.passwordTextBox = new TextBox();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.SuspendLayout();
			// 
			// usernameLabel
			// 
			this.usernameLabel.AutoSize = true;
			this.usernameLabel.Location = new System.Drawing.Point(12, 15);
			this.usernameLabel.Name = "usernameLabel";
			this.usernameLabel.Size = new System.Drawing.Size(58, 13);
			this.usernameLabel.TabIndex = 0;
			this.usernameLabel.Text = "Username:";
			// 
			// passwordLabel
			// 
			this.passwordLabel.AutoSize = true;
			this.passwordLabel.Location = new System.Drawing.Point(12, 41);
			this.passwordLabel.Name = "passwordLabel";
			this.passwordLabel.Size = new System.Drawing.Size(56, 13);
			this.passwordLabel.TabIndex = 1;
			this.passwordLabel.Text = "Password:";
			// 
			// usernameTextBox
			// 
			this.usernameTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.usernameTextBox.Location = new System.Drawing.Point(76, 12);
			this.usernameTextBox.Name = "usernameTextBox";
			this.usernameTextBox.Size = new System.Drawing.Size(226, 20);
			this.usernameTextBox.TabIndex = 0;
			// 
			// passwordTextBox
			// 
			this.passwordTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.passwordTextBox.Location = new System.Drawing.Point(76, 38);
			this.passwordTextBox.Name = "passwordTextBox";
			this.passwordTextBox.PasswordChar = '*';
			this.passwordTextBox.Size = new System.Drawing.Size(226, 20);
			this.passwordTextBox.TabIndex = 1;
			// 
			// okButton
			// 
			this.okButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.okButton.DialogResult = DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(146, 64);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(75, 23);
			this.okButton.TabIndex = 3;
			this.okButton.Text = "OK";
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.cancelButton.Location = new System.Drawing.Point(227, 64);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(75, 23);
			this.cancelButton.TabIndex = 4;
			this.cancelButton.Text = "Cancel";
			// 
			// UserChangeForm
			// 
			this.AcceptButton = this.okButton;
			this.CancelButton = this.cancelButton;
			this.ClientSize = new System.Drawing.Size(314, 99);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.passwordTextBox);
			this.Controls.Add(this.usernameTextBox);
			this.Controls.Add(this.passwordLabel);
			this.Controls.Add(this.usernameLabel);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Name = "UserSelectorForm";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Enter a Username and Password";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
