' Builds the labor-title popup data for an estimate task. The caller's current and standard title
' rates are staged in two SQL Server temporary tables on one connection that is kept open. The
' sptEstimateTaskLaborTitleGetPopup procedure then runs with the service, company and project
' keys. Its table goes into the response under "titles", after which both temporary tables are
' dropped and auto close is turned back on.
Imports System.Math
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Project.Data.EstimateData
Imports GALTEVIO.Modules.Accounting.Data
Imports GALTEVIO.Framework.Data
Imports com.TheSilentGroup.Fluorine

Namespace Project
	Partial Public Class Estimate
		Inherits TransactionEntryBase
		Implements IValidation

        ''' <summary>
        ''' Always returns response, but the work below runs only when initRequest returns True.
        ''' </summary>
        Public Function getTitles(request As ASObject) As ASObject
            If initRequest(request, True, False) Then

                ' Each array holds ASObject rows with TitleKey, Hours, Rate, Cost and Gross
                ' fields, and an empty array simply leaves its table empty.
                Dim titles As Array = parms("titles")
                Dim standardTitles As Array = parms("standardTitles")

                ' Temporary tables named with # belong to one SQL Server session, so the
                ' connection must stay open across the separate commands for the tables to exist
                ' during the procedure call.
                d.AutoCloseConnection = False

                Dim sql As String
                sql = "create table #standardrate (TitleKey int not null, Hours decimal(24, 4) null, Rate money null, Gross money null, Cost money null)"
                ' The same d object runs every statement, so parameters from the previous command
                ' are cleared first.
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)

                sql = "create table #currentrate (TitleKey int not null, Hours decimal(24, 4) null, Rate money null, Gross money null, Cost money null)"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' Insert titles with current rates
                For Each parms As ASObject In titles
                    ' Inside this loop parms is the loop variable for each row and shadows the
                    ' request parameters of the same name.
                    Dim titleKey As Long = u.OverrideBlank(parms("TitleKey"), 0L, "")
                    Dim Hours As Double = u.OverrideBlank(parms("Hours"), 0.0, "", 2)
                    Dim rate As Double = u.OverrideBlank(parms("Rate"), 0.0, "", 5)
                    Dim cost As Double = u.OverrideBlank(parms("Cost"), 0.0, "", 5)
                    Dim Gross As Double = u.OverrideBlank(parms("Gross"), 0.0, "", 2)

                    sql = "insert #currentrate (TitleKey, Hours, Rate, Gross, Cost) "
                    sql &= " values(@TitleKey, @Hours, @Rate, @Gross, @Cost)"

                    d.RemoveParameters(False)
                    d.AddParameter("@TitleKey", titleKey, 0, 0)
                    d.AddParameter("@Hours", Hours, 0, 0)
                    d.AddParameter("@Rate", rate, 0, 0)
                    d.AddParameter("@Gross", Gross, 0, 0)
                    d.AddParameter("@Cost", cost, 0, 0)
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Next

                ' Insert titles with standard rates
                For Each parms As ASObject In standardTitles
                    ' Same row mapping as the current-rate loop, written into #standardrate
                    ' instead.
                    Dim titleKey As Long = u.OverrideBlank(parms("TitleKey"), 0L, "")
                    Dim Hours As Double = u.OverrideBlank(parms("Hours"), 0.0, "", 2)
                    Dim rate As Double = u.OverrideBlank(parms("Rate"), 0.0, "", 5)
                    Dim cost As Double = u.OverrideBlank(parms("Cost"), 0.0, "", 5)
                    Dim Gross As Double = u.OverrideBlank(parms("Gross"), 0.0, "", 2)

                    sql = "insert #standardrate (TitleKey, Hours, Rate, Gross, Cost) "
                    sql &= " values(@TitleKey, @Hours, @Rate, @Gross, @Cost)"

                    d.RemoveParameters(False)
                    d.AddParameter("@TitleKey", titleKey, 0, 0)
                    d.AddParameter("@Hours", Hours, 0, 0)
                    d.AddParameter("@Rate", rate, 0, 0)
                    d.AddParameter("@Gross", Gross, 0, 0)
                    d.AddParameter("@Cost", cost, 0, 0)
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Next

                ' Call stored procedure
                d.RemoveParameters(False)
                ' After the loops parms again means the request parameters, so ServiceKey and
                ' ProjectKey come from the request, not from a title row.
                d.AddParameter("@ServiceKey", u.OverrideBlank(parms("ServiceKey"), 0L, ""), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0L, ""), 0, 0)
                Dim titleTable As DataTable = d.ExecuteDataTable("sptEstimateTaskLaborTitleGetPopup")
                data.Add("titles", titleTable)

                ' The tables are dropped while the session is still held open, before auto close
                ' is restored.
                sql = "drop table #currentrate"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)

                sql = "drop table #standardrate"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)

                d.AutoCloseConnection = True

                MyBase.setEndTime()
            End If
            Return response
        End Function
    End Class
End Namespace
