' Prints the project notes for one contact activity. Rows are fetched by ContactActivityKey,
' sorted by project name and then by newest note first, and bound to the report; when nothing
' comes back, "No Data Found" is recorded instead.
Imports WJFW = GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
  Public Class ContactActivityProjectNote
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private localDAL As GALTEVIO.Framework.DAL = d
    Private UTIL As GALTEVIO.Framework.Utilities = Me

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      ' A missing aspxCaller value defaults to False and is passed on as initReport's second
      ' argument.
      Dim blnCalledFromASPX As Boolean = UTIL.OverrideBlank(request("aspxCaller"), False)
      If Not initReport(request, blnCalledFromASPX, False) Then
        Return response
      End If

      reportName = "ContactActivityProjectNote"
      rpt = New rptContactActivityProjectNote

      '****************************************************************************
      'Retrieve Main Data View
      '****************************************************************************


      localDAL.RemoveParameters()
      ' Only the one key is sent, after clearing any parameters left from earlier calls on the
      ' shared DAL.
      localDAL.AddParameter("@ContactActivityKey", SqlDbType.Int, UTIL.DBValue(parms("ContactActivityKey")))

      dv = localDAL.ExecuteDataView("spRptContactActivityProjectNote")

      If localDAL.Populated Then
        ' Projects are listed alphabetically, and within each project the most recent note comes
        ' first.
        dv.Sort = "ProjectName ASC, NoteDate DESC"
        rpt.DataSource = dv
      Else
        appendError("No Data Found", "row")
      End If
      If Not errorsExist Then
        runReport()
      End If
      setEndTime()
      Return response
    End Function

  End Class
End Namespace
