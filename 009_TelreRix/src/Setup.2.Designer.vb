Partial Class Setup
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtLDAPServerPort As TextBox
    Friend WithEvents Label35 As Label
    Friend WithEvents txtLDAPPassword As TextBox
    Friend WithEvents txtLDAPUserID As TextBox
    Friend WithEvents cmdTestLDAP As Button
    Friend WithEvents Label37 As Label
    Friend WithEvents chkLDAPAD As CheckBox
    Friend WithEvents lblLDAPAdmin As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents txtLDAPTestPassword As TextBox
    Friend WithEvents Label38 As Label
    Friend WithEvents txtLDAPTestUserID As TextBox
    Friend WithEvents Label39 As Label
    Friend WithEvents Label40 As Label
    Friend WithEvents txtLDAPSearchAttr As TextBox
End Class
