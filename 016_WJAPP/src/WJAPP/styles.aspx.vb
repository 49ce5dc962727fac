' Page that serves style values for the site. It sets response caching first. When a "CK" query
' value is present, it loads a "style" DB session for that key. It then assigns fixed literal
' defaults for fonts, breadcrumb colours, list colours and form colours.
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

Namespace WJAPP

Partial Public Class styles
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dbsession As New GALTEVIO.Framework.DBSession

        ' Buffering plus Expires = 20 lets the browser reuse the response for 20 minutes, and
        ' "private" keeps shared caches from storing it.
        Response.BufferOutput = True
        Response.Expires = 20
        Response.CacheControl = "private"


        If Not Request.QueryString("CK") Is Nothing Then
            ' CLng throws on a non-numeric CK, so a malformed value fails the page before any
            ' colour is set.
            dbsession.Load("style", CLng(Request.QueryString("CK")))
        End If
        ' The assignments below are plain literals with no leading dot, so each request gets the
        ' same values whatever style session was loaded.
        With dbsession

            msFont = "Arial, Helvetica, sans-serif"

            ' Nine breadcrumb levels share one background colour, and the nine text colours below
            ' are all black.
            msCookieCrumb_Color1 = "#e1e1e1"
            msCookieCrumb_Color2 = "#e1e1e1"
            msCookieCrumb_Color3 = "#e1e1e1"
            msCookieCrumb_Color4 = "#e1e1e1"
            msCookieCrumb_Color5 = "#e1e1e1"
            msCookieCrumb_Color6 = "#e1e1e1"
            msCookieCrumb_Color7 = "#e1e1e1"
            msCookieCrumb_Color8 = "#e1e1e1"
            msCookieCrumb_Color9 = "#e1e1e1"

            msCookieCrumb_Text1 = "#000000"
            msCookieCrumb_Text2 = "#000000"
            msCookieCrumb_Text3 = "#000000"
            msCookieCrumb_Text4 = "#000000"
            msCookieCrumb_Text5 = "#000000"
            msCookieCrumb_Text6 = "#000000"
            msCookieCrumb_Text7 = "#000000"
            msCookieCrumb_Text8 = "#000000"
            msCookieCrumb_Text9 = "#000000"

            msActionBar_Color = "#CCCCCC"

            msListBorder_Color = "#cbcbcb"
            msListHeader_Color = "#cbcbcb"
            msListGroupHeader_Color = "#cbcbcb"
            msListGroupFooter_Color = "#cbcbcb"
            ' The two alternating list-row colours: white for one row, light grey for the other.
            msList1_Color = "#ffffff"
            msList2_Color = "#e1e1e1"
            msListSelected_Color = "#666666"
            msListFooter_Color = "#cccccc"

            msFormBorder_Color = "#cbcbcb"

            msFormSectionHeader_Color = "#666666"
            msFormSubSectionHeader_Color = "#CCCCCC"
            msFormLabel_Color = "#FFFFFF"
            msFormEdit_Color = "#FFFFFF"
        End With
    End Sub

End Class

End Namespace
