' Produces a billing worksheet report for a mobile request. Page_Load sets up the request, loads
' the user's settings and reads billingKey, which is 0 when blank; for the "getReport" method,
' getReport passes the report options on and returns the generated file's name in the response.
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules
Imports GALTEVIO.Modules.Project
Imports GALTEVIO.Reports
Imports GALTEVIO.Reports.StandardReports
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.BSD


Public Class billingWorksheets
    Inherits GALTEVIO.Framework.MobilePage

    Protected key As Long

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.initRequest(True) Then

            s.Load("user", userKey, False)

            key = u.OverrideBlank(parms("billingKey"), 0, "")

            Select Case methodName
                Case "getReport"
                    getReport()
            End Select
        End If
    End Sub

    Protected Sub getReport()
        Dim fileName As String = ""

        ' ExportType is always 2; each option flag below is read from the request parameters and
        ' defaults to 0 when absent.
        AddParam("ExportType", 2)
        AddParam("BillingKeys", key)
        AddParam("DisplayMode", u.OverrideBlank(parms("DisplayMode"), 0, ""))
        AddParam("Bill", u.OverrideBlank(parms("Bill"), 0, ""))
        AddParam("MarkAsBilled", u.OverrideBlank(parms("MarkAsBilled"), 0, ""))
        AddParam("WriteOff", u.OverrideBlank(parms("WriteOff"), 0, ""))
        AddParam("Transfers", u.OverrideBlank(parms("Transfers"), 0, ""))
        AddParam("MarkOnHold", u.OverrideBlank(parms("MarkOnHold"), 0, ""))
        AddParam("MarkAsBillable", u.OverrideBlank(parms("MarkAsBillable"), 0, ""))
        AddParam("DoNotBill", u.OverrideBlank(parms("DoNotBill"), 0, ""))
        AddParam("ChangesOnly", u.OverrideBlank(parms("ChangesOnly"), 0, ""))
        fileName = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingWorksheets, True, Nothing)


        ' Only the file name is returned, so the client fetches the report separately.
        oResponse("fileName") = fileName
        sendResponse()
    End Sub
End Class
