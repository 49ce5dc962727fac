' Serves client lookups used when editing item rates. getIRMDefaults gathers package settings, a
' customization flag, rate sheets and items. getProjectDetailsByNumber resolves a project number
' and then loads a task rate list for it. getVendor and getClient each validate one ID against the
' company. Every method returns early if initRequest fails, and clears parameters with
' RemoveParameters(False) before each stored-procedure call so an earlier call's parameters are
' not resent.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Framework.CommonObjects

    Public Class ItemRateManager
        Inherits RemoteObjectHandler

        Public Function getIRMDefaults(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' The data access object is created here only when the request setup left it unset.
            If d Is Nothing Then d = New DAL()
            MyBase.packageSetup(data, "", "timealltasks,prjChargeAny,prjExpenseCompletedTask", "UseGLCompany,UseTasks,RequireTasks,DefaultExpenseAccountFromItem", "", "")
            data("hasCustomization") = MyBase.hasCustomization("itemareacalc")

            d.RemoveParameters(False)
            ' Both loads call spInitLoad and differ only in @List. A result is added to data only
            ' when rows came back, so an absent key means an empty list.
            d.AddParameter("@List", "tItemRateSheetDetail", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            dt = d.ExecuteDataTable("spInitLoad")
            If d.Populated Then data.Add("RateSheets", dt)

            d.RemoveParameters(False)
            d.AddParameter("@List", "tItem", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            dt = d.ExecuteDataTable("spInitLoad")
            If d.Populated Then data.Add("Items", dt)

            Return setResponse()
        End Function

        Public Function getProjectDetailsByNumber(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ProjectNumber", u.OverrideBlank(parms("ProjectNumber")), 0, 0)
            d.AddParameter("@UserKey", u.OverrideBlank(parms("UserKey"), 0L, ""), 0, 0)
            dt = d.ExecuteDataTable("sptProjectValidNumberRow")
            If d.Populated Then
                data.Add("project", dt)
                ' A blank or zero EntityKey loads the project's own task rate list. Any other
                ' value loads the estimate's temporary task rates for the given Entity.
                If u.OverrideBlank(parms("EntityKey"), 0L, "") = 0 Then
                    d.RemoveParameters(False)
                    ' ProjectKey is read from the first project row before dt is replaced by the
                    ' task query.
                    d.AddParameter("@ProjectKey", dt.Rows(0)("ProjectKey"), 0, 0)
                    d.AddParameter("@AllTasks", u.OverrideBlank(parms("AllTasks"), 0L, ""), 0, 0)
                    d.AddParameter("@UserKey", u.OverrideBlank(parms("UserKey"), 0L, ""), 0, 0)
                    d.AddParameter("@RestrictCompletedTaskMode", -1L, 0, 0)
                    dt = d.ExecuteDataTable("sptTaskGetRateList")
                Else
                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.OverrideBlank(parms("Entity"), 0L, ""), 0, 0)
                    d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey"), 0L, ""), 0, 0)
                    d.AddParameter("@ProjectKey", dt.Rows(0)("ProjectKey"), 0, 0)
                    dt = d.ExecuteDataTable("sptEstimateTaskTempGetRateList")
                End If
                If d.Populated Then data.Add("tasks", dt)
            End If

            MyBase.setEndTime()
            Return response
        End Function

        Public Function getVendor(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@VendorID", u.OverrideBlank(parms("VendorID")), 0, 0)
            ' ActiveOnly is passed 1 as the fallback argument when the client omits it; getClient
            ' does the same.
            d.AddParameter("@ActiveOnly", u.OverrideBlank(parms("ActiveOnly"), 1L, ""), 0, 0)
            MyBase.addTable(d.ExecuteDataTable("sptCompanyValidVendorRow"), "vendor", "")

            Return setResponse()
        End Function

        Public Function getClient(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@CustomerID", u.OverrideBlank(parms("CustomerID")), 0, 0)
            d.AddParameter("@ActiveOnly", u.OverrideBlank(parms("ActiveOnly"), 1L, ""), 0, 0)
            MyBase.addTable(d.ExecuteDataTable("sptCompanyValidClientRow"), "client", "")

            Return setResponse()
        End Function

    End Class

End Namespace
