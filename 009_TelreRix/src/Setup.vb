' Declares the state and controls of a Windows Forms settings window. The state is a pair of
' private load flags, a site-name string, a public configuration manager and site ID, and an index
' for the site being shown. Each control field is declared WithEvents, so methods of this class
' can bind to its events with Handles clauses. Assigning a new object to such a field moves those
' handlers from the old object to the new one.
Imports DORLEMEXSupport.Support
Imports System.DirectoryServices
Imports chilkat

Partial Public Class Setup
    Inherits System.Windows.Forms.Form

#Region " Declarations "

    'Private Declarations
    ''' <summary>
    ''' This and the other Boolean flags here start False. Because they are Private, only code in
    ''' this class, in any of its partial files, can change them.
    ''' </summary>
    Private bLoaded As Boolean
    ''' <summary>
    ''' A single String rather than a collection, so any set of site names it carries has to be
    ''' packed into one value and split again by whoever reads it.
    ''' </summary>
    Private AllSiteNames As String

    'Public Declarations
    Public moConfigMgr As DORLEMEXSupport.ConfigMgr
    ''' <summary>
    ''' Starts as Nothing, as does the public configuration manager just above it. Both are Public,
    ''' so code outside the form can set or read them, and readers must cope with them being unset.
    ''' </summary>
    Public sSiteID As String

    'Internal Declarations

    Private miCurrentSiteIndex As Integer

    ''' <summary>
    ''' Friend lets any code in the same assembly reach these controls directly, not only this form.
    ''' WithEvents keeps the event wiring tied to whatever object the field currently holds.
    ''' </summary>
    Friend WithEvents chkLDAPUseSSL As System.Windows.Forms.CheckBox
    Friend WithEvents Label41 As Label
    Friend WithEvents cboLDAPSSLMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents cboLDAPVersion As System.Windows.Forms.ComboBox
    Friend WithEvents lblLDAPSearchScope As Label
    Friend WithEvents cboLDAPSearchScope As ComboBox
    Friend WithEvents Label45 As Label
    ''' <summary>
    ''' Ports are typed as free text, so a reader must parse the value and keep it within the TCP
    ''' port range of 1 to 65535. Empty or non-numeric text must also be handled before use.
    ''' </summary>
    Friend WithEvents txtWebSMTPPort As TextBox
    Friend WithEvents txtSMTPPort As TextBox
    Friend WithEvents Label44 As Label
    Friend WithEvents Label47 As Label
    Friend WithEvents Label46 As Label
    Friend WithEvents txtUserRegCode As TextBox
    Friend WithEvents lblUserRegCode As Label
    Friend WithEvents Label48 As Label
    ''' <summary>
    ''' A DateTimePicker always holds a full DateTime, so a caller wanting only the time of day must
    ''' take just that part of its Value.
    ''' </summary>
    Friend WithEvents dteAutoDailyTasks As DateTimePicker
    Friend WithEvents chkTMDBSettings As CheckBox
    Friend WithEvents Label50 As Label
    Friend WithEvents chkWebDBSettings As CheckBox
    Friend WithEvents Label49 As Label
    Friend WithEvents Label51 As Label
    Friend WithEvents fbSMTPPath As Button
    Friend WithEvents txtSMTPPath As TextBox
    ''' <summary>
    ''' Radio buttons are mutually exclusive only among siblings in the same parent container. These
    ''' three SMTP options and the three Web SMTP options below therefore need separate parents if
    ''' each group is to keep its own selection.
    ''' </summary>
    Friend WithEvents rbSMTPTLS As RadioButton
    Friend WithEvents rbSMTPSSL As RadioButton
    Friend WithEvents rbSMTPNone As RadioButton
    Friend WithEvents rbWebSMTPTLS As RadioButton
    Friend WithEvents rbWebSMTPSSL As RadioButton
    Friend WithEvents rbWebSMTPNone As RadioButton
    Friend WithEvents txtTestFromAddress As TextBox
    Friend WithEvents Label52 As Label
    Friend WithEvents Google As TabPage
    Friend WithEvents GroupBox9 As GroupBox
    Friend WithEvents Label54 As Label
    Friend WithEvents txtGoogleCalendarOAuthClientID As TextBox
    Friend WithEvents Label55 As Label
    Friend WithEvents txtGoogleCalendarOAuthClientSecret As TextBox
    Friend WithEvents Label56 As Label
    Friend WithEvents txtGoogleEmailOAuthClientID As TextBox
    Friend WithEvents Label57 As Label
    Friend WithEvents txtGoogleEmailOAuthClientSecret As TextBox
    Friend WithEvents tpLogging As TabPage
    Friend WithEvents btnActivate As Button
    Friend WithEvents Label53 As Label
    Friend WithEvents cboService As ComboBox
    Friend WithEvents btnDeactivate As Button
    Friend WithEvents btnCurrentLogging As Button
    Friend WithEvents txtNonSSOPrefix As TextBox
    Friend WithEvents Label58 As Label
    Friend WithEvents tpSysInfo As TabPage
    Friend WithEvents btnSysInfoCopy As Button
    Friend WithEvents txtSysInfo As TextBox
    Friend WithEvents btnSysInfoGet As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Label59 As Label
    Friend WithEvents txtGoogleSMTPOAuthClientID As TextBox
    Friend WithEvents Label60 As Label
    Friend WithEvents txtGoogleSMTPOAuthClientSecret As TextBox
    Private mbFormLoading As Boolean

#End Region

    ''' <summary>
    ''' Holds components that must be disposed together with the form, as in the usual Windows Forms
    ''' designer pattern. It stays Nothing until assigned, so disposal code has to test it first.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tpSchedule As System.Windows.Forms.TabPage
    Friend WithEvents txtWebPublicSiteAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtWebHelpLocation As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A dialog component rather than a control placed on the form; it shows nothing until its
    ''' ShowDialog method is called, and the chosen folder is then read from its SelectedPath
    ''' property.
    ''' </summary>
    Friend WithEvents fbWebSite As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtWebDownLoadChunkSize As System.Windows.Forms.TextBox
    Friend WithEvents btnTestConnect As System.Windows.Forms.Button
    Friend WithEvents cmdCopySettings As System.Windows.Forms.Button
    Friend WithEvents cmdCopyMailSettings As System.Windows.Forms.Button
    Friend WithEvents cbWebTimeZoneIndex As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' StatusBar is the older Windows Forms status control; its text is shown either through its
    ''' Text property or, when panels are enabled, through its Panels collection.
    ''' </summary>
    Friend WithEvents sbSettings As System.Windows.Forms.StatusBar
    Friend WithEvents txtProcID As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents dteAutoSchedule As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmdWebBrowse As System.Windows.Forms.Button
    Friend WithEvents cmbFileBrowse As System.Windows.Forms.Button
    Friend WithEvents cbWebFarm As System.Windows.Forms.CheckBox
    Friend WithEvents tpRegistration As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents txtRegistration As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents cmdUpdateRegistration As System.Windows.Forms.Button
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents cmdDAPath As System.Windows.Forms.Button
    Friend WithEvents txtDAPath As System.Windows.Forms.TextBox
    Friend WithEvents cbDiaryEmailsRun As System.Windows.Forms.CheckBox
    Friend WithEvents cbImportRun As System.Windows.Forms.CheckBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtEmailTestTo As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblWebSite As System.Windows.Forms.Label
    Friend WithEvents cmdPrev As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdNewSite As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents btnApplyToWebsite As System.Windows.Forms.Button
    Friend WithEvents LDAP As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents txtLDAPServer As System.Windows.Forms.TextBox
    Friend WithEvents txtLDAPRootDN As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    ''' <summary>
    ''' The timeout is entered as text, so it has to be converted to a number before it can be used.
    ''' Empty, negative or non-numeric input needs handling at that point.
    ''' </summary>
    Friend WithEvents txtLDAPTimeout As System.Windows.Forms.TextBox

End Class
