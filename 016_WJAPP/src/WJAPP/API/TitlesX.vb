' Exposes titles through an API by overriding APIBase's delete, get, post and put handlers.
' Deletes and single reads take an encrypted titleKey from the query string and decrypt it before
' calling Billing.Title, while a read without titleKey loads all titles for the company. Post and
' put follow the same path: each element of parms("array") is mapped by addTitleFields and passed
' to a titles EDI processor. Each item's success or error is appended to the response separately.
' A batch must hold from 1 to 100 items.
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports MELVOTRO.API
Imports MELVOTRO.Framework.CommonObjects
Imports MELVOTRO.Modules.Admin
Imports WJFramework
Imports MELVOTRO.Modules.Admin.Billing
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class TitlesX
  Inherits APIBase

  ''' <summary>
  ''' The path is kept for getHandler, but the title to read or delete is chosen only from the query
  ''' string.
  ''' </summary>
  Public Sub New(path As String)
    Me.path = path
  End Sub

  Public Overrides Sub deleteHandler()
    ' Deletes are refused unless the AllowAPIDeletes setting converts to True, with False passed
    ' as the fallback.
    Dim allowAPIDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
    If Not allowAPIDeletes Then
      responseInvalid()
      Exit Sub
    End If

    Dim titleData As New Billing.Title
    Dim options As New RemoteObjectRequest(companyKey, userKey)
    Dim response As New ASObject
    Dim source As New ASObject
    Try
      ' Determine the title to delete
      If request.QueryString.HasKeys _
     AndAlso request.QueryString("titleKey") IsNot Nothing _
     AndAlso request.QueryString("titleKey").Length > 0 Then
        ' Parse to find the title to delete
        Dim fields As New DataManager
        Dim delitems As New ArrayList()
        Dim delItem As New ASObject

        ' Deletion goes through updateTitle rather than a delete call: the decrypted key becomes
        ' the single entry of deletedItems and is sent as the "lines" parameter.
        delItem("TitleKey") = Decrypt(request.QueryString("titleKey"))
        delitems.Add(delItem)
        fields.deletedItems = delitems.ToArray
        options.clearParams()
        options.addParam("lines", fields.toASObject)
        titleData.updateTitle(options)
        response.Add("message", "Title Deleted.")
        appendSuccess(response)
      Else
        ' A missing or empty titleKey records error code -504 and changes no data.
        errors.Add("-504")
      End If

    Catch ex As Exception
      ' Any exception, including one raised while decrypting the key, is reported as an error
      ' message instead of being rethrown.
      appendError("Unknown error: " & ex.Message)
    Finally
    End Try
  End Sub

  Public Overrides Sub getHandler()
    Dim options As New RemoteObjectRequest(companyKey, userKey)
    Dim params As Array = u.OverrideBlank(path).Split("/")
    Dim titleKey As Long = 0

    ' Now handle individual titles by ID
    Dim titleData As New Billing.Title
    Dim dt As New DataTable
    Try
      ' Load the title data
      If request.QueryString("titleKey") IsNot Nothing Then
        ' A titleKey that is present but empty records -504, while an absent titleKey falls to the
        ' branch that lists every title for the company.
        If request.QueryString("titleKey") IsNot Nothing AndAlso request.QueryString("titleKey").Length > 0 Then
          titleKey = Decrypt(request.QueryString("titleKey"))
          options.clearParams()
          options.addParam("TitleKey", titleKey)
          options.addParam("CompanyKey", companyKey)
          Dim response As ASObject = titleData.getData(options)
          ' A single lookup reads the "table" entry of the result's data, while a list load reads
          ' "list".
          dt = response("data")("table")
        Else
          errors.Add("-504")
        End If
      Else
        options.clearParams()
        options.addParam("CompanyKey", companyKey)
        Dim response As ASObject = titleData.loadTitles(options)
        dt = response("data")("list")
      End If

      ' With isZap=1 the whole row list is nested as one element of another list, so "title" holds
      ' [[rows]] instead of [rows]. An absent or blank isZap counts as 0.
      If u.OverrideBlank(request.QueryString("isZap"), 0) = 1 Then
        Dim listArray As New ArrayList
        listArray.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
        data.Add("title", listArray)
      Else
        data.Add("title", getArrayListFromDataTable(dt, Nothing, Nothing))
      End If
    Catch ex As Exception
      appendError("Unknown error: " & ex.Message)
    Finally
    End Try
  End Sub

  Public Overrides Sub postHandler()
    Dim processor As New EDI(EDI.ImportType.Titles, companyKey, userKey)
    Dim response As New ASObject
    Dim status As New ASObject
    Dim fields As New ASObject
    ' Over 100 items gets -500 with TOO_MANY_REQUESTS, and an empty array gets -501 with
    ' BAD_REQUEST. In both cases no item is processed.
    If parms("array").Length > 100 Then
      response.Clear()
      response.Add("error", responseErrors("-500", "titles"))
      appendError(response)
      APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
      Exit Sub
    ElseIf parms("array").Length = 0 Then
      response.Clear()
      response.Add("error", responseErrors("-501", "titles"))
      appendError(response)
      APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
      Exit Sub
    End If

    ' Items are processed one by one, so a failed item does not stop later ones. The encrypted key
    ' only reaches the caller on success, because the response holding it is appended only in the
    ' success branch.
    For Each src In parms("array")
      response = New ASObject
      status = New ASObject
      fields = New ASObject

      addTitleFields(fields, src)

      status = processor.ProcessData(fields)
      If status.ContainsKey("TitleKey") Then
        response.Add("titleKey", Encrypt(status("TitleKey")))
      End If
      If status.ContainsKey("errors") Then
        Dim tmpError As New ASObject
        ' gridKey is not local to the loop, so an item without its own gridKey keeps the value set
        ' by an earlier failed item.
        If u.OverrideBlank(src("gridKey")).Length > 0 Then gridKey = src("gridKey")
        tmpError.Add("error", responseErrors(status, "titles", APIBase.StatusCodes.BAD_REQUEST))
        appendError(tmpError)
      Else
        response.Add("data", src)
        appendSuccess(response)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Uses the same limits and per-item flow as postHandler, so a change to one usually belongs in
  ''' both.
  ''' </summary>
  Public Overrides Sub putHandler()
    Dim processor As New EDI(EDI.ImportType.Titles, companyKey, userKey)
    Dim response As New ASObject
    Dim status As New ASObject
    Dim fields As New ASObject
    If parms("array").Length > 100 Then
      response.Clear()
      response.Add("error", responseErrors("-500", "titles"))
      appendError(response)
      APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
      Exit Sub
    ElseIf parms("array").Length = 0 Then
      response.Clear()
      response.Add("error", responseErrors("-501", "titles"))
      appendError(response)
      APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
      Exit Sub
    End If

    For Each src In parms("array")
      response = New ASObject
      status = New ASObject
      fields = New ASObject

      addTitleFields(fields, src)

      status = processor.ProcessData(fields)
      If status.ContainsKey("TitleKey") Then
        response.Add("titleKey", Encrypt(status("TitleKey")))
      End If
      If status.ContainsKey("errors") Then
        Dim tmpError As New ASObject
        If u.OverrideBlank(src("gridKey")).Length > 0 Then gridKey = src("gridKey")
        tmpError.Add("error", responseErrors(status, "titles", APIBase.StatusCodes.BAD_REQUEST))
        appendError(tmpError)
      Else
        response.Add("data", src)
        appendSuccess(response)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Copies request properties onto the processor's field names. DepartmentKey and WorkTypeKey are
  ''' each filled from two sources, a name or ID and then a key, and the key call passes True as its
  ''' last argument.
  ''' </summary>
  Private Sub addTitleFields(dest As ASObject, src As Object)
    ' The handler's isImport value is stamped onto every item before its fields are added.
    dest("isImport") = isImport
    addField(dest, src, "TitleID", "titleID", False)
    addField(dest, src, "TitleName", "titleName", False)
    addField(dest, src, "HourlyRate", "hourlyRate", False)
    addField(dest, src, "HourlyCost", "hourlyCost", False)
    addField(dest, src, "DepartmentKey", "departmentName", False)
    addField(dest, src, "DepartmentKey", "departmentKey", True)
    addField(dest, src, "Active", "active", False)
    addField(dest, src, "WorkTypeKey", "workTypeID", False)
    addField(dest, src, "WorkTypeKey", "workTypeKey", True)
    addField(dest, src, "Taxable", "taxable", False)
    addField(dest, src, "Taxable2", "taxable2", False)
  End Sub

End Class
End Namespace
