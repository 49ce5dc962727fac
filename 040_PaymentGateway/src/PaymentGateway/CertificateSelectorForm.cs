/*
 * A modal dialog that lets the user choose a certificate or key from the current-user store, the
 * local-machine store, a PFX file, a PEM or PPK key file, a public key or certificate file, or SSH
 * public key data. Store listings run through callbacks: the form passes itself as IOutputEvents
 * to CertificateStoreSettings, calls a listing or export method, gathers store names through
 * OnOutputText into storeNames and certificates through OnOutputFlag into certificates, then
 * copies them into a combo box or list view and empties the buffer. Each tab's handlers set
 * selectedCertificate and enable OK and Clear. GetSelectedCertificate returns that value.
 * SetSelectedCertificate maps a certificate's store type number to a tab and restores the
 * selection.
 */
using System;

using System.Windows.Forms;
using System.Collections;
using System.Globalization;

namespace PaymentGateway {
	internal class CertificateSelectorForm:Form, IOutputEvents {
		private static IFormatProvider invariantCulture = CultureInfo.InvariantCulture;
		/// <summary>
		/// Parses a day, abbreviated month name, four-digit year and 24-hour time with the
		/// invariant culture, then renders the short date in the current culture. Input that
		/// doesn't match that exact pattern throws FormatException, which leaves ListCertificates
		/// part way through.
		/// </summary>
		private static string FormatDate(string date) {
			return DateTime.ParseExact(date, "dd-MMM-yyyy HH:mm:ss", invariantCulture).ToShortDateString();
		}

		protected CheckBox ShowPasswordCheckBox;

		protected Button CancelBtn;
		protected Button OkButton;
		protected Button ClearButton;
		protected TabControl StoreTabs;
		protected TabPage SystemStoreTab;
		protected TabPage UserStoreTab;
		protected TabPage PfxFileTab;
		protected TabPage PemFileTab;
		protected TabPage PpkFileTab;
		protected TabPage PublicKeyTab;
		protected TabPage SshKeyTab;
		protected GroupBox SystemStoreGroup;
		protected GroupBox SystemCertificatesGroup;
		protected ComboBox SystemStoreCombo;
		protected ListView SystemCertificatesList;
		protected ColumnHeader SystemIssuedToColumn;
		protected ColumnHeader SystemIssuedByColumn;
		protected ColumnHeader SystemExpirationColumn;
		protected GroupBox UserCertificatesGroup;
		protected ListView UserCertificatesList;
		protected ColumnHeader UserIssuedToColumn;
		protected ColumnHeader UserIssuedByColumn;
		protected ColumnHeader UserExpirationColumn;
		protected GroupBox UserStoreGroup;
		protected ComboBox UserStoreCombo;
		protected GroupBox UserAccountGroup;
		protected GroupBox PfxCertificatesGroup;
		protected ListView PfxCertificatesList;
		protected ColumnHeader PfxIssuedToColumn;
		protected ColumnHeader PfxIssuedByColumn;
		protected ColumnHeader PfxExpirationColumn;
		protected GroupBox PfxFileGroup;
		protected Button PfxOpenButton;
		protected GroupBox PemKeyGroup;
		protected TextBox PemKeyTextBox;
		protected GroupBox PpkKeyGroup;
		protected TextBox PpkKeyTextBox;
		protected TextBox PfxLocationTextBox;
		protected GroupBox PublicKeyDataGroup;
		protected TextBox PublicKeyDataTextBox;
		protected GroupBox PublicKeyGroup;
		protected Button PublicKeyOpenButton;
		protected Button PublicKeyBrowseButton;
		protected TextBox PublicKeyPathTextBox;

		/// <summary>
		/// The dialog's result. Null means nothing is chosen.
		/// </summary>
		private Certificate2 selectedCertificate = null;
		private CertificateStoreSettings storeSettings = null;
		private UserAccounts userAccounts = null;
		/// <summary>
		/// Filled only while ExportStoreContents runs, through OnOutputFlag. It is cleared before
		/// and after each listing, so it holds nothing between calls.
		/// </summary>
		private System.Collections.ArrayList certificates = new System.Collections.ArrayList();
		/// <summary>
		/// Filled only while a store listing runs, through OnOutputText. It is cleared before and
		/// after LoadStoreNames copies it into a combo box.
		/// </summary>
		private System.Collections.ArrayList storeNames = new System.Collections.ArrayList();
		private System.Resources.ResourceManager resources;

		/// <summary>
		/// When true, certificates without a private key are dropped from listings, the public key
		/// and SSH tabs are removed, and the PEM browse filter offers private key files.
		/// </summary>
		private bool privateKeyOnly = false;

		public CertificateSelectorForm(bool privateKey) {
			this.privateKeyOnly = privateKey;
			InitializeComponent();
			// The form is passed as both arguments, so store listings and exports report back
			// through this form's IOutputEvents methods. This needs the controls from
			// InitializeComponent to exist first.
			this.storeSettings = new CertificateStoreSettings(this, this);
			this.userAccounts = new UserAccounts();
			if(this.privateKeyOnly) {
				Name = "PrivateKeySelectorForm";
				Text = "Select a Private Key";
				StoreTabs.TabPages.Remove(PublicKeyTab);
				StoreTabs.TabPages.Remove(SshKeyTab);
			}
			StoreTabs.SelectedTab = UserStoreTab;
			// Called directly so the user store names and the first store's certificates are
			// loaded when the form opens, whether or not setting SelectedTab raised the event.
			StoreTabs_SelectedIndexChanged(null, null);
		}

		public CertificateSelectorForm():this(false) { }

		protected OpenFileDialog FilePicker;

		protected Label CurrentUserLabel;
		protected Button ChangeUserButton;
		protected Label PfxPasswordLabel;
		protected TextBox PfxPasswordTextBox;
		protected Label PfxFileLabel;
		protected GroupBox PemFileGroup;
		protected Label PemPasswordLabel;
		protected TextBox PemPasswordTextBox;
		protected Label PemFileLabel;
		protected Button PemOpenButton;
		protected TextBox PemPathTextBox;
		protected Button PemBrowseButton;
		protected GroupBox PpkFileGroup;
		protected Label PpkPasswordLabel;
		protected TextBox PpkPasswordTextBox;
		protected Label PpkFileLabel;
		protected Button PpkOpenButton;
		protected TextBox PpkPathTextBox;
		protected Button PpkBrowseButton;
		protected GroupBox SshKeyGroup;
		protected TextBox SshKeyTextBox;
		protected GroupBox SshKeyPathGroup;
		protected Button SshOpenButton;
		protected Button SshBrowseButton;
		protected TextBox SshPathTextBox;

		/// <summary>
		/// Builds and lays out every control. OK and Clear start disabled until something is
		/// chosen. The PFX tab's Open button is wired to BrowseButton_Click, so picking a PFX file
		/// loads it straight away. The PEM, PPK, public key and SSH Open buttons go to
		/// OpenButton_Click. Tab order in StoreTabs is System, User, PFX, PEM, PPK, Public Key,
		/// SSH.
		/// </summary>
		private void InitializeComponent() {
			this.CancelBtn = new Button();
			this.OkButton = new Button();
			this.ClearButton = new Button();
			this.FilePicker = new OpenFileDialog();
			this.StoreTabs = new TabControl();
			this.UserStoreTab = new TabPage();
			this.UserAccountGroup = new GroupBox();
				this.CurrentUserLabel = new Label();
				this.ChangeUserButton = new Button();
			this.UserCertificatesGroup = new GroupBox();
				this.UserCertificatesList = new ListView();
					this.UserIssuedToColumn = new ColumnHeader();
					this.UserIssuedByColumn = new ColumnHeader();
					this.UserExpirationColumn = new ColumnHeader();
			this.UserStoreGroup = new GroupBox();
				this.UserStoreCombo = new ComboBox();
			this.SystemStoreTab = new TabPage();
			this.SystemCertificatesGroup = new GroupBox();
				this.SystemCertificatesList = new ListView();
					this.SystemIssuedToColumn = new ColumnHeader();
					this.SystemIssuedByColumn = new ColumnHeader();
					this.SystemExpirationColumn = new ColumnHeader();
			this.SystemStoreGroup = new GroupBox();
				this.SystemStoreCombo = new ComboBox();
			this.PfxFileTab = new TabPage();
			this.PfxCertificatesGroup = new GroupBox();
				this.PfxCertificatesList = new ListView();
					this.PfxIssuedToColumn = new ColumnHeader();
					this.PfxIssuedByColumn = new ColumnHeader();
					this.PfxExpirationColumn = new ColumnHeader();
			this.PfxFileGroup = new GroupBox();
				this.ShowPasswordCheckBox = new CheckBox();
				this.PfxPasswordLabel = new Label();
				this.PfxLocationTextBox = new TextBox();
				this.PfxPasswordTextBox = new TextBox();
				this.PfxOpenButton = new Button();
				this.PfxFileLabel = new Label();
			this.PemFileTab = new TabPage();
			this.PemFileGroup = new GroupBox();
				this.PemPasswordLabel = new Label();
				this.PemPasswordTextBox = new TextBox();
				this.PemFileLabel = new Label();
				this.PemOpenButton = new Button();
				this.PemPathTextBox = new TextBox();
				this.PemBrowseButton = new Button();
			this.PemKeyGroup = new GroupBox();
				this.PemKeyTextBox = new TextBox();
			this.PpkFileTab = new TabPage();
			this.PpkFileGroup = new GroupBox();
				this.PpkPasswordLabel = new Label();
				this.PpkPasswordTextBox = new TextBox();
				this.PpkFileLabel = new Label();
				this.PpkOpenButton = new Button();
				this.PpkPathTextBox = new TextBox();
				this.PpkBrowseButton = new Button();
			this.PpkKeyGroup = new GroupBox();
				this.PpkKeyTextBox = new TextBox();
			this.PublicKeyTab = new TabPage();
			this.PublicKeyDataGroup = new GroupBox();
				this.PublicKeyDataTextBox = new TextBox();
			this.PublicKeyGroup = new GroupBox();
				this.PublicKeyOpenButton = new Button();
				this.PublicKeyPathTextBox = new TextBox();
				this.PublicKeyBrowseButton = new Button();
			this.SshKeyTab = new TabPage();
			this.SshKeyGroup = new GroupBox();
				this.SshKeyTextBox = new TextBox();
			this.SshKeyPathGroup = new GroupBox();
				this.SshOpenButton = new Button();
				this.SshPathTextBox = new TextBox();
				this.SshBrowseButton = new Button();
			this.StoreTabs.SuspendLayout();
			this.UserStoreTab.SuspendLayout();
				this.UserAccountGroup.SuspendLayout();
				this.UserCertificatesGroup.SuspendLayout();
				this.UserStoreGroup.SuspendLayout();
			this.SystemStoreTab.SuspendLayout();
				this.SystemCertificatesGroup.SuspendLayout();
				this.SystemStoreGroup.SuspendLayout();
			this.PfxFileTab.SuspendLayout();
				this.PfxCertificatesGroup.SuspendLayout();
				this.PfxFileGroup.SuspendLayout();
			this.PemFileTab.SuspendLayout();
				this.PemFileGroup.SuspendLayout();
				this.PemKeyGroup.SuspendLayout();
			this.PpkFileTab.SuspendLayout();
				this.PpkFileGroup.SuspendLayout();
				this.PpkKeyGroup.SuspendLayout();
			this.PublicKeyTab.SuspendLayout();
				this.PublicKeyDataGroup.SuspendLayout();
				this.PublicKeyGroup.SuspendLayout();
			this.SshKeyTab.SuspendLayout();
				this.SshKeyGroup.SuspendLayout();
			this.SuspendLayout();
			// CancelBtn
			this.CancelBtn.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.CancelBtn.DialogResult = DialogResult.Cancel;
			this.CancelBtn.Location = new System.Drawing.Point(525, 334);
			this.CancelBtn.Name = "t";
			this.CancelBtn.Size = new System.Drawing.Size(75, 23);
			this.CancelBtn.TabIndex = 6;
			this.CancelBtn.Text = "Cancel";
			// OkButton
			this.OkButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.OkButton.DialogResult = DialogResult.OK;
			this.OkButton.Location = new System.Drawing.Point(444, 334);
			this.OkButton.Name = "W";
			this.OkButton.Size = new System.Drawing.Size(75, 23);
			this.OkButton.TabIndex = 5;
			this.OkButton.Text = "OK";
			this.OkButton.Enabled = false;
			// ClearButton
			this.ClearButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.ClearButton.Location = new System.Drawing.Point(12, 334);
			this.ClearButton.Name = "F";
			this.ClearButton.Size = new System.Drawing.Size(75, 23);
			this.ClearButton.TabIndex = 6;
			this.ClearButton.Text = "Clear";
			this.ClearButton.Click += new System.EventHandler(this.ClearButton_Click);
			this.ClearButton.Enabled = false;
			// StoreTabs
			this.StoreTabs.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.StoreTabs.Controls.Add(this.SystemStoreTab);
			this.StoreTabs.Controls.Add(this.UserStoreTab);
			this.StoreTabs.Controls.Add(this.PfxFileTab);
			this.StoreTabs.Controls.Add(this.PemFileTab);
			this.StoreTabs.Controls.Add(this.PpkFileTab);
			this.StoreTabs.Controls.Add(this.PublicKeyTab);
			this.StoreTabs.Controls.Add(this.SshKeyTab);
			this.StoreTabs.Location = new System.Drawing.Point(12, 12);
			this.StoreTabs.Name = "L";
			this.StoreTabs.SelectedIndex = 0;
			this.StoreTabs.Size = new System.Drawing.Size(588, 316);
			this.StoreTabs.TabIndex = 7;
			this.StoreTabs.SelectedIndexChanged += new System.EventHandler(this.StoreTabs_SelectedIndexChanged);
			// SystemStoreTab
			this.SystemStoreTab.Controls.Add(this.SystemCertificatesGroup);
			this.SystemStoreTab.Controls.Add(this.SystemStoreGroup);
			this.SystemStoreTab.Location = new System.Drawing.Point(4, 22);
			this.SystemStoreTab.Name = "b";
			this.SystemStoreTab.Size = new System.Drawing.Size(580, 290);
			this.SystemStoreTab.TabIndex = 0;
			this.SystemStoreTab.Text = "System Store";
			// SystemCertificatesGroup
			this.SystemCertificatesGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SystemCertificatesGroup.Controls.Add(this.SystemCertificatesList);
			this.SystemCertificatesGroup.Location = new System.Drawing.Point(3, 55);
			this.SystemCertificatesGroup.Name = "Y";
			this.SystemCertificatesGroup.Size = new System.Drawing.Size(574, 232);
			this.SystemCertificatesGroup.TabIndex = 1;
			this.SystemCertificatesGroup.TabStop = false;
			this.SystemCertificatesGroup.Text = "Certificates";
			// SystemCertificatesList
			this.SystemCertificatesList.AllowColumnReorder = true;
			this.SystemCertificatesList.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SystemCertificatesList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[3] {
				this.SystemIssuedToColumn,
				this.SystemIssuedByColumn,
				this.SystemExpirationColumn});
			this.SystemCertificatesList.Location = new System.Drawing.Point(6, 19);
			this.SystemCertificatesList.Name = "d";
			this.SystemCertificatesList.MultiSelect = false;
			this.SystemCertificatesList.HideSelection = false;
			this.SystemCertificatesList.FullRowSelect = true;
			this.SystemCertificatesList.Size = new System.Drawing.Size(562, 207);
			this.SystemCertificatesList.TabIndex = 0;
			this.SystemCertificatesList.View = System.Windows.Forms.View.Details;
			this.SystemCertificatesList.Click += new System.EventHandler(this.CertificatesList_Click);
			// SystemIssuedToColumn
			this.SystemIssuedToColumn.Text = "Issued To";
			this.SystemIssuedToColumn.Width = 204;
			// SystemIssuedByColumn
			this.SystemIssuedByColumn.Text = "Issued By";
			this.SystemIssuedByColumn.Width = 204;
			// SystemExpirationColumn
			this.SystemExpirationColumn.Text = "Expiration Date";
			this.SystemExpirationColumn.Width = 150;
			// SystemStoreGroup
			this.SystemStoreGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SystemStoreGroup.Controls.Add(this.SystemStoreCombo);
			this.SystemStoreGroup.Location = new System.Drawing.Point(3, 3);
			this.SystemStoreGroup.Name = "O";
			this.SystemStoreGroup.Size = new System.Drawing.Size(574, 46);
			this.SystemStoreGroup.TabIndex = 0;
			this.SystemStoreGroup.TabStop = false;
			this.SystemStoreGroup.Text = "Store";
			// SystemStoreCombo
			this.SystemStoreCombo.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SystemStoreCombo.Location = new System.Drawing.Point(6, 19);
			this.SystemStoreCombo.Name = "K";
			this.SystemStoreCombo.Size = new System.Drawing.Size(562, 21);
			this.SystemStoreCombo.TabIndex = 0;
			this.SystemStoreCombo.SelectedIndexChanged += new System.EventHandler(this.SystemStoreCombo_SelectedIndexChanged);
			// UserStoreTab
			this.UserStoreTab.Controls.Add(this.UserAccountGroup);
			this.UserStoreTab.Controls.Add(this.UserCertificatesGroup);
			this.UserStoreTab.Controls.Add(this.UserStoreGroup);
			this.UserStoreTab.Location = new System.Drawing.Point(4, 22);
			this.UserStoreTab.Name = "u";
			this.UserStoreTab.Size = new System.Drawing.Size(580, 290);
			this.UserStoreTab.TabIndex = 1;
			this.UserStoreTab.Text = "User Store";
			// UserAccountGroup
			this.UserAccountGroup.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.UserAccountGroup.Controls.Add(this.CurrentUserLabel);
			this.UserAccountGroup.Controls.Add(this.ChangeUserButton);
			this.UserAccountGroup.Location = new System.Drawing.Point(329, 3);
			this.UserAccountGroup.Name = "xS";
			this.UserAccountGroup.Size = new System.Drawing.Size(248, 46);
			this.UserAccountGroup.TabIndex = 1;
			this.UserAccountGroup.TabStop = false;
			this.UserAccountGroup.Text = "User Account";
			// CurrentUserLabel
			this.CurrentUserLabel.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.CurrentUserLabel.Location = new System.Drawing.Point(6, 22);
			this.CurrentUserLabel.Name = "px";
			this.CurrentUserLabel.Size = new System.Drawing.Size(155, 18);
			this.CurrentUserLabel.TabIndex = 0;
			this.CurrentUserLabel.Text = "Current User";
			// ChangeUserButton
			this.ChangeUserButton.Location = new System.Drawing.Point(167, 17);
			this.ChangeUserButton.Name = "pp";
			this.ChangeUserButton.Size = new System.Drawing.Size(75, 23);
			this.ChangeUserButton.TabIndex = 1;
			this.ChangeUserButton.Text = "Change...";
			this.ChangeUserButton.Click += new System.EventHandler(this.ChangeUserButton_Click);
			// UserCertificatesGroup
			this.UserCertificatesGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.UserCertificatesGroup.Controls.Add(this.UserCertificatesList);
			this.UserCertificatesGroup.Location = new System.Drawing.Point(3, 55);
			this.UserCertificatesGroup.Name = "xN";
			this.UserCertificatesGroup.Size = new System.Drawing.Size(574, 232);
			this.UserCertificatesGroup.TabIndex = 2;
			this.UserCertificatesGroup.TabStop = false;
			this.UserCertificatesGroup.Text = "Certificates";
			// UserCertificatesList
			this.UserCertificatesList.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.UserCertificatesList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[3] {
				this.UserIssuedToColumn,
				this.UserIssuedByColumn,
				this.UserExpirationColumn});
			this.UserCertificatesList.Location = new System.Drawing.Point(6, 19);
			this.UserCertificatesList.Name = "xx";
			this.UserCertificatesList.MultiSelect = false;
			this.UserCertificatesList.HideSelection = false;
			this.UserCertificatesList.FullRowSelect = true;
			this.UserCertificatesList.Size = new System.Drawing.Size(562, 207);
			this.UserCertificatesList.TabIndex = 0;
			this.UserCertificatesList.View = System.Windows.Forms.View.Details;
			this.UserCertificatesList.Click += new System.EventHandler(this.CertificatesList_Click);
			// UserIssuedToColumn
			this.UserIssuedToColumn.Text = "Issued To";
			this.UserIssuedToColumn.Width = 204;
			// UserIssuedByColumn
			this.UserIssuedByColumn.Text = "Issued By";
			this.UserIssuedByColumn.Width = 204;
			// UserExpirationColumn
			this.UserExpirationColumn.Text = "Expiration Date";
			this.UserExpirationColumn.Width = 150;
			// UserStoreGroup
			this.UserStoreGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.UserStoreGroup.Controls.Add(this.UserStoreCombo);
			this.UserStoreGroup.Location = new System.Drawing.Point(3, 3);
			this.UserStoreGroup.Name = "xh";
			this.UserStoreGroup.Size = new System.Drawing.Size(320, 46);
			this.UserStoreGroup.TabIndex = 0;
			this.UserStoreGroup.TabStop = false;
			this.UserStoreGroup.Text = "Store";
			// UserStoreCombo
			this.UserStoreCombo.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.UserStoreCombo.Location = new System.Drawing.Point(6, 19);
			this.UserStoreCombo.Name = "xQ";
			this.UserStoreCombo.Size = new System.Drawing.Size(308, 21);
			this.UserStoreCombo.TabIndex = 0;
			this.UserStoreCombo.SelectedIndexChanged += new System.EventHandler(this.UserStoreCombo_SelectedIndexChanged);
			// PfxFileTab
			this.PfxFileTab.Controls.Add(this.PfxCertificatesGroup);
			this.PfxFileTab.Controls.Add(this.PfxFileGroup);
			this.PfxFileTab.Location = new System.Drawing.Point(4, 22);
			this.PfxFileTab.Name = "A";
			this.PfxFileTab.Size = new System.Drawing.Size(580, 290);
			this.PfxFileTab.TabIndex = 2;
			this.PfxFileTab.Text = "PFX File";
			// PfxCertificatesGroup
			this.PfxCertificatesGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PfxCertificatesGroup.Controls.Add(this.PfxCertificatesList);
			this.PfxCertificatesGroup.Location = new System.Drawing.Point(3, 83);
			this.PfxCertificatesGroup.Name = "xt";
			this.PfxCertificatesGroup.Size = new System.Drawing.Size(574, 204);
			this.PfxCertificatesGroup.TabIndex = 1;
			this.PfxCertificatesGroup.TabStop = false;
			this.PfxCertificatesGroup.Text = "Certificates";
			// PfxCertificatesList
			this.PfxCertificatesList.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PfxCertificatesList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[3] {
				this.PfxIssuedToColumn,
				this.PfxIssuedByColumn,
				this.PfxExpirationColumn});
			this.PfxCertificatesList.Location = new System.Drawing.Point(6, 19);
			this.PfxCertificatesList.Name = "xW";
			this.PfxCertificatesList.MultiSelect = false;
			this.PfxCertificatesList.HideSelection = false;
			this.PfxCertificatesList.FullRowSelect = true;
			this.PfxCertificatesList.Size = new System.Drawing.Size(562, 179);
			this.PfxCertificatesList.TabIndex = 0;
			this.PfxCertificatesList.View = System.Windows.Forms.View.Details;
			this.PfxCertificatesList.Click += new System.EventHandler(this.CertificatesList_Click);
			// PfxIssuedToColumn
			this.PfxIssuedToColumn.Text = "Issued To";
			this.PfxIssuedToColumn.Width = 204;
			// PfxIssuedByColumn
			this.PfxIssuedByColumn.Text = "Issued By";
			this.PfxIssuedByColumn.Width = 204;
			// PfxExpirationColumn
			this.PfxExpirationColumn.Text = "Expiration Date";
			this.PfxExpirationColumn.Width = 150;
			// PfxFileGroup
			this.PfxFileGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PfxFileGroup.Controls.Add(this.ShowPasswordCheckBox);
			this.PfxFileGroup.Controls.Add(this.PfxPasswordLabel);
			this.PfxFileGroup.Controls.Add(this.PfxLocationTextBox);
			this.PfxFileGroup.Controls.Add(this.PfxPasswordTextBox);
			this.PfxFileGroup.Controls.Add(this.PfxOpenButton);
			this.PfxFileGroup.Controls.Add(this.PfxFileLabel);
			this.PfxFileGroup.Location = new System.Drawing.Point(3, 3);
			this.PfxFileGroup.Name = "xu";
			this.PfxFileGroup.Size = new System.Drawing.Size(574, 74);
			this.PfxFileGroup.TabIndex = 0;
			this.PfxFileGroup.TabStop = false;
			this.PfxFileGroup.Text = "PFX File";
			// ShowPasswordCheckBox
			this.ShowPasswordCheckBox.AutoSize = true;
			this.ShowPasswordCheckBox.Location = new System.Drawing.Point(466, 49);
			this.ShowPasswordCheckBox.Name = "x";
			this.ShowPasswordCheckBox.Size = new System.Drawing.Size(102, 17);
			this.ShowPasswordCheckBox.TabIndex = 5;
			this.ShowPasswordCheckBox.Text = "Show Password";
			this.ShowPasswordCheckBox.UseVisualStyleBackColor = true;
			this.ShowPasswordCheckBox.CheckedChanged += new System.EventHandler(this.ShowPasswordCheckBox_CheckedChanged);
			// PfxPasswordLabel
			this.PfxPasswordLabel.Location = new System.Drawing.Point(6, 50);
			this.PfxPasswordLabel.Name = "pI";
			this.PfxPasswordLabel.Size = new System.Drawing.Size(120, 13);
			this.PfxPasswordLabel.TabIndex = 3;
			this.PfxPasswordLabel.Text = "Password (Optional):";
			// PfxLocationTextBox
			this.PfxLocationTextBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PfxLocationTextBox.Location = new System.Drawing.Point(132, 18);
			this.PfxLocationTextBox.Name = "xO";
			this.PfxLocationTextBox.Size = new System.Drawing.Size(328, 20);
			this.PfxLocationTextBox.TabIndex = 1;
			// PfxPasswordTextBox
			this.PfxPasswordTextBox.Location = new System.Drawing.Point(132, 47);
			this.PfxPasswordTextBox.Name = "pr";
			this.PfxPasswordTextBox.Size = new System.Drawing.Size(328, 20);
			this.PfxPasswordTextBox.TabIndex = 4;
			this.PfxPasswordTextBox.UseSystemPasswordChar = true;
			// PfxOpenButton
			this.PfxOpenButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PfxOpenButton.Location = new System.Drawing.Point(466, 16);
			this.PfxOpenButton.Name = "xA";
			this.PfxOpenButton.Size = new System.Drawing.Size(75, 23);
			this.PfxOpenButton.TabIndex = 2;
			this.PfxOpenButton.Text = "Open";
			this.PfxOpenButton.Click += new System.EventHandler(this.BrowseButton_Click);
			// PfxFileLabel
			this.PfxFileLabel.Location = new System.Drawing.Point(6, 21);
			this.PfxFileLabel.Name = "ph";
			this.PfxFileLabel.Size = new System.Drawing.Size(120, 13);
			this.PfxFileLabel.TabIndex = 0;
			this.PfxFileLabel.Text = "PFX File Location:";
			// PemFileTab
			this.PemFileTab.Controls.Add(this.PemFileGroup);
			this.PemFileTab.Controls.Add(this.PemKeyGroup);
			this.PemFileTab.Location = new System.Drawing.Point(4, 22);
			this.PemFileTab.Name = "E";
			this.PemFileTab.Size = new System.Drawing.Size(580, 290);
			this.PemFileTab.TabIndex = 3;
			this.PemFileTab.Text = "PEM";
			// PemFileGroup
			this.PemFileGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PemFileGroup.Controls.Add(this.PemPasswordLabel);
			this.PemFileGroup.Controls.Add(this.PemPasswordTextBox);
			this.PemFileGroup.Controls.Add(this.PemFileLabel);
			this.PemFileGroup.Controls.Add(this.PemOpenButton);
			this.PemFileGroup.Controls.Add(this.PemPathTextBox);
			this.PemFileGroup.Controls.Add(this.PemBrowseButton);
			this.PemFileGroup.Location = new System.Drawing.Point(3, 3);
			this.PemFileGroup.Name = "pQ";
			this.PemFileGroup.Size = new System.Drawing.Size(574, 74);
			this.PemFileGroup.TabIndex = 0;
			this.PemFileGroup.TabStop = false;
			this.PemFileGroup.Text = "PEM File";
			// PemPasswordLabel
			this.PemPasswordLabel.Location = new System.Drawing.Point(6, 50);
			this.PemPasswordLabel.Name = "pS";
			this.PemPasswordLabel.Size = new System.Drawing.Size(120, 13);
			this.PemPasswordLabel.TabIndex = 3;
			this.PemPasswordLabel.Text = "Password (Optional):";
			// PemPasswordTextBox
			this.PemPasswordTextBox.Location = new System.Drawing.Point(132, 47);
			this.PemPasswordTextBox.Name = "pt";
			this.PemPasswordTextBox.Size = new System.Drawing.Size(200, 20);
			this.PemPasswordTextBox.TabIndex = 4;
			this.PemPasswordTextBox.UseSystemPasswordChar = true;
			// PemFileLabel
			this.PemFileLabel.Location = new System.Drawing.Point(6, 21);
			this.PemFileLabel.Name = "pW";
			this.PemFileLabel.Size = new System.Drawing.Size(120, 13);
			this.PemFileLabel.TabIndex = 0;
			this.PemFileLabel.Text = "PEM File Location:";
			// PemOpenButton
			this.PemOpenButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PemOpenButton.Location = new System.Drawing.Point(493, 45);
			this.PemOpenButton.Name = "bPEMOpen";
			this.PemOpenButton.Size = new System.Drawing.Size(75, 23);
			this.PemOpenButton.TabIndex = 5;
			this.PemOpenButton.Text = "Open";
			this.PemOpenButton.Click += new System.EventHandler(this.OpenButton_Click);
			// PemPathTextBox
			this.PemPathTextBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PemPathTextBox.Location = new System.Drawing.Point(132, 18);
			this.PemPathTextBox.Name = "pL";
			this.PemPathTextBox.Size = new System.Drawing.Size(355, 20);
			this.PemPathTextBox.TabIndex = 1;
			// PemBrowseButton
			this.PemBrowseButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PemBrowseButton.Location = new System.Drawing.Point(493, 16);
			this.PemBrowseButton.Name = "bPEMBrowse";
			this.PemBrowseButton.Size = new System.Drawing.Size(75, 23);
			this.PemBrowseButton.TabIndex = 2;
			this.PemBrowseButton.Text = "Browse...";
			this.PemBrowseButton.Click += new System.EventHandler(this.BrowseButton_Click);
			// PemKeyGroup
			this.PemKeyGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PemKeyGroup.Controls.Add(this.PemKeyTextBox);
			this.PemKeyGroup.Location = new System.Drawing.Point(3, 83);
			this.PemKeyGroup.Name = "xE";
			this.PemKeyGroup.Size = new System.Drawing.Size(574, 204);
			this.PemKeyGroup.TabIndex = 1;
			this.PemKeyGroup.TabStop = false;
			this.PemKeyGroup.Text = "PEM-Encoded Key";
			// PemKeyTextBox
			this.PemKeyTextBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PemKeyTextBox.Font = new System.Drawing.Font("Courier New", 8.25F);
			this.PemKeyTextBox.Location = new System.Drawing.Point(6, 19);
			this.PemKeyTextBox.Multiline = true;
			this.PemKeyTextBox.Name = "xV";
			this.PemKeyTextBox.ScrollBars = ScrollBars.Both;
			this.PemKeyTextBox.Size = new System.Drawing.Size(562, 179);
			this.PemKeyTextBox.TabIndex = 0;
			// PpkFileTab
			this.PpkFileTab.Controls.Add(this.PpkFileGroup);
			this.PpkFileTab.Controls.Add(this.PpkKeyGroup);
			this.PpkFileTab.Location = new System.Drawing.Point(4, 22);
			this.PpkFileTab.Name = "V";
			this.PpkFileTab.Size = new System.Drawing.Size(580, 290);
			this.PpkFileTab.TabIndex = 3;
			this.PpkFileTab.Text = "PPK";
			// PpkFileGroup
			this.PpkFileGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PpkFileGroup.Controls.Add(this.PpkPasswordLabel);
			this.PpkFileGroup.Controls.Add(this.PpkPasswordTextBox);
			this.PpkFileGroup.Controls.Add(this.PpkFileLabel);
			this.PpkFileGroup.Controls.Add(this.PpkOpenButton);
			this.PpkFileGroup.Controls.Add(this.PpkPathTextBox);
			this.PpkFileGroup.Controls.Add(this.PpkBrowseButton);
			this.PpkFileGroup.Location = new System.Drawing.Point(3, 3);
			this.PpkFileGroup.Name = "pu";
			this.PpkFileGroup.Size = new System.Drawing.Size(574, 74);
			this.PpkFileGroup.TabIndex = 0;
			this.PpkFileGroup.TabStop = false;
			this.PpkFileGroup.Text = "PPK File";
			// PpkPasswordLabel
			this.PpkPasswordLabel.Location = new System.Drawing.Point(6, 50);
			this.PpkPasswordLabel.Name = "pA";
			this.PpkPasswordLabel.Size = new System.Drawing.Size(120, 13);
			this.PpkPasswordLabel.TabIndex = 3;
			this.PpkPasswordLabel.Text = "Password (Optional):";
			// PpkPasswordTextBox
			this.PpkPasswordTextBox.Location = new System.Drawing.Point(132, 47);
			this.PpkPasswordTextBox.Name = "pE";
			this.PpkPasswordTextBox.Size = new System.Drawing.Size(200, 20);
			this.PpkPasswordTextBox.TabIndex = 4;
			this.PpkPasswordTextBox.UseSystemPasswordChar = true;
			// PpkFileLabel
			this.PpkFileLabel.Location = new System.Drawing.Point(6, 21);
			this.PpkFileLabel.Name = "pV";
			this.PpkFileLabel.Size = new System.Drawing.Size(120, 13);
			this.PpkFileLabel.TabIndex = 0;
			this.PpkFileLabel.Text = "PPK File Location:";
			// PpkOpenButton
			this.PpkOpenButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PpkOpenButton.Location = new System.Drawing.Point(493, 45);
			this.PpkOpenButton.Name = "bPPKOpen";
			this.PpkOpenButton.Size = new System.Drawing.Size(75, 23);
			this.PpkOpenButton.TabIndex = 5;
			this.PpkOpenButton.Text = "Open";
			this.PpkOpenButton.Click += new System.EventHandler(this.OpenButton_Click);
			// PpkPathTextBox
			this.PpkPathTextBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PpkPathTextBox.Location = new System.Drawing.Point(132, 18);
			this.PpkPathTextBox.Name = "pM";
			this.PpkPathTextBox.Size = new System.Drawing.Size(355, 20);
			this.PpkPathTextBox.TabIndex = 1;
			// PpkBrowseButton
			this.PpkBrowseButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PpkBrowseButton.Location = new System.Drawing.Point(493, 16);
			this.PpkBrowseButton.Name = "bPPKBrowse";
			this.PpkBrowseButton.Size = new System.Drawing.Size(75, 23);
			this.PpkBrowseButton.TabIndex = 2;
			this.PpkBrowseButton.Text = "Browse...";
			this.PpkBrowseButton.Click += new System.EventHandler(this.BrowseButton_Click);
			// PpkKeyGroup
			this.PpkKeyGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PpkKeyGroup.Controls.Add(this.PpkKeyTextBox);
			this.PpkKeyGroup.Location = new System.Drawing.Point(3, 83);
			this.PpkKeyGroup.Name = "xc";
			this.PpkKeyGroup.Size = new System.Drawing.Size(574, 204);
			this.PpkKeyGroup.TabIndex = 1;
			this.PpkKeyGroup.TabStop = false;
			this.PpkKeyGroup.Text = "PEM-Encoded Key";
			// PpkKeyTextBox
			this.PpkKeyTextBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PpkKeyTextBox.Font = new System.Drawing.Font("Courier New", 8.25F);
			this.PpkKeyTextBox.Location = new System.Drawing.Point(6, 19);
			this.PpkKeyTextBox.Multiline = true;
			this.PpkKeyTextBox.Name = "xM";
			this.PpkKeyTextBox.ScrollBars = ScrollBars.Both;
			this.PpkKeyTextBox.Size = new System.Drawing.Size(562, 179);
			this.PpkKeyTextBox.TabIndex = 0;
			// PublicKeyTab
			this.PublicKeyTab.Controls.Add(this.PublicKeyDataGroup);
			this.PublicKeyTab.Controls.Add(this.PublicKeyGroup);
			this.PublicKeyTab.Location = new System.Drawing.Point(4, 22);
			this.PublicKeyTab.Name = "c";
			this.PublicKeyTab.Size = new System.Drawing.Size(580, 290);
			this.PublicKeyTab.TabIndex = 4;
			this.PublicKeyTab.Text = "Public Key / Certificate";
			// PublicKeyDataGroup
			this.PublicKeyDataGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PublicKeyDataGroup.Controls.Add(this.PublicKeyDataTextBox);
			this.PublicKeyDataGroup.Location = new System.Drawing.Point(3, 55);
			this.PublicKeyDataGroup.Name = "xY";
			this.PublicKeyDataGroup.Size = new System.Drawing.Size(574, 232);
			this.PublicKeyDataGroup.TabIndex = 1;
			this.PublicKeyDataGroup.TabStop = false;
			this.PublicKeyDataGroup.Text = "Public Key Data";
			// PublicKeyDataTextBox
			this.PublicKeyDataTextBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PublicKeyDataTextBox.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.PublicKeyDataTextBox.Location = new System.Drawing.Point(6, 19);
			this.PublicKeyDataTextBox.Multiline = true;
			this.PublicKeyDataTextBox.Name = "xK";
			this.PublicKeyDataTextBox.ScrollBars = ScrollBars.Both;
			this.PublicKeyDataTextBox.Size = new System.Drawing.Size(562, 207);
			this.PublicKeyDataTextBox.TabIndex = 0;
			this.PublicKeyDataTextBox.ModifiedChanged += new System.EventHandler(this.PublicKeyDataTextBox_ModifiedChanged);
			// PublicKeyGroup
			this.PublicKeyGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PublicKeyGroup.Controls.Add(this.PublicKeyOpenButton);
			this.PublicKeyGroup.Controls.Add(this.PublicKeyPathTextBox);
			this.PublicKeyGroup.Controls.Add(this.PublicKeyBrowseButton);
			this.PublicKeyGroup.Location = new System.Drawing.Point(3, 3);
			this.PublicKeyGroup.Name = "xd";
			this.PublicKeyGroup.Size = new System.Drawing.Size(574, 46);
			this.PublicKeyGroup.TabIndex = 0;
			this.PublicKeyGroup.TabStop = false;
			this.PublicKeyGroup.Text = "Public Key";
			// PublicKeyOpenButton
			this.PublicKeyOpenButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PublicKeyOpenButton.Location = new System.Drawing.Point(493, 17);
			this.PublicKeyOpenButton.Name = "xg";
			this.PublicKeyOpenButton.Size = new System.Drawing.Size(75, 23);
			this.PublicKeyOpenButton.TabIndex = 2;
			this.PublicKeyOpenButton.Text = "Open";
			this.PublicKeyOpenButton.Click += new System.EventHandler(this.OpenButton_Click);
			// PublicKeyPathTextBox
			this.PublicKeyPathTextBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.PublicKeyPathTextBox.Location = new System.Drawing.Point(6, 19);
			this.PublicKeyPathTextBox.Name = "xz";
			this.PublicKeyPathTextBox.Size = new System.Drawing.Size(400, 20);
			this.PublicKeyPathTextBox.TabIndex = 0;
			// PublicKeyBrowseButton
			this.PublicKeyBrowseButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.PublicKeyBrowseButton.Location = new System.Drawing.Point(412, 17);
			this.PublicKeyBrowseButton.Name = "xJ";
			this.PublicKeyBrowseButton.Size = new System.Drawing.Size(75, 23);
			this.PublicKeyBrowseButton.TabIndex = 1;
			this.PublicKeyBrowseButton.Text = "Browse...";
			this.PublicKeyBrowseButton.Click += new System.EventHandler(this.BrowseButton_Click);
			// SshKeyTab
			this.SshKeyTab.Controls.Add(this.SshKeyPathGroup);
			this.SshKeyTab.Controls.Add(this.SshKeyGroup);
			this.SshKeyTab.Location = new System.Drawing.Point(4, 22);
			this.SshKeyTab.Name = "M";
			this.SshKeyTab.Size = new System.Drawing.Size(580, 290);
			this.SshKeyTab.TabIndex = 5;
			this.SshKeyTab.Text = "SSH Public Key";
			// SshKeyGroup
			this.SshKeyGroup.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SshKeyGroup.Controls.Add(this.SshKeyTextBox);
			this.SshKeyGroup.Location = new System.Drawing.Point(3, 55);
			this.SshKeyGroup.Name = "pY";
			this.SshKeyGroup.Size = new System.Drawing.Size(574, 232);
			this.SshKeyGroup.TabIndex = 1;
			this.SshKeyGroup.TabStop = false;
			this.SshKeyGroup.Text = "SSH Public Key Data";
			// SshKeyTextBox
			this.SshKeyTextBox.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SshKeyTextBox.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			this.SshKeyTextBox.Location = new System.Drawing.Point(6, 19);
			this.SshKeyTextBox.Multiline = true;
			this.SshKeyTextBox.Name = "pK";
			this.SshKeyTextBox.ScrollBars = ScrollBars.Both;
			this.SshKeyTextBox.Size = new System.Drawing.Size(562, 207);
			this.SshKeyTextBox.TabIndex = 0;
			this.SshKeyTextBox.ModifiedChanged += new System.EventHandler(this.SshKeyTextBox_ModifiedChanged);
			// SshKeyPathGroup
			this.SshKeyPathGroup.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SshKeyPathGroup.Controls.Add(this.SshOpenButton);
			this.SshKeyPathGroup.Controls.Add(this.SshPathTextBox);
			this.SshKeyPathGroup.Controls.Add(this.SshBrowseButton);
			this.SshKeyPathGroup.Location = new System.Drawing.Point(3, 3);
			this.SshKeyPathGroup.Name = "pd";
			this.SshKeyPathGroup.Size = new System.Drawing.Size(574, 46);
			this.SshKeyPathGroup.TabIndex = 0;
			this.SshKeyPathGroup.TabStop = false;
			this.SshKeyPathGroup.Text = "SSH Public Key";
			// SshOpenButton
			this.SshOpenButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.SshOpenButton.Location = new System.Drawing.Point(493, 17);
			this.SshOpenButton.Name = "pg";
			this.SshOpenButton.Size = new System.Drawing.Size(75, 23);
			this.SshOpenButton.TabIndex = 2;
			this.SshOpenButton.Text = "Open";
			this.SshOpenButton.Click += new System.EventHandler(this.OpenButton_Click);
			// SshPathTextBox
			this.SshPathTextBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.SshPathTextBox.Location = new System.Drawing.Point(6, 19);
			this.SshPathTextBox.Name = "pz";
			this.SshPathTextBox.Size = new System.Drawing.Size(400, 20);
			this.SshPathTextBox.TabIndex = 0;
			// SshBrowseButton
			this.SshBrowseButton.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
			this.SshBrowseButton.Location = new System.Drawing.Point(412, 17);
			this.SshBrowseButton.Name = "pJ";
			this.SshBrowseButton.Size = new System.Drawing.Size(75, 23);
			this.SshBrowseButton.TabIndex = 1;
			this.SshBrowseButton.Text = "Browse...";
			this.SshBrowseButton.Click += new System.EventHandler(this.BrowseButton_Click);
			// CertificateSelectorForm
			this.AcceptButton = this.OkButton;
			this.CancelButton = this.CancelBtn;
			this.ClientSize = new System.Drawing.Size(612, 369);
			this.Controls.Add(this.StoreTabs);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.ClearButton);
			this.Controls.Add(this.CancelBtn);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Name = "CertificateSelectorForm";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Select a Public Key or Certificate";
			this.StoreTabs.ResumeLayout(false);
			this.UserStoreTab.ResumeLayout(false);
				this.UserAccountGroup.ResumeLayout(false);
				this.UserCertificatesGroup.ResumeLayout(false);
				this.UserStoreGroup.ResumeLayout(false);
			this.SystemStoreTab.ResumeLayout(false);
				this.SystemCertificatesGroup.ResumeLayout(false);
				this.SystemStoreGroup.ResumeLayout(false);
			this.PfxFileTab.ResumeLayout(false);
				this.PfxCertificatesGroup.ResumeLayout(false);
				this.PfxFileGroup.ResumeLayout(false);
				this.PfxFileGroup.PerformLayout();
			this.PemFileTab.ResumeLayout(false);
				this.PemFileGroup.ResumeLayout(false);
				this.PemFileGroup.PerformLayout();
				this.PemKeyGroup.ResumeLayout(false);
				this.PemKeyGroup.PerformLayout();
			this.PpkFileTab.ResumeLayout(false);
				this.PpkFileGroup.ResumeLayout(false);
				this.PpkFileGroup.PerformLayout();
				this.PpkKeyGroup.ResumeLayout(false);
				this.PpkKeyGroup.PerformLayout();
			this.PublicKeyTab.ResumeLayout(false);
				this.PublicKeyDataGroup.ResumeLayout(false);
				this.PublicKeyDataGroup.PerformLayout();
				this.PublicKeyGroup.ResumeLayout(false);
				this.PublicKeyGroup.PerformLayout();
			this.SshKeyTab.ResumeLayout(false);
				this.SshKeyGroup.ResumeLayout(false);
				this.SshKeyGroup.PerformLayout();
				this.SshKeyPathGroup.ResumeLayout(false);
				this.SshKeyPathGroup.PerformLayout();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Deselects rows in the three certificate lists and drops the current choice. The key text
		/// boxes on the file tabs keep their contents.
		/// </summary>
		private void ClearButton_Click(object sender, System.EventArgs args) {
			this.SystemCertificatesList.SelectedItems.Clear();
			this.UserCertificatesList.SelectedItems.Clear();
			this.PfxCertificatesList.SelectedItems.Clear();
			selectedCertificate = null;
			this.ClearButton.Enabled = false;
		}
		/// <summary>
		/// Every tab switch disables OK. Only the two store tabs reload their store names; the file
		/// and key tabs keep whatever they last showed.
		/// </summary>
		private void StoreTabs_SelectedIndexChanged(object sender, System.EventArgs args) {
			if(DesignMode) {
				return;
			}
			OkButton.Enabled = false;
			if(StoreTabs.SelectedTab == SystemStoreTab) {
				LoadStoreNames(1, SystemStoreCombo);
			} else if(StoreTabs.SelectedTab == UserStoreTab) {
				ShowUserStore();
			}
		}
		void IOutputEvents.OnOutputBlock(byte[] data, string subject, string issuer, string serial, int first, int second) { }
		/// <summary>
		/// Raised once per certificate during ExportStoreContents. The entry is rebuilt from the
		/// store settings that are current at that moment, so OpenStore must have run just before.
		/// </summary>
		void IOutputEvents.OnOutputFlag(byte[] data, string subject, string issuer, string serial, bool hasPrivateKey) {
			if(privateKeyOnly && !hasPrivateKey) return;
			certificates.Add(new Certificate2(storeSettings.GetStoreType(), storeSettings.GetStoreBytes(), storeSettings.GetStoreName(), subject));
		}
		void IOutputEvents.OnOutputIndexed(string text, int index, string value, int count) { }
		void IOutputEvents.OnOutputCode(int code, string text) { }
		/// <summary>
		/// Raised once per store name during ListCurrentUserStores or ListLocalMachineStores.
		/// </summary>
		void IOutputEvents.OnOutputText(string text) {
			storeNames.Add(text);
		}

		protected Certificate2 GetSelectedCertificate() {
			return selectedCertificate;
		}
		/// <summary>
		/// Store type numbers map to tabs: 0 user, 1 system, 2 PFX, 6 PEM, 14 PPK, 8 or 9 public
		/// key, 10 or 13 SSH. Any other number leaves the tab and selection untouched. Any
		/// exception during restore is shown in a message box rather than thrown.
		/// </summary>
		protected void SetSelectedCertificate(Certificate2 certificate) {
			try {
				if(certificate != null) {
					switch(certificate.GetStoreType()) {
						case 0:
							StoreTabs.SelectedTab = UserStoreTab;
							break;
						case 1:
							StoreTabs.SelectedTab = SystemStoreTab;
							break;
						case 2:
							StoreTabs.SelectedTab = PfxFileTab;
							break;
						case 6:
							StoreTabs.SelectedTab = PemFileTab;
							break;
						case 14:
							StoreTabs.SelectedTab = PpkFileTab;
							break;
						case 8:
						case 9:
							StoreTabs.SelectedTab = PublicKeyTab;
							break;
						case 10:
						case 13:
							StoreTabs.SelectedTab = SshKeyTab;
							break;
					}
				} else {
					// A null certificate falls back to the system store tab.
					StoreTabs.SelectedTab = SystemStoreTab;
				}
				// Called explicitly because assigning the tab that is already selected raises no
				// event. On a store tab this reloads the store names and lists the first store's
				// certificates. SelectCertificate below then searches only that listing.
				StoreTabs_SelectedIndexChanged(null, null);
				if(certificate != null) {
					switch(certificate.GetStoreType()) {
						case 0:
							SelectCertificate(UserCertificatesList, certificate);
							break;
						case 1:
							SelectCertificate(SystemCertificatesList, certificate);
							break;
						case 2:
							// For PFX entries the store bytes hold the file path and the store
							// name holds the password. The file is reopened and relisted before
							// the match is selected.
							PfxLocationTextBox.Text = BufferUtil.GetString(certificate.GetStoreBytes());
							PfxPasswordTextBox.Text = certificate.GetStoreName();
							OpenStore(2, PfxLocationTextBox.Text, PfxPasswordTextBox.Text);
							ListCertificates(PfxCertificatesList);
							SelectCertificate(PfxCertificatesList, certificate);
							break;
						case 6:
							ShowPemKey(certificate);
							break;
						case 14:
							ShowPpkKey(certificate);
							break;
						case 8:
						case 9:
							ShowPublicKey(certificate);
							break;
						case 10:
						case 13:
							ShowSshKey(certificate);
							break;
					}
				}
			}
			catch(Exception ex) {
				MessageBox.Show(this, ex.Message, "Error Reloading Certificate", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
		}
		/// <summary>
		/// A domain D and user U show as D\U. An empty domain shows only U.
		/// </summary>
		private void ShowUserStore() {
			string domain = Environment.UserDomainName;
			string user = Environment.UserName;
			if(domain.Length > 0) {
				CurrentUserLabel.Text = domain + "\\" + user;
			} else {
				CurrentUserLabel.Text = user;
			}
			LoadStoreNames(0, UserStoreCombo);
		}
		/// <summary>
		/// Setting SelectedIndex to 0 raises the combo's SelectedIndexChanged, which opens that
		/// store and lists its certificates. An empty name list opens nothing and leaves the
		/// certificate list as it was. Store types other than 0 and 1 list no names.
		/// </summary>
		private void LoadStoreNames(int storeType, ComboBox combo) {
			storeNames.Clear();
			combo.Items.Clear();
			storeSettings.SetStoreType(storeType);
			switch(storeType) {
				case 0:
					storeSettings.ListCurrentUserStores();
					break;
				case 1:
					storeSettings.ListLocalMachineStores();
					break;
			}
			foreach(string name in storeNames) {
				combo.Items.Add(name);
			}
			if(combo.Items.Count > 0) {
				combo.SelectedIndex = 0;
			}
			storeNames.Clear();
		}
		/// <summary>
		/// The store name slot carries the password. The data is the store name or file path
		/// converted to bytes.
		/// </summary>
		private void OpenStore(int storeType, string store, string password) {
			storeSettings.SetStoreType(storeType);
			storeSettings.SetStoreName(password);
			storeSettings.SetStoreData(BufferUtil.ToBytes(store));
		}
		private void UserStoreCombo_SelectedIndexChanged(object sender, System.EventArgs args) {
			OpenStore(0, (string) ((ComboBox) sender).SelectedItem, "");
			ListCertificates(UserCertificatesList);
		}
		private void SystemStoreCombo_SelectedIndexChanged(object sender, System.EventArgs args) {
			OpenStore(1, (string) ((ComboBox) sender).SelectedItem, "");
			ListCertificates(SystemCertificatesList);
		}
		/// <summary>
		/// Export fills the certificates buffer through OnOutputFlag. Each row shows the
		/// identifier, the thumbprint value and the formatted expiry, and the row's Tag keeps the
		/// Certificate2 for the click and selection handlers. The first row is then selected
		/// automatically, which sets selectedCertificate and enables OK. The list is emptied before
		/// the export, so a failing export leaves it empty.
		/// </summary>
		private void ListCertificates(ListView list) {
			list.Items.Clear();
			list.Focus();
			certificates.Clear();
			storeSettings.ExportStoreContents();
			foreach(Certificate2 certificate in certificates) {
				ListViewItem item = new ListViewItem();
				item.Text = certificate.GetIdentifier();
				item.SubItems.Add(certificate.GetThumbprint());
				item.SubItems.Add(FormatDate(certificate.GetValidTo()));
				item.Tag = certificate;
				list.Items.Add(item);
			}
			certificates.Clear();
			if(list.Items.Count > 0) {
				SelectCertificate(list, (Certificate2) list.Items[0].Tag);
			}
		}
		private void CertificatesList_Click(object sender, System.EventArgs args) {
			ListView list = (sender as ListView);
			if(list == null || list.SelectedItems.Count <= 0) return;
			// With MultiSelect off, SelectedItems holds at most one row, so index 0 is the clicked
			// certificate.
			selectedCertificate = (Certificate2) list.SelectedItems[0].Tag;
			storeSettings.SetCertificate(selectedCertificate);
			ClearButton.Enabled = OkButton.Enabled = true;
		}
		/// <summary>
		/// Matching compares identifiers case-insensitively. If several rows match, each is marked
		/// and the last one becomes selectedCertificate. If none match, the selection is cleared
		/// and selectedCertificate keeps its old value.
		/// </summary>
		private void SelectCertificate(ListView list, Certificate2 certificate) {
			list.SelectedItems.Clear();
			list.Focus();
			foreach(ListViewItem item in list.Items) {
				Certificate2 candidate = (Certificate2) item.Tag;
				if(BufferUtil.EqualsIgnoreCase(certificate.GetIdentifier(), candidate.GetIdentifier())) {
					item.Selected = true;
					item.Focused = true;
					selectedCertificate = candidate;
					ClearButton.Enabled = OkButton.Enabled = true;
				}
			}
		}
		/// <summary>
		/// Dispatches on the clicked button. For PFX, a file that fails to load with the typed
		/// password leads to a password prompt. The PEM browse button is handled by the final
		/// branches, whose filter depends on privateKeyOnly.
		/// </summary>
		private void BrowseButton_Click(object sender, System.EventArgs args) {
			if(sender == PfxOpenButton) {
				if(BrowseForFile(PfxLocationTextBox, "PFX Files (*.pfx;*.p12)|*.pfx;*.p12")) {
					try {
						OpenStore(2, PfxLocationTextBox.Text, PfxPasswordTextBox.Text);
						ListCertificates(PfxCertificatesList);
					}
					catch(Exception) {
						PromptForPfxPassword();
					}
				}
			} else if(sender == PublicKeyBrowseButton) {
				BrowseForFile(PublicKeyPathTextBox, "Certificate Files (*.cer;*.der)|*.cer;*.der");
			} else if(sender == SshBrowseButton) {
				BrowseForFile(SshPathTextBox, "SSH Public Key Files (*)|*");
			} else if(sender == PpkBrowseButton) {
				BrowseForFile(PpkPathTextBox, "PuTTY Private Key Files (*.ppk)|*.ppk");
			} else if(privateKeyOnly) {
				BrowseForFile(PemPathTextBox, "Private Key Files (*.pem;*.priv)|*.pem;*.priv");
			} else {
				BrowseForFile(PemPathTextBox, "Public Key Files (*.pem;*.pub)|*.pem;*.pub|Private Key Files (*.priv)|*.priv");
			}
		}
		/// <summary>
		/// Keeps showing the prompt until the file loads or the user cancels. Each failed attempt
		/// loops back to the prompt. Only a successful password is copied into the PFX password
		/// box. After a cancel, the list may already have been emptied by a failed
		/// ListCertificates.
		/// </summary>
		private void PromptForPfxPassword() {
			PasswordPromptForm passwordForm = new PasswordPromptForm();
			bool opened = false;
			while(! opened) {
				try {
					if(DialogResult.OK == passwordForm.ShowDialog(this)) {
						OpenStore(2, PfxLocationTextBox.Text, passwordForm.GetPassword());
						ListCertificates(PfxCertificatesList);
						opened = true;
					} else {break;}
				} catch { opened=false; }
			}
			if(opened) PfxPasswordTextBox.Text = passwordForm.GetPassword();
			passwordForm.Dispose();
		}
		/// <summary>
		/// The all-files entry is appended to every filter. For example, "PFX Files
		/// (*.pfx;*.p12)|*.pfx;*.p12" becomes that filter followed by "|All Files (*.*)|*.*". The
		/// method returns true only when a file was chosen.
		/// </summary>
		private bool BrowseForFile(TextBox target, string filter) {
			FilePicker.Filter = filter + "|All Files (*.*)|*.*";
			if(FilePicker.ShowDialog() == DialogResult.OK) {
				target.Text = FilePicker.FileName;
				return true;
			}
			return false;
		}
		/// <summary>
		/// The store bytes hold the path and the store name holds the password. The key text shows
		/// the key XML, followed by a line break and the certificate bytes when those are not
		/// empty.
		/// </summary>
		private void ShowPemKey(Certificate2 certificate) {
			PemPathTextBox.Text = BufferUtil.GetString(certificate.GetStoreBytes());
			PemPasswordTextBox.Text = certificate.GetStoreName();
			PemKeyTextBox.Text = certificate.GetKeyXml();
			string encoded = BufferUtil.GetString(certificate.GetCertificateBytes());
			if(encoded.Length > 0) {
				PemKeyTextBox.Text += "\r\n" + encoded;
			}
			selectedCertificate = certificate;
			ClearButton.Enabled = OkButton.Enabled = true;
		}
		private void ShowPpkKey(Certificate2 certificate) {
			PpkPathTextBox.Text = BufferUtil.GetString(certificate.GetStoreBytes());
			PpkPasswordTextBox.Text = certificate.GetStoreName();
			PpkKeyTextBox.Text = certificate.GetKeyXml();
			string encoded = BufferUtil.GetString(certificate.GetCertificateBytes());
			if(encoded.Length > 0) {
				PpkKeyTextBox.Text += "\r\n" + encoded;
			}
			selectedCertificate = certificate;
			ClearButton.Enabled = OkButton.Enabled = true;
		}
		private void PublicKeyDataTextBox_ModifiedChanged(object sender, System.EventArgs args) {
			// Modified is true only after a user edit. ShowPublicKey resets it to false, which
			// raises this event again but passes this check, so there is no loop. Empty text
			// clears the choice.
			if(PublicKeyDataTextBox.Modified) {
				string text;
				try {
					text = PublicKeyDataTextBox.Text;
					if(text.Length == 0) {
						ShowPublicKey(null);
					} else {
						ShowPublicKey(new Certificate2(BufferUtil.ToBytes(text)));
					}
				}
				catch(Exception ex) {
					MessageBox.Show(this, ex.Message, "Error Parsing Public Key Data", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
			}
		}
		private void ShowPublicKey(Certificate2 certificate) {
			if(certificate != null) {
				// Type 8 comes from a file, so the path is in the store bytes and the data in the
				// certificate bytes. For other types, such as pasted text, the store bytes are the
				// data and no path is shown.
				if(certificate.GetStoreType() == 8) {
					PublicKeyPathTextBox.Text = BufferUtil.GetString(certificate.GetStoreBytes());
					PublicKeyDataTextBox.Text = BufferUtil.GetString(certificate.GetCertificateBytes());
				} else {
					PublicKeyPathTextBox.Text = "";
					PublicKeyDataTextBox.Text = BufferUtil.GetString(certificate.GetStoreBytes());
				}
				ClearButton.Enabled = OkButton.Enabled = true;
			} else {
				ClearButton.Enabled = OkButton.Enabled = false;
			}
			PublicKeyDataTextBox.Modified = false;
			selectedCertificate = certificate;
		}
		private void SshKeyTextBox_ModifiedChanged(object sender, System.EventArgs args) {
			if(SshKeyTextBox.Modified) {
				string text;
				try {
					text = SshKeyTextBox.Text;
					if(text.Length == 0) {
						ShowSshKey(null);
					} else {
						// Pasted SSH text is built as type 10. A file opened through SshOpenButton
						// is type 13. SetSelectedCertificate sends both types to this tab.
						ShowSshKey(new Certificate2(10, BufferUtil.ToBytes(text), "", "*"));
					}
				}
				catch(Exception ex) {
					MessageBox.Show(this, ex.Message, "Error Parsing SSH Public Key Data", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
			}
		}
		private void ShowSshKey(Certificate2 certificate) {
			if(certificate != null) {
				SshKeyTextBox.Text = BufferUtil.GetString(certificate.GetCertificateBytes());
				ClearButton.Enabled = OkButton.Enabled = true;
			} else {
				ClearButton.Enabled = OkButton.Enabled = false;
			}
			SshKeyTextBox.Modified = false;
			selectedCertificate = certificate;
		}
		/// <summary>
		/// Each key is built from the path and password typed on its tab. Any failure to read or
		/// parse the file is shown in a message box, and the previous choice is kept.
		/// </summary>
		private void OpenButton_Click(object sender, System.EventArgs args) {
			try {
				if(sender == PemOpenButton) {
					ShowPemKey(new Certificate2(6, PemPathTextBox.Text, PemPasswordTextBox.Text, "*"));
				} else if(sender == PpkOpenButton) {
					ShowPpkKey(new Certificate2(14, PpkPathTextBox.Text, PpkPasswordTextBox.Text, "*"));
				} else if(sender == PublicKeyOpenButton) {
					ShowPublicKey(new Certificate2(PublicKeyPathTextBox.Text));
				} else if(sender == SshOpenButton) {
					ShowSshKey(new Certificate2(13, SshPathTextBox.Text, "", "*"));
				}
			}
			catch(Exception ex) {
				MessageBox.Show(this, ex.Message, "Error Opening File", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
		}
		private void ChangeUserButton_Click(object sender, System.EventArgs args) {
			try {
				UserChangeForm changeForm = new UserChangeForm();
				changeForm.ApplyResources(GetResources());
				if(changeForm.ShowDialog(this) == DialogResult.OK) {
					// After impersonating the chosen account, the user store list is reloaded, so
					// the listings come from that account. Any failure reverts the impersonation
					// before the error is shown.
					userAccounts.Impersonate(changeForm.GetUsername(), changeForm.GetPassword());
					ShowUserStore();
				}
			}
			catch(Exception ex) {
				userAccounts.Revert();
				MessageBox.Show(this, ex.Message, "Failed User Change", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
		}
		private void ShowPasswordCheckBox_CheckedChanged(object sender, EventArgs args) {
			if (sender == ShowPasswordCheckBox) {
				// Affects only the PFX password box. The PEM and PPK password boxes stay masked.
				this.PfxPasswordTextBox.UseSystemPasswordChar = !ShowPasswordCheckBox.Checked;
			}
		}
		public System.Resources.ResourceManager GetResources() { return resources; }
	}
}
