' Diagnostic page with three independent query switches, Test, Version and DB. Any that equal 1
' each append their own output, so one request can combine them.
Namespace WJAPP

Partial Class siteTest
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim u As New GALTEVIO.Framework.Utilities
        If u.OverrideBlank(Request.QueryString("Test"), 0) = 1 Then
            Try
                Dim d As New GALTEVIO.Framework.DAL
                ' A trivial query against tPreference checks database connectivity; its rows are
                ' not read, only the DAL error count afterwards.
                d.ExecuteDataView(CommandType.Text, "Select CompanyKey from tPreference")
                If CDbl(d.ErrorCount) = 0 Then
                    Response.Write("Working")
                Else
                    Response.Write(d.ErrorsHTML())
                End If
            Catch ex As Exception
                Response.Write(ex.Message)
            End Try
        End If

        If u.OverrideBlank(Request.QueryString("Version"), 0) = 1 Then
            ' Prints the assembly version and CLR install folder, then the OS name, version and
            ' platform, then the web server's SERVER_SOFTWARE variable.
            Response.Write(System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString & "    /    " & System.Web.HttpRuntime.ClrInstallDirectory)
            Response.Write("<br>")
            Response.Write(My.MyWebExtension.Computer.Info.OSFullName.ToString & "    /    " & My.MyWebExtension.Computer.Info.OSVersion.ToString & "    /    " & My.MyWebExtension.Computer.Info.OSPlatform)
            Response.Write("<br>")
            Response.Write(Request.ServerVariables("SERVER_SOFTWARE"))
        End If

        If u.OverrideBlank(Request.QueryString("DB"), 0) = 1 Then
            Dim d As New GALTEVIO.Framework.DAL
            Dim dR As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tReleaseLog (nolock) Where LatestRelese = 1")
            ' Writes nothing unless a row marked LatestRelese = 1 exists; the install date uses
            ' the short-date format "d".
            If d.Populated Then
                Response.Write(dR("ReleaseID") & " Installed on " & Format(dR("DateInstalled"), "d"))
            End If
        End If

    End Sub

End Class

End Namespace
