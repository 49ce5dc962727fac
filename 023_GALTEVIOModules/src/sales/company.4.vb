' Handles server requests that change company data: syncing a client's product list, bulk-editing
' several companies at once, setting one company's custom logo, and attaching users to a company.
' Each public entry point begins with initRequest and returns the shared response, so problems
' recorded through appendError reach the caller instead of being thrown. updateProducts is private
' and works through the class-level data object: it reads newDivisionKeys from it and adds
' newProductKeys to it. So any division keys it looks up must already be in data when it runs.
Option Strict Off
Imports System.Data.SqlClient

Namespace sales
	Partial Public Class Company
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        Private Sub updateProducts(ByVal val As com.TheSilentGroup.Fluorine.ASObject, ByVal key As Long)
            Dim i As Long
            Dim rs As System.Array
            Dim iObj As com.TheSilentGroup.Fluorine.ASObject
            Dim keyList As New com.TheSilentGroup.Fluorine.ASObject
            Dim newDivisionKeys As com.TheSilentGroup.Fluorine.ASObject = data("newDivisionKeys")
            Dim rowError As String = ""
            ' Set after the first blank-ID duplicate error, so that generic message is appended at
            ' most once across both the update and insert passes.
            Dim dupIDError As Boolean = False

            If val.ContainsKey("importedItems") Then
                Dim insert As New ArrayList
                ' Maps existing product names to their ClientProductKey; Hashtable.Add throws if
                ' the list returns the same ProductName twice.
                Dim productKeysByName As New Hashtable
                d.RemoveParameters()
                d.AddParameter("@ClientKey", key)
                dt = d.ExecuteDataTable("sptClientProductGetList")
                ' With no rows returned the table stays empty, so every imported item is treated
                ' as new.
                If d.Populated Then
                    For Each row As DataRow In dt.Rows
                        productKeysByName.Add(row("ProductName"), row("ClientProductKey"))
                    Next
                End If

                rs = val("importedItems")
                For i = 0 To rs.Length - 1
                    iObj = CType(rs.GetValue(i), com.TheSilentGroup.Fluorine.ASObject)
                    ' Matching is on the exact name with the Hashtable's default comparer.
                    ' Imported items whose name already exists are dropped, not updated, and two
                    ' imported items with the same new name are both inserted.
                    If Not productKeysByName.ContainsKey(iObj("ProductName")) Then
                        ' Gives each new item a unique negative placeholder key from its import
                        ' position; items at positions 0 and 3 get -1 and -4. These placeholders
                        ' become the lookup keys in newProductKeys.
                        iObj("ClientProductKey") = (i + 1) * -1
                        insert.Add(iObj)
                    End If
                Next
                ' Replaces any insertedItems the caller sent, so an import does not add to a
                ' client-built insert list.
                val("insertedItems") = insert.ToArray()

                ' Empty arrays are supplied only where missing, so the passes below can read
                ' Length without a null check.
                If Not val.ContainsKey("updatedItems") Then
                    val("updatedItems") = New Object() {}
                End If
                If Not val.ContainsKey("deletedItems") Then
                    val("deletedItems") = New Object() {}
                End If
            End If

            'Update first
            rs = val("updatedItems")
            For i = 0 To rs.Length - 1
                iObj = CType(rs.GetValue(i), com.TheSilentGroup.Fluorine.ASObject)
                d.RemoveParameters()
                d.AddParameter("@ClientProductKey", iObj("ClientProductKey"))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ClientKey", key)
                d.AddParameter("@ProductName", u.DBValue(iObj("ProductName")))
                d.AddParameter("@ProductID", u.DBValue(iObj("ProductID")))
                ' A negative division key is a placeholder translated through newDivisionKeys.
                ' Zero, or a missing key, goes to the else branch.
                If u.OverrideNull(iObj("ClientDivisionKey"), 0) < 0 Then
                    d.AddParameter("@ClientDivisionKey", u.DBValue(newDivisionKeys(iObj("ClientDivisionKey"))))
                Else
                    d.AddParameter("@ClientDivisionKey", u.DBValue(iObj("ClientDivisionKey"), 0))
                End If
                d.AddParameter("@Active", u.OverrideNull(iObj("Active"), 1))
                d.AddParameter("@Action", "update")
                d.ExecNonQuery("sptClientProductUpdate")
                ' -3 is the only return code handled here. A blank ProductID raises the generic
                ' message once; otherwise each offending ID gets its own message. Other negative
                ' codes add no error.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -3
                            rowError = u.OverrideBlank(iObj("ProductID"), "")

                            If rowError.Length = 0 Then
                                If Not dupIDError Then
                                    dupIDError = True
                                    appendError("Your system preferences require unique Product IDs", "row")
                                End If
                            Else
                                appendError("Product ID '" & iObj("ProductID") & "' is not a unique ID within the system and cannot be Updated", "row")
                            End If
                    End Select
                End If
            Next

            'Insert New
            rs = val("insertedItems")
            ' Sends the same parameters as the update pass but with @Action insert. Unlike the
            ' other loops, the element is assigned without CType, which relies on Option Strict
            ' Off.
            For i = 0 To rs.Length - 1
                iObj = rs.GetValue(i)
                d.RemoveParameters()
                d.AddParameter("@ClientProductKey", iObj("ClientProductKey"))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ClientKey", key)
                d.AddParameter("@ProductName", u.DBValue(iObj("ProductName")))
                d.AddParameter("@ProductID", u.DBValue(iObj("ProductID")))
                If u.OverrideNull(iObj("ClientDivisionKey"), 0) < 0 Then
                    d.AddParameter("@ClientDivisionKey", u.DBValue(newDivisionKeys(iObj("ClientDivisionKey"))))
                Else
                    d.AddParameter("@ClientDivisionKey", u.DBValue(iObj("ClientDivisionKey"), 0))
                End If
                d.AddParameter("@Active", u.OverrideNull(iObj("Active"), 1))
                d.AddParameter("@Action", "insert")
                d.ExecNonQuery("sptClientProductUpdate")
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -3
                            rowError = u.OverrideBlank(iObj("ProductID"), "")

                            If rowError.Length = 0 Then
                                If Not dupIDError Then
                                    dupIDError = True
                                    appendError("Your system preferences require unique Product IDs", "row")
                                End If
                            Else
                                appendError("Product ID '" & iObj("ProductID") & "' is not a unique ID within the system and cannot be Updated", "row")
                            End If
                    End Select
                End If
                ' Pairs each placeholder key with the procedure's return value so the caller can
                ' swap negative keys for saved ones. An insert that returns an error code such as
                ' -3 stores that code as its new key.
                keyList.Add(iObj("ClientProductKey"), d.ReturnValue)
            Next
            data.Add("newProductKeys", keyList)

            'Delete
            rs = val("deletedItems")
            ' Deletes send DBNull for name, division and Active; only the key, ProductID and
            ' owning company and client identify the row.
            For i = 0 To rs.Length - 1
                iObj = CType(rs.GetValue(i), com.TheSilentGroup.Fluorine.ASObject)
                d.RemoveParameters()
                d.AddParameter("@ClientProductKey", iObj("ClientProductKey"))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ClientKey", key)
                d.AddParameter("@ProductName", DBNull.Value)
                d.AddParameter("@ProductID", u.DBValue(iObj("ProductID")))
                d.AddParameter("@ClientDivisionKey", DBNull.Value)
                d.AddParameter("@Active", DBNull.Value)
                d.AddParameter("@Action", "delete")
                d.ExecNonQuery("sptClientProductUpdate")
                ' -2 means the product is on a media estimate and -1 on a project. Any other code
                ' is not reported.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -2
                            appendError("Product '" & iObj("ProductName") & "' is currently on a Media Estimate", "row")
                        Case -1
                            appendError("Product '" & iObj("ProductName") & "' is currently on a Project", "row")
                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Applies one set of options to every company in the comma-separated options CompanyKeys
        ''' list. Steps run in order: ownership check, folder check, one UPDATE for the chosen
        ''' fields, GL company access rows, then custom field values. Any exception is caught and
        ''' returned as a row error.
        ''' </summary>
        Public Function updateMultiple(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Try
                Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("options")
                Dim companyKeys As String = options("CompanyKeys")
                If Not String.IsNullOrEmpty(companyKeys) Then
                    ' Each key is parsed with CLng and written back, so a non-numeric entry throws
                    ' and lands in the catch; "12, 7" becomes "12,7".
                    companyKeys = String.Join(",", Array.ConvertAll(companyKeys.Split(CChar(",")), Function(k As String) CLng(k).ToString()))
                End If
                Dim moveKey As Long = 0
                Dim sql As String = "Select CompanyKey, ContactOwnerKey, CMFolderKey from tCompany Where CompanyKey in (" & companyKeys & ")"
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
                Dim folder As com.TheSilentGroup.Fluorine.ASObject

                ' If we're trying to update All companies that we don't own
                If Not f.GetUserRight(userKey, "editOtherCompanies") Then
                    ' Keeps only companies owned by someone else. If any remain, the request stops
                    ' before anything is written.
                    dv.RowFilter = "ContactOwnerKey <> " & userKey

                    If dv.Count > 0 Then
                        ' Then the user has selected some company(s) that didn't belong
                        ' to him, so return a error
                        appendError("You do not have the right to update all of the selected companies", "row")
                        Return response
                    End If
                End If

                'If we're moving the selected companies to a folder
                folder = options("Folder")
                Dim moveToPrivateFolder As Boolean = False

                If Not folder Is Nothing Then
                    ' moveKey is the target folder key, or 0 when blank. The folder is then looked
                    ' up again by that key in the request's folders collection, and its UserKey is
                    ' read from there.
                    moveKey = u.OverrideBlank(folder("CMFolderKey"), 0, "")
                    folder = parms("folders")(moveKey.ToString)

                    If Not IsNothing(folder) Then
                        ' A UserKey above zero marks a private folder; below, it forces
                        ' ContactOwnerKey to the current user when ownership is updated.
                        If folder("UserKey") > 0 Then moveToPrivateFolder = True
                    End If

                    If parms("moveToPrivate") = False Then
                        ' then the user isn't attemping to move the selected companies
                        ' to either a public folder or his own private one

                        If Not IsNothing(folder) AndAlso u.OverrideNull(folder("UserKey"), 0) > 0 Then
                            ' then the user isn't attemping to move the selected companies
                            ' to either a public folder or his own private one
                            d.RemoveParameters()
                            ' Fails the request if any selected company currently sits in a folder
                            ' whose UserKey is null or 0.
                            dv = d.ExecuteDataView(CommandType.Text, "Select CMFolderKey from tCMFolder (nolock) Where ISNULL(UserKey, 0) = 0 and CMFolderKey in (Select CMFolderKey from tCompany (nolock) Where CompanyKey in (" & companyKeys & "))")

                            If d.Populated Then
                                'then we have found a company that the user is trying to move to a private folder (not his)
                                appendError("You do not have the right to move public companies to a private folder", "row")
                                Return response
                            End If
                        End If

                    End If

                End If

                'Updating fields on companies
                Dim fieldsToUpdate As String = ""
                ' Each enabled flag appends one assignment, with a comma before all but the first.
                ' Setting the owner and source flags gives "ContactOwnerKey = <owner>, SourceKey =
                ' <source>".
                If options("updateOwnerKey") Then
                    ' Moving to a private folder overrides the requested OwnerKey with the current
                    ' user.
                    If moveToPrivateFolder Then
                        fieldsToUpdate = fieldsToUpdate & "ContactOwnerKey = " & userKey
                    Else
                        fieldsToUpdate = fieldsToUpdate & "ContactOwnerKey = " & u.SQLValue(options("OwnerKey"))
                    End If
                End If
                If options("updateAcctExec") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    fieldsToUpdate = fieldsToUpdate & "AccountManagerKey = " & u.SQLValue(options("AcctExecKey"))
                End If
                If options("updateSalesperson") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    fieldsToUpdate = fieldsToUpdate & "SalesPersonKey = " & u.SQLValue(options("SalespersonKey"))
                End If
                If options("updateFolder") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    ' Uses moveKey from the folder step, so with no folder given the companies get
                    ' CMFolderKey 0.
                    fieldsToUpdate = fieldsToUpdate & "CMFolderKey = " & u.SQLValue(moveKey, 0)
                End If
                If options("updateCompanyType") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    fieldsToUpdate = fieldsToUpdate & "CompanyTypeKey = " & u.SQLValue(options("CompanyTypeKey"))
                End If
                If options("updateSource") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    fieldsToUpdate = fieldsToUpdate & "SourceKey = " & u.SQLValue(options("SourceKey"))
                End If
                If options("updateCurrency") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    fieldsToUpdate = fieldsToUpdate & " CurrencyID = " & u.SQLValue(options("CurrencyID"))
                End If
                If options("") Then
                    If fieldsToUpdate.Length > 0 Then fieldsToUpdate = fieldsToUpdate & ", "
                    fieldsToUpdate = fieldsToUpdate & " = " & u.SQLValue(options(""))
                End If
                ' No UPDATE statement runs when no flag is set.
                If fieldsToUpdate.Length > 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "Update tCompany Set " & fieldsToUpdate & " Where CompanyKey in (" & companyKeys & ")", True)
                End If
                'done updating fields on companies

                'update GL Companies
                If options("updateGLCompany") Then
                    ' Only a GL company key above zero adds access rows, with one
                    ' sptGLCompanyAccessInsert call per selected company.
                    If u.OverrideBlank(options("GLCompanyKey"), 0, "") > 0 Then
                        Dim keys() As String = companyKeys.Split(CChar(","))

                        For Each key As Object In keys
                            d.RemoveParameters()
                            d.AddParameter("@Entity", "tCompany")
                            d.AddParameter("@EntityKey", CLng(key))
                            d.AddParameter("@GLCompanyKey", options("GLCompanyKey"))
                            d.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)
                        Next key
                    End If
                End If

                'update Custom Fields
                Dim customFields As com.TheSilentGroup.Fluorine.ASObject = options("CustomFields")
                Dim cfData As com.TheSilentGroup.Fluorine.ASObject = options("CustomFieldData")
                ' Entry "-1" of CustomFieldData supplies the field set key shared by all
                ' companies. It is read before the Count check, so it must be present even when no
                ' custom fields are sent.
                Dim newCFData As com.TheSilentGroup.Fluorine.ASObject = cfData("-1")
                If customFields.Count > 0 Then
                    Dim key As Long
                    Dim cKeys() As String
                    Dim cc As Long
                    Dim setKey As Long = newCFData("fieldSetKey")

                    cKeys = companyKeys.Split(CChar(","))

                    ' Writes every field value for every company, so 3 companies and 2 fields make
                    ' 6 calls to spCF_tFieldValueInsertUpdate.
                    For cc = 0 To cKeys.Length - 1
                        key = CLng(cKeys.GetValue(cc))
                        If customFields.Count > 0 Then
                            For Each element As Object In customFields.Keys
                                d.RemoveParameters()
                                d.AddParameter("@Entity", "tCompany")
                                d.AddParameter("@EntityKey", key)
                                d.AddParameter("@FieldSetKey", setKey)
                                d.AddParameter("@FieldDefKey", element)
                                d.AddParameter("@FieldValue", u.DBValue(customFields(element)))
                                d.AddParameter("@UserKey", userKey)
                                d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                            Next element
                        End If
                    Next
                End If
                'done updating Custom Fields

            Catch ex As Exception
                ' Only the exception message goes back to the caller. Any statements already
                ' executed before the failure are not reverted by this method.
                appendError(ex.Message, "row")
            End Try

            Me.setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Sets or clears CustomLogo on one company. A blank logo writes NULL; otherwise single
        ''' quotes are doubled to fit the string literal, so it's becomes 'it''s'.
        ''' </summary>
        Public Function updateLogo(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request) Then Return response

            Dim logo As String = u.OverrideBlank(parms("CustomLogo"), "")
            ' A blank CompanyKey becomes 0.
            Dim logoCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0, "")

            Dim sql As String = "Update tCompany SET CustomLogo = " & If(logo.Length = 0, "NULL", "'" & logo.Replace("'", "''") & "'") & " WHERE CompanyKey = " & logoCompanyKey

            d.ExecNonQuery(CommandType.Text, sql, True)

            ' Returns setResponse, where the other methods return response after setEndTime.
            Return setResponse()

        End Function

        ''' <summary>
        ''' Assigns each selected user to the company and copies the company's current name into
        ''' UserCompanyName. Because of the FROM join, a CompanyKey with no tCompany row updates no
        ''' users.
        ''' </summary>
        Public Function linkContacts(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim selected As System.Array = parms("Selected")
            Dim companyKey As Long = u.OverrideBlank(parms("CompanyKey"), 0, "")

            ' An empty selection returns at once, without calling setEndTime.
            If selected.Length < 1 Then Return response


            Dim i As Long
            Dim sql As String = ""

            d.RemoveParameters()

            Dim curUserKey As Long

            For i = 0 To selected.Length - 1
                ' Each selected element is read late-bound through Item("UserKey"), which Option
                ' Strict Off permits.
                curUserKey = selected.GetValue(i).Item("UserKey")

                sql = "UPDATE tUser "
                sql = sql & " SET tUser.CompanyKey = " & companyKey
                sql = sql & " ,tUser.UserCompanyName = c.CompanyName "
                sql = sql & " FROM tCompany c (NOLOCK) "
                sql = sql & " WHERE tUser.UserKey = " & curUserKey
                sql = sql & " AND c.CompanyKey = " & companyKey

                ' Runs one UPDATE per selected user rather than a single statement for the whole
                ' set.
                d.ExecNonQuery(CommandType.Text, sql, True)

            Next

            setEndTime()
            Return response
        End Function


    End Class

End Namespace
