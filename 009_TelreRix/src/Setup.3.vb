' Declares a tab control plus files, database and mail tab pages on the Setup form as WithEvents
' fields, so methods with Handles clauses can attach to their events.
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports ChilkatDotNet45
Imports System.DirectoryServices
Imports nsoftware.IPWorksSSL

Partial Public Class Setup
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Protected access lets forms that inherit Setup reach these controls.
    ''' </summary>
    Protected WithEvents tcFiles As System.Windows.Forms.TabControl
    Protected WithEvents tpFiles As System.Windows.Forms.TabPage
    Protected WithEvents tpDatabase As System.Windows.Forms.TabPage
    Protected WithEvents tpMail As System.Windows.Forms.TabPage
#End Region


End Class
