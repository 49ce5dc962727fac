/*
 * A resizable dialog whose multiline text box starts with the constructor's text; callers read the
 * edited text back with GetData once it closes.
 */
using System;
using System.Windows.Forms;

namespace PaymentGateway
{
	internal class DataEntryForm:Form
	{
		private Button okButton;
		private Button cancelButton;
		private TextBox dataTextBox;

		public DataEntryForm(System.String text):base()
		{
			// The controls must exist before SetData writes to the text box.
			InitializeComponent();
			this.SetData(text);
		}

		private void InitializeComponent()
		{
			this.dataTextBox = new TextBox();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.SuspendLayout();
			// 
			// dataTextBox
			// 
			this.dataTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.dataTextBox.Location = new System.Drawing.Point(12, 12);
			this.dataTextBox.Multiline = true;
			this.dataTextBox.Name = "dataTextBox";
			this.dataTextBox.ScrollBars = ScrollBars.Both;
			this.dataTextBox.Size = new System.Drawing.Size(518, 286);
			this.dataTextBox.TabIndex = 0;
			// 
			// okButton
			// 
			this.okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.okButton.DialogResult = DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(374, 304);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(75, 23);
			this.okButton.TabIndex = 1;
			this.okButton.Text = "Ok";
			// 
			// cancelButton
			// 
			this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.cancelButton.Location = new System.Drawing.Point(455, 304);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new System.Drawing.Size(75, 23);
			this.cancelButton.TabIndex = 2;
			this.cancelButton.Text = "Cancel";
			// 
			// DataEntryForm
			// 
			this.ClientSize = new System.Drawing.Size(542, 339);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.dataTextBox);
			this.Name = "DataEntryForm";
			this.Text = "Enter Data";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		
		/// <summary>
		/// Use this method to get the value of the text field.
		/// </summary>
		public System.String GetData()
		{
			return this.dataTextBox.Text;
		}
		
		/// <summary>
		/// Use this method to set the value of the text field.
		/// </summary>
		public void SetData(System.String value)
		{
			this.dataTextBox.Text = value;
		}
	}
}
