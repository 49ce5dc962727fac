' Looks up a project's task rates, a vendor row or a client row for the current company. Each
' method first calls initRequest and returns the unchanged response if it fails. It then sets
' stored-procedure parameters from the request's parms, runs one or two procedures and hands the
' tables back through the shared response. getProjectDetailsByNumber chains two calls: the
' ProjectKey from the project row it finds is used to fetch that project's task list.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Functions

Public Class ItemRateManager
    Inherits RemoteObjectHandler
    Public Function getProjectDetailsByNumber(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response


        ' Defaults to 0 when blank and is used only on the project task branch below.
        Dim blnAllTask As Integer = OverrideBlank(parms("AllTasks"), 0)


        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectNumber", OverrideBlank(parms("ProjectNumber")))
        d.AddParameter("@UserKey", OverrideBlank(parms("UserKey"), 0))
        dt = d.ExecuteDataTable("sptProjectValidNumberRow")

        ' Tasks are looked up only when the project query returned rows, because the next step
        ' reads ProjectKey from the first row of that table.
        If d.Populated Then
            data.Add("Project", dt)

            ' A blank or zero EntityKey selects the project's own task rates. Any other value
            ' reads tasks from the estimate identified by Entity and EntityKey.
            If OverrideBlank(parms("EntityKey"), 0) = 0 Then
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", dt.Rows(0)("ProjectKey"))
                d.AddParameter("@AllTasks", blnAllTask)
                d.AddParameter("@UserKey", OverrideBlank(parms("UserKey"), 0))
                d.AddParameter("@RestrictCompletedTaskMode", DBBoolValue(OverrideBlank(parms("timeEntryMode"), False)))
                dt = d.ExecuteDataTable("sptTaskGetRateList")
            Else 'retrieve estimate
                d.RemoveParameters()
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, OverrideBlank(parms("Entity"), 0))
                d.AddParameter("@EntityKey", OverrideBlank(parms("EntityKey"), 0))
                d.AddParameter("@ProjectKey", dt.Rows(0)("ProjectKey"))
                dt = d.ExecuteDataTable("sptEstimateTaskTempGetRateList")
            End If
            If d.Populated Then data.Add("Tasks", dt)
        End If

        MyBase.setEndTime()
        Return response
    End Function

    Function getVendor(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@VendorID", OverrideBlank(parms("VendorID")))
        ' ActiveOnly defaults to 1 when blank.
        d.AddParameter("@ActiveOnly", OverrideBlank(parms("ActiveOnly"), 1))
        MyBase.addTable(d.ExecuteDataTable("sptCompanyValidVendorRow"))

        Return MyBase.setResponse()
    End Function

    Function getClient(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@CustomerID", OverrideBlank(parms("CustomerID")))
        d.AddParameter("@ActiveOnly", OverrideBlank(parms("ActiveOnly"), 1))
        MyBase.addTable(d.ExecuteDataTable("sptCompanyValidClientRow"))

        Return MyBase.setResponse()
    End Function

End Class
