' Serves department records through the APIBase handlers. getHandler reads either one department,
' looked up by an encrypted key from the query string, or the full list, and adds the rows to the
' response data under "department". postHandler and putHandler follow the same batch flow. Each
' rejects an empty batch or one over 100 items, maps every item through addDepartmentFields, and
' passes it to an EDI department import, recording a success or an error per item.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API


    Public Class Departments
        Inherits APIBase


        Public Sub New(ByVal path As String)
            ' ////-
            ' ////- Setup the path for future use.
            ' ////-
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()

        End Sub

        Public Overrides Sub getHandler()
            Dim objectRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim parts As Array = u.OverrideBlank(path).Split("/")
            Dim departmentKey As Long = 0
            Dim departmentObject As New MELVOTRO.Modules.Admin.Company.Department
            Dim departmentsTable As New DataTable
            Dim obj As ASObject

            Try
                ' Any query string key at all selects this branch. A request carrying only isZap=1
                ' leaves departmentsTable as the empty new DataTable, so "department" comes back
                ' as an empty list instead of the full list.
                If request.QueryString.HasKeys Then
                    ' ////-
                    ' ////- We expect parms in querystring for GET requests
                    ' ////-
                    If request.QueryString("departmentKey") IsNot Nothing Then
                        ' A present but empty departmentKey records -504 yet does not stop the
                        ' method, so the response still gets an empty "department" list.
                        If request.QueryString("departmentKey").Length > 0 Then
                            ' Decrypt undoes the Encrypt applied to keys returned by POST and PUT.
                            ' A value that fails to decrypt or convert to Long throws and is
                            ' reported by the Catch below.
                            departmentKey = CLng(Decrypt(request.QueryString("departmentKey")))

                            objectRequest.clearParams()
                            objectRequest.addParam("DepartmentKey", departmentKey)
                            obj = departmentObject.getData(objectRequest)

                            ' The single-record lookup returns its rows under "table", while
                            ' loadDepartments below returns them under "list".
                            departmentsTable = obj("data")("table")
                        Else
                            errors.Add("-504")
                            ' ////-
                            ' ////- Append the error code to the codes collection
                            ' ////-
                        End If
                    End If
                Else
                    objectRequest.clearParams()
                    obj = departmentObject.loadDepartments(objectRequest)

                    departmentsTable = obj("data")("list")
                End If

                ' With isZap equal to 1, the row list is wrapped in a one-element ArrayList, so
                ' clients receive a list containing the list of rows.
                If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                    Dim arrField As New ArrayList From {
                    getArrayListFromDataTable(departmentsTable)
                }
                    data.Add("department", arrField)
                Else
                    data.Add("department", getArrayListFromDataTable(departmentsTable))
                End If

            Catch ex As Exception
                ' Every failure in the block, including a bad key, ends here as a message. No
                ' status code is set here.
                appendError("Unknown error: " + ex.Message)
            Finally


            End Try
        End Sub

        Public Overrides Sub postHandler()
            Dim imp As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Department, companyKey, userKey)
            Dim asObject1 As New ASObject
            Dim asObject2 As New ASObject
            Dim source As New ASObject

            ' The size limit is checked before any item is imported, so 101 items are all rejected
            ' with TOO_MANY_REQUESTS while 100 are processed.
            If (parms("array").Length > 100) Then
                asObject1.Clear()
                asObject1.Add("error", responseErrors("-500", "departments"))
                appendError(asObject1)
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            End If

            If (parms("array").Length = 0) Then
                asObject1.Clear()
                asObject1.Add("error", responseErrors("-501", "departments"))
                appendError(asObject1)
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            ' Items are imported one at a time and a failing item does not stop the loop, so one
            ' response can mix successes and errors.
            For Each obj In (CType(parms("array"), IEnumerable))
                asObject1 = New ASObject
                asObject2 = New ASObject
                source = New ASObject


                addDepartmentFields(source, obj)

                asObject2 = imp.ProcessData(source)

                If asObject2.ContainsKey("errors") Then
                    Dim errors As New ASObject
                    ' gridKey is set from the item before the error is built and is never cleared
                    ' in this loop, so an item without a gridKey keeps the value from an earlier
                    ' failed item.
                    If u.OverrideBlank(obj("gridKey")).Length > 0 Then gridKey = obj("gridKey")
                    errors.Add("error", responseErrors(asObject2, "departments", APIBase.StatusCodes.BAD_REQUEST))
                    appendError(errors)
                Else
                    ' The new key is encrypted in the same form that getHandler decrypts, so
                    ' clients can pass it straight back as departmentKey.
                    If asObject2.ContainsKey("DepartmentKey") Then asObject1.Add("departmentKey", Encrypt(asObject2("DepartmentKey")))
                    asObject1.Add("data", obj)
                    appendSuccess(asObject1)
                End If
            Next
        End Sub

        Public Overrides Sub putHandler()

            Dim imp As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Department, companyKey, userKey)
            Dim asObject1 As New ASObject
            Dim asObject2 As New ASObject
            Dim source As New ASObject

            If (parms("array").Length > 100) Then
                asObject1.Clear()
                asObject1.Add("error", responseErrors("-500", "departments"))
                appendError(asObject1)
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            End If

            If (parms("array").Length = 0) Then
                asObject1.Clear()
                asObject1.Add("error", responseErrors("-501", "departments"))
                appendError(asObject1)
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            For Each obj In (CType(parms("array"), IEnumerable))
                asObject1 = New ASObject
                asObject2 = New ASObject
                source = New ASObject

                addDepartmentFields(source, obj)

                ' This matches postHandler except that ProcessData receives True as its second
                ' argument.
                asObject2 = imp.ProcessData(source, True)

                If asObject2.ContainsKey("errors") Then
                    Dim errors As New ASObject
                    If u.OverrideBlank(obj("gridKey")).Length > 0 Then gridKey = obj("gridKey")
                    errors.Add("error", responseErrors(asObject2, "departments", APIBase.StatusCodes.BAD_REQUEST))
                    appendError(errors)
                Else
                    If asObject2.ContainsKey("DepartmentKey") Then asObject1.Add("departmentKey", Encrypt(asObject2("DepartmentKey")))
                    asObject1.Add("data", obj)
                    appendSuccess(asObject1)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Copies the request's camel-case names onto the import's field names. DepartmentKey gets
        ''' an extra True argument, and isImport comes from the base class.
        ''' </summary>
        Private Sub addDepartmentFields(dest As ASObject, src As Object)
            dest("isImport") = isImport

            addField(dest, src, "DepartmentName", "departmentName")
            addField(dest, src, "DepartmentKey", "departmentKey", True)
            addField(dest, src, "Active", "active")
        End Sub
    End Class
End Namespace
