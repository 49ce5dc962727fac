' Reads the service address, person number and item date from sptCBParamsGet, then lists the
' charge codes with sptCBCodePercentGetTMList and asks the validation service about each one. It
' writes "OK", the service's error text or the exception message back through
' sptCBCodePercentSetValidation. One DAL serves every call, so its parameters are cleared before
' each procedure.
Namespace Support
    ''' <summary>
    ''' Checks every charge code of the Task Manager list against the PRIVEBEX project-validation
    ''' service (018's ProjectValidationService) and stores each result on the code.
    ''' </summary>
    Public Class ProjectValidationPRIVEBEX
        Private msConn As String
        Private u As New Utilities

        Public Sub New(ByVal ConnectionString As String)
            msConn = ConnectionString
        End Sub

        Public Sub ValidateProjectTasks()
            Dim d As New DAL(msConn)
            Dim sURL As String = ""
            Dim sPersonNumber As String = ""
            ' Stays today when sptCBParamsGet returns no row or an empty ExpenditureItemDate.
            Dim dteItem As Date = Today

            Dim drParms As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCBParamsGet")
            If d.Populated Then
                sURL = u.OverrideNull(drParms("URL"), "")
                sPersonNumber = u.OverrideNull(drParms("PersonNumber"), "")
                If u.OverrideNull(drParms("ExpenditureItemDate"), "").Length > 0 Then dteItem = CDate(drParms("ExpenditureItemDate"))
            End If

            d.RemoveParameters()
            Dim dvCodes As DataView = d.ExecuteDataView(CommandType.StoredProcedure, "sptCBCodePercentGetTMList")
            For Each drCode As DataRowView In dvCodes
                Dim sResult As String
                ' A failing call does not stop the loop: its exception message is stored as that
                ' code's result.
                Try
                    Dim v As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
                    v = New ProjectValidationService(sURL).validateProjectTask(u.OverrideNull(drCode("ProjectNumber"), ""), u.OverrideNull(drCode("TaskNumber"), ""), 0, "", u.OverrideNull(drCode("ExpenditureType"), ""), dteItem, sPersonNumber, u.OverrideNull(drCode("NonLaborResource"), ""))
                    sResult = If(v.valid, "OK", Trim(v.errorMessage))
                Catch ex As Exception
                    sResult = ex.Message
                End Try
                d.RemoveParameters()
                ' A null key is sent as 0.
                d.AddParameter("@CBCodePercentKey", u.OverrideNull(drCode("CBCodePercentKey"), 0L))
                d.AddParameter("@ValidationError", sResult)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptCBCodePercentSetValidation", True)
            Next
        End Sub
    End Class
End Namespace
