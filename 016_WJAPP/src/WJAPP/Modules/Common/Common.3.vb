' Merges groups of contacts into one surviving contact per group for a remote-object request. The
' caller sends comma-separated HeaderKeys and a MergeDS row set. Within each RowKey group the
' first row is the merge-to contact and every later row is merged from. Each group is checked and
' loaded through late-bound CM.Contact calls, then saved once with updateData. Each merged row is
' then finished by the sptUserMergeContact procedure and a merge log entry. Failures are gathered
' into an errors list instead of stopping the request, so other groups still run.
#Region "Imports"
Imports GALTEVIO
Imports GALTEVIO.Framework.Common
Imports com.TheSilentGroup.Fluorine
Imports System.Text.RegularExpressions
Imports WJAPP.Modules.CM
Imports WJAPP.Modules.WF
Imports MELVOTRO.Modules.WF
Imports GALTEVIO.Framework
#End Region

Namespace WJAPP.Modules.Common
    Partial Public Class [Common]
        Inherits RemoteObjectHandler

#Region "Public Functions"

#Region "Merging"

#Region "Contact Merging"

        ''' <summary>
        ''' Returns the response from initRequest when that fails. Otherwise it returns the response
        ''' of the last group's updateData, with any gathered errors added under "errors".
        ''' </summary>
        Private Function mergeContacts(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            'Security
            If Not hasRight("mergeContacts", True) Then Return setResponseAccessDenied()

            ' Declared As Object, so getUserBasic, mergeContact and updateData below are bound at
            ' run time.
            Dim userRo As Object = New CM.Contact
            Dim CMObj1 As ASObject = Nothing
            Dim CMObj2 As ASObject = Nothing

            Dim FromEmail As String = String.Empty
            Dim userNames As New Hashtable

            Dim roReq2 As New RemoteObjectRequest(companyKey, userKey)
            Dim dsMerge As Array = CType(parms("MergeDS"), Array)
            Dim mergeFrom() As String
            Dim fromUserKey As Integer

            Dim tcErrorObj As ASObject = Nothing
            Dim tcResponseAL As New ArrayList
            Dim mergeToContactBasicObj As ASObject = Nothing
            Dim newUserKey As Integer
            ' Starts at -1 so the first group never matches a real key. It then holds the RowKey
            ' whose merge-to contact is loaded, which is how the second pass tells the merge-to
            ' row from the merge-from rows.
            Dim mergeToRowKey As Integer = -1
            Dim continueToNext As Boolean = False

            ' Each comma-separated entry names one RowKey group in dsMerge, so "5,7" processes
            ' group 5 and then group 7.
            mergeFrom = CType(parms, Hashtable)("HeaderKeys").ToString.Split(",")

            ' Merge From Contacts
            For c As Integer = 0 To mergeFrom.Length - 1
                Dim rowKey As String = mergeFrom(c)
                Dim userKeys As New ArrayList
                ' Find Contacts with matching RowKeys
                Dim combineToFirst As Boolean = True
                ' This first pass only validates. The first matching row is passed over as the
                ' merge-to, and any later row flagged as a current or past full user rejects the
                ' whole group before anything is loaded or changed.
                For rs As Integer = 0 To dsMerge.Length - 1
                    If dsMerge(rs)("RowKey") = rowKey Then
                        If combineToFirst Then
                            combineToFirst = False
                        Else
                            If dsMerge(rs)("FullUser") > 0 Then
                                dsMerge(rs)("Status") = "ERROR"
                                tcErrorObj = New ASObject
                                tcErrorObj.Add("message", "You cannot Merge any Merge From Contacts that are or have been full users")
                                tcErrorObj.Add("RowKey", rowKey)
                                ' RowOrder 0 marks an error against the whole group rather than
                                ' one row.
                                tcErrorObj.Add("RowOrder", 0)
                                tcResponseAL.Add(tcErrorObj)
                                continueToNext = True
                                Exit For
                            End If
                        End If
                    End If
                Next

                ' Clears the flag before moving on, so the next group starts unflagged.
                If continueToNext Then
                    continueToNext = False
                    Continue For
                End If

                ' Find Contacts with matching RowKeys
                For rs As Integer = 0 To dsMerge.Length - 1
                    If dsMerge(rs)("RowKey") <> rowKey Then
                        Continue For
                    End If
                    ' Example: with rows (RowKey 5, ContactKey 10), (5, 11) and (5, 12), the row
                    ' with contact 10 takes this branch and sets mergeToRowKey to 5, so contacts
                    ' 11 and 12 take the Else branch.
                    If mergeToRowKey <> CDbl(rowKey) Then
                        newUserKey = CInt(dsMerge(rs)("ContactKey"))

                        ' Get Merge To Contact Basic
                        mergeToRowKey = CInt(rowKey)
                        roReq2.clearParams()
                        roReq2("parameters")("contactKey") = newUserKey
                        CMObj1 = userRo.getUserBasic(roReq2)

                        ' Get the User Object for the Merge To Contact
                        mergeToContactBasicObj = getASObjectFromFirstRow(CMObj1, "tContact", False)

                        ' Set the contacts username for history log
                        FromEmail = f.GetUserName(newUserKey)

                        '*** Replace Custom fields on the MergeToContactBasic Object for history              
                        Dim tc As New ASObject
                        tc.Add("CF", CMObj1("data")("contact")("CF"))

                        ' *** Assign Custom fields to the MergeToContact object.                       
                        mergeToContactBasicObj.Add("CF", tc("CF"))
                        ' The custom fields from the basic lookup are attached, and validation of
                        ' them is flagged off before the object is sent to updateData.
                        mergeToContactBasicObj.Add("skip_cf_validation", 1)

                        ' A missing or zero UserKey means the merge-to contact was not found. The
                        ' group is abandoned, and continueToNext makes the outer loop skip its
                        ' update.
                        If OverrideNull(mergeToContactBasicObj("UserKey"), 0) = 0 Then
                            dsMerge(rs)("Status") = "ERROR"
                            tcErrorObj = New ASObject
                            tcErrorObj.Add("message", "This Merge To Contact could not be found. Please refresh your list using the Search button")
                            tcErrorObj.Add("RowKey", rowKey)
                            tcErrorObj.Add("RowOrder", dsMerge(rs)("RowOrder"))
                            tcResponseAL.Add(tcErrorObj)
                            continueToNext = True
                            Exit For
                        End If
                    Else
                        ' Each merge-from row is loaded on its own. A missing contact fails only
                        ' that row, reported with RowKey 0 and its own RowOrder, and the rest of
                        ' the group carries on.
                        fromUserKey = CInt(dsMerge(rs)("ContactKey"))
                        roReq2.clearParams()
                        roReq2("parameters")("contactKey") = fromUserKey
                        CMObj1 = userRo.getUserBasic(roReq2)

                        CMObj2 = getASObjectFromFirstRow(CMObj1, "tContact", False)

                        If OverrideNull(CMObj2("UserKey"), 0) = 0 Then
                            dsMerge(rs)("Status") = "ERROR"
                            tcErrorObj = New ASObject
                            tcErrorObj.Add("message", "This Contact could not be found. Please refresh your list using the Search button")
                            tcErrorObj.Add("RowKey", 0)
                            tcErrorObj.Add("RowOrder", dsMerge(rs)("RowOrder"))
                            tcResponseAL.Add(tcErrorObj)
                        Else
                            ' If no Error Object was created add merge objects to arrayList
                            userKeys.Add(fromUserKey & "|" & dsMerge(rs)("RowOrder"))
                            'Set UserName of user being deleted for admin log table
                            userNames(fromUserKey) = f.GetUserName(fromUserKey)

                            ' Both objects are handed over per row before updateData saves the
                            ' merge-to contact once for the whole group.
                            userRo.mergeContact(CMObj2, mergeToContactBasicObj)
                        End If
                    End If
                Next

                If continueToNext Then
                    continueToNext = False
                    Continue For
                End If

                roReq2.clearParams()
                roReq2("parameters")("contactData") = mergeToContactBasicObj

                ' response is replaced for each group, so only the last group's result is
                ' returned. Earlier groups report only through tcResponseAL.
                response = userRo.updateData(roReq2)
                If response.ContainsKey("errors") Then
                    Dim errHT As ArrayList = CType(response("errors"), ArrayList)
                    Dim eli As Integer
                    Dim errorMessage As String = String.Empty
                    tcErrorObj = New ASObject
                    For eli = 0 To errHT.Count - 1
                        ' All messages from the update are joined into one string, each followed
                        ' by " <br>", for a single group-level error.
                        errorMessage += errHT(eli)("message") + " <br>"
                    Next
                    tcErrorObj.Add("message", errorMessage)
                    tcErrorObj.Add("RowKey", rowKey)
                    tcErrorObj.Add("RowOrder", 0)
                    tcResponseAL.Add(tcErrorObj)

                    ' Removed so that the single errors entry added at the end does not meet an
                    ' existing key.
                    response.Remove("errors")
                Else

                    ' The per-contact procedure runs only when the group's update succeeded. It is
                    ' called once per merged contact, and a return value of 1 means success.
                    For i As Integer = 0 To userKeys.Count - 1
                        Dim bulkArray As Object = userKeys(i).Split("|")

                        db.Parameters.Clear()
                        db.AddParameter("@OldUserKey", CInt(bulkArray(0)), 0, 0)
                        db.AddParameter("@NewUserKey", newUserKey, 0, 0)
                        db.AddParameter("@MergedBy", userKey, 0, 0)
                        db.ExecNonQuery("sptUserMergeContact")
                        If db.ReturnValue <> 1 Then
                            tcErrorObj = New ASObject
                            tcErrorObj.Add("RowKey", 0)
                            tcErrorObj.Add("RowOrder", CInt(bulkArray(1)))
                            ' Known negative return codes map to specific messages, and any other
                            ' value gets the generic message.
                            Select Case db.ReturnValue
                                Case -100
                                    tcErrorObj.Add("message", "Could Not select this Contacts data")
                                Case -101
                                    tcErrorObj.Add("message", "Could Not select the Merge To Contacts data")
                                Case -102
                                    tcErrorObj.Add("message", "Could Not delete this Contact")
                                Case -103
                                    tcErrorObj.Add("message", "Error encountered inserting into the log")
                                Case -104
                                    tcErrorObj.Add("message", "The Owner Company Keys between this Contact and the Merge To Contact do not match")
                                Case Else
                                    tcErrorObj.Add("message", "An unknown error occurred attempting to merge Contacts")
                            End Select
                            tcResponseAL.Add(tcErrorObj)
                        Else
                            ' Log merge
                            logMergeDelete("Contact", CInt(bulkArray(0)), userNames(CInt(bulkArray(0))).ToString(), newUserKey, FromEmail)
                        End If
                    Next
                End If
            Next

            ' The errors key is added only when something failed, so a clean run returns the last
            ' update's response unchanged.
            If tcResponseAL.Count > 0 Then
                response.Add("errors", tcResponseAL)
            End If
            Return response

        End Function

#End Region
#End Region

#End Region

    End Class
End Namespace
