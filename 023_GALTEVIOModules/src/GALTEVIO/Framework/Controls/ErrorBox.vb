' Collects error messages and renders them as one HTML table with a themed error icon and an
' "Errors" header. AddError joins messages with "<br>". Render writes nothing until a non-empty
' message has been added, so callers may add errors at any point before the control renders.
Imports GALTEVIO.Modules
Namespace Global.GALTEVIO.Framework.Controls
Public Class ErrorBox
    Inherits System.Web.UI.Control

    Private msErrString As String = ""
    Private msWidth As String = "100%"
    Private mlTheme As Long = 0

    Public Sub AddError(ByVal Err As String)
        ' An empty message is stored but leaves the string empty, so no leading break appears;
        ' e.g. AddError("") then AddError("x") gives "x", and the box still renders nothing after
        ' only the first call.
        If Len(msErrString) > 0 Then
            msErrString &= "<br>" & Err
        Else
            msErrString = Err
        End If
    End Sub

    Private msImagePath As String = "../images/"
    Public Property ImagePath() As String
        Get
            Return msImagePath
        End Get
        Set(ByVal Value As String)
            msImagePath = Value
        End Set
    End Property

    ''' <summary>
    ''' The same Width value is applied to the table and to both text cells.
    ''' </summary>
    Public Property Width() As String
        Get
            Return msWidth
        End Get
        Set(ByVal Value As String)
            msWidth = Value
        End Set
    End Property

    Public Property Theme() As Long
        Get
            Return mlTheme
        End Get
        Set(ByVal Value As Long)
            mlTheme = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal oTextWriter As System.Web.UI.HtmlTextWriter)

        If msErrString.Length > 0 Then
            With oTextWriter
                .Write("<table border=0 cellpadding=0 cellspacing=0 width=""" & msWidth & """>")
                .Write("<tr>")
                ' The icon path joins ImagePath, the theme number and the file name, so the
                ' defaults give "../images/0/error.png".
                .Write("<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""" & msImagePath & mlTheme & "/error.png""></td>")
                .Write("<td class=""ErrorHeader"" width=""" & msWidth & """>Errors</td>")
                .Write("</tr><tr>")
                .Write("<td class=""ErrorBox"" width=""" & msWidth & """>" & msErrString & "</td>")
                .Write("</tr></table>")
            End With
        End If

    End Sub

End Class
End Namespace
