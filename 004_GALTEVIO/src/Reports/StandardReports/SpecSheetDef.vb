' Lists the fields of one field set through spCF_GetFieldSetFields and binds them to the
' spec-sheet report. A DAL created inside run carries the single FieldSetKey parameter, which
' defaults to 0 when blank.
Imports GALTEVIO.Framework
Imports WJFW = GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

  Public Class SpecSheetDef
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private UTIL As GALTEVIO.Framework.Utilities = Me

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

      Dim blnCalledFromASPX As Boolean = UTIL.OverrideBlank(request("aspxCaller"), False)
      ' Created fresh for each call instead of using a shared instance.
      Dim localDAL As New DAL

      If Not initReport(request, blnCalledFromASPX, False) Then
        Return response
      End If


      '****************************************************************************
      'Retrieve Parameters
      '****************************************************************************

      localDAL.AddParameter("@FieldSetKey", UTIL.OverrideBlank(parms("FieldSetKey"), 0), 0, 0)


      ' No Populated check follows, so an empty result is still bound and rendered rather than
      ' recorded as "No Data Found".
      dv = localDAL.ExecuteDataView("spCF_GetFieldSetFields")

      reportName = "SpecSheetDef"
      rpt = New rptSpecSheetDef
      rpt.DataSource = dv


      If Not errorsExist Then
        runReport()
      End If
      setEndTime()
      Return response

    End Function

  End Class


End Namespace
