' Handles API requests for service records on top of APIBase. GET reads services through
' Time.getServices, encrypts each ServiceKey, trims the columns and builds an array of rows. POST
' and PUT take parms("array") of 1 to 100 items. Each item is copied field by field into an EDI
' services import, and its success or error is appended on its own. PUT first resolves a missing
' serviceKey from serviceCode, and its error reports use the whole import result rather than only
' the first message.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports WJAPP.API.APIBase.StatusCodes
Imports WJAPP.Framework.CommonObjects
Imports MELVOTRO.Framework.CommonObjects
Imports System.Web

Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.API

Public Class Services

    Inherits APIBase

    Public Sub New(path As String)
        Me.path = path
    End Sub


    Public Overrides Sub getHandler()

        Dim time As New Framework.CommonObjects.Time()
        Dim result As New ASObject
        Dim data As New ASObject
        Dim ro As New RemoteObjectRequest(companyKey, userKey)
        ' Parameters are cleared before the request object is passed to getServices.
        ro.clearParams()

        result = time.getServices(ro)

        If (result("data").Count <= 0) Then
            Me.appendError("No services were found.")
        End If

        If (result("data").Count > 0) Then

            Dim dt As New DataTable
            ' Clone copies only the schema, with no rows, so ServiceKey can be retyped to String
            ' before any data is loaded.
            dt = result("data")("tService").Clone()
                dt.Columns("ServiceKey").DataType = Type.GetType("System.String")
                ' Load fills the retyped table and converts each ServiceKey to a string, so the
                ' encrypted value can be stored in the same column.
                dt.Load((result("data")("tService").CreateDataReader()))
                For i = 0 To dt.Rows.Count - 1
                    dt.Rows(i)("ServiceKey") = encrypt(dt.Rows(i)("ServiceKey"))
                Next
                ' Only these five columns are kept in the rows sent back.
                u.filterTableColumns(dt, "ServiceKey,ServiceCode,Description,HourlyCost,HourlyRate")
                data("service") = u.getArrayFromDataTable(dt)

        End If

    End Sub

    Public Overrides Sub postHandler()
        Dim EDI As New EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Services, companyKey, userKey)
        Dim matchResults As New ASObject
        Dim data As New ASObject
        ' A batch over the limit is rejected whole, and nothing is processed: 101 items fail, 100
        ' pass.
        If (parms("array").Length > 100) Then
            matchResults.Clear()
            matchResults("error") = responseErrors("-500", "adminService")
            Me.appendError(matchResults)
            setupResponse(context, TOO_MANY_REQUESTS)
            Return
        End If
        ' An empty array is rejected with BAD_REQUEST before any work is done.
        If (parms("array").Length = 0) Then
            matchResults.Clear()
            matchResults("error") = responseErrors("-501", "adminService")
            Me.appendError(matchResults)
            setupResponse(context, BAD_REQUEST)
            Return
        End If

        For Each item In parms("array")
            ' An item is skipped only when both serviceKey and serviceCode are blank. The error is
            ' recorded and the loop goes on to the next item.
            If (u.OverrideBlank(item("serviceKey")).Length = 0) Then
                If (u.OverrideBlank(item("serviceCode")).Length = 0) Then
                    matchResults.Clear()
                    matchResults("error") = responseErrors("-504", "adminService")
                    Me.appendError(matchResults)
                    Continue For
                End If
            End If

            ' matchResults and data are reused for every item, so they are cleared to keep values
            ' from leaking between items.
            matchResults.Clear()
            data.Clear()

            addFields(data, item)

            matchResults = EDI.ProcessData(data)
            ' Success is judged only by a positive serviceKey in the import result. That key is
            ' encrypted before it is returned with the original item.
            If (u.OverrideBlank(matchResults("serviceKey"), 0) > 0) Then
                Dim success As New ASObject
                success.Add("serviceKey", encrypt(matchResults("serviceKey")))
                success.Add("data", item)
                appendSuccess(success)
            Else
                Dim mresult As New ASObject
                ' Only the first error message from the import result is reported for this item.
                mresult.Add("error", matchResults("errors")(0)("message").ToString())
                appendError(mresult)
            End If

        Next

    End Sub

    Public Overrides Sub putHandler()
        Dim EDI As New EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Services, companyKey, userKey)
        Dim matchResults As New ASObject
        Dim data As New ASObject

        If (parms("array").Length > 100) Then
            matchResults.Clear()
            matchResults("error") = responseErrors("-500", "adminService")
            Me.appendError(matchResults)
            setupResponse(context, TOO_MANY_REQUESTS)
            Return
        End If
        If (parms("array").Length = 0) Then
            matchResults.Clear()
            matchResults("error") = responseErrors("-501", "adminService")
            Me.appendError(matchResults)
            setupResponse(context, BAD_REQUEST)
            Return
        End If

        For Each item In parms("array")
            matchResults.Clear()
            data.Clear()

            ' A blank or zero serviceKey sends the item through a lookup by serviceCode. A key
            ' that is present is copied straight into the import data.
            If (u.OverrideBlank(item("serviceKey"), 0) = 0) Then

                If (u.OverrideBlank(item("serviceCode"), "") <> "") Then

                    ' The resolved key is written back onto the item, so the success response
                    ' echoes it. It is added to the import data only if positive.
                    item("serviceKey") = ag.validService(companyKey, item("serviceCode"), -1)
                    If (item("serviceKey") > 0) Then
                        addField(data, item, "ServiceKey", "serviceKey")
                    End If

                End If

            Else

                addField(data, item, "ServiceKey", "serviceKey", True)

            End If

            addFields(data, item)

            ' Apart from the extra True argument, this is the same ProcessData call that POST
            ' makes.
            matchResults = EDI.ProcessData(data, True)
            If (u.OverrideBlank(matchResults("serviceKey"), 0) > 0) Then
                Dim success As New ASObject
                success.Add("serviceKey", encrypt(matchResults("serviceKey")))
                success.Add("data", item)
                appendSuccess(success)
            Else
                If (u.OverrideBlank(item("gridKey")).Length > 0) Then
                    ' The item's gridKey is stored in the shared gridKey field before the error
                    ' for this item is built.
                    gridKey = item("gridKey")
                End If
                Dim mresult As New ASObject
                    ' Unlike POST, the error is built from the whole import result, together with
                    ' the BAD_REQUEST status.
                    mresult.Add("error", responseErrors(matchResults, "services", BAD_REQUEST))
                appendError(mresult)
            End If
        Next

    End Sub

    Public Overrides Sub deleteHandler()

    End Sub

    ''' <summary>
    ''' Each call maps an import column name to the request property name. Most pairs differ only in
    ''' case, but glAccountKey feeds SalesAccountKey.
    ''' </summary>
    Private Sub addFields(ByVal data As ASObject, ByVal item As ASObject)

        data("isImport") = isImport

        addField(data, item, "ServiceCode", "serviceCode")
        addField(data, item, "Description", "description")
        addField(data, item, "HourlyRate1", "hourlyRate1")
        addField(data, item, "HourlyRate2", "hourlyRate2")
        addField(data, item, "HourlyRate3", "hourlyRate3")
        addField(data, item, "HourlyRate4", "hourlyRate4")
        addField(data, item, "HourlyRate5", "hourlyRate5")
        addField(data, item, "Active", "active")

        addField(data, item, "Description1", "description1")
        addField(data, item, "Description2", "description2")
        addField(data, item, "Description3", "description3")
        addField(data, item, "Description4", "description4")
        addField(data, item, "Description5", "description5")
        addField(data, item, "WorkTypeKey", "workTypeKey")
        addField(data, item, "SalesAccountKey", "glAccountKey")
        addField(data, item, "ClassKey", "classKey")
        addField(data, item, "HourlyCost", "hourlyCost")
        addField(data, item, "Taxable", "taxable")
        addField(data, item, "Taxable2", "taxable2")
        addField(data, item, "DepartmentKey", "departmentKey")
        addField(data, item, "AvalaraTaxCodeKey", "avalaraTaxCodeKey")

    End Sub

End Class
End Namespace
