' Decrypts a query-string argument, looks up an estimate, runs one of two report classes for it
' and redirects the browser to the generated file. The estimate's layout key picks the report: a
' designer report with linked spec-sheet keys when positive, otherwise a standard project
' estimate. Both paths share one parameter object, and any failure is logged instead of being
' shown.
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Services.Services
Imports GALTEVIO.Dao.Services
Imports GALTEVIO.Modules.Services.Methods
Imports System.Math
Imports System.Data.SqlClient
Imports GALTEVIO.Common.Config
Imports GALTEVIO.Common.Utilities
Imports GALTEVIO.Common.Utilities.Util
Imports com.TheSilentGroup.Fluorine

Namespace Services
Partial Class runreport
    Inherits Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The decrypted QS value must hold at least four pipe-separated fields; fewer fields,
            ' or non-numeric keys, throw and fall to the Catch.
            Dim args() As String = Decrypt(Request.QueryString("QS"), True, False).Split("|"c)
            Dim reportName As String
            Dim estimateKey As Integer
            Dim authenticateCompanyKey As Integer
            Dim authenticateIndividualKey As Integer
            Dim specsheets As String = ""

            reportName = args(0)

            estimateKey = Convert.ToInt32(args(1))

            authenticateCompanyKey = Convert.ToInt32(args(2))
            authenticateIndividualKey = Convert.ToInt32(args(3))

            Dim estimateRow As DataRow = f.GetEstimateRow(estimateKey)
            ' A null LayoutKey becomes 0, which sends the request to the standard report below.
            Dim layoutKey As Long = OverrideNull(estimateRow("LayoutKey"), 0L)
            Dim projectKey As Long = OverrideBlank(estimateRow("ProjectKey"), 0L, "")

            Dim reportParameters As New ASObject
            Dim resultObject As New ASObject
            Dim resultData As ASObject
            Dim report As Object

            If (layoutKey > 0) Then
                report = New GALTEVIO.Reports.DesignerReports.Estimate

                ' The parameter list is cleared first so leftovers from earlier calls don't reach
                ' the spec-sheet query.
                d.RemoveParameters(False)
                d.AddParameter("Entity", "tEstimate", 0, 0)
                d.AddParameter("EntityKey", estimateKey, 0, 0)

                For Each row As DataRowView In d.ExecuteDataView("sptSpecSheetLinkGetList")

                    ' Keys are comma-joined, so rows 3 then 7 give "3,7"; with no rows the string
                    ' stays empty.
                    If (specsheets.Length > 0) Then specsheets &= ","
                    specsheets &= row("SpecSheetKey")

                Next

            Else

                report = New GALTEVIO.Reports.StandardReports.ProjectEstimate

            End If

            ' The estimate key is stored under both spellings so either report can read it.
            reportParameters.Item("EstimateKey") = estimateKey
            reportParameters.Item("estimateKey") = estimateKey
            reportParameters.Item("layoutKey") = layoutKey
            reportParameters.Item("projectKey") = projectKey
            reportParameters.Item("specSheetKeys") = specsheets
            resultObject.Item("parameters") = reportParameters
            resultObject.Item("aspxCaller") = True
            resultObject.Item("authentication") = getEncryptedAuthToken(CLng(authenticateCompanyKey), CLng(authenticateIndividualKey), 5L, "")

            ' The report is typed as Object, so this call is late-bound and its result must carry
            ' a fileName item.
            resultData = report.run(resultObject)

            ' Passing False avoids aborting the thread; CompleteRequest then skips the remaining
            ' pipeline events.
            Response.Redirect(GetAppSetting("PublicSiteAddress") & "/report_files/" & resultData.Item("fileName"), False)
            Context.ApplicationInstance.CompleteRequest()

        Catch ex As Exception

            ' The error is recorded but not rethrown, so no redirect happens.
            AppendError(ex.Message & vbCrLf & ex.StackTrace)

        End Try

    End Sub

End Class
End Namespace
