' Part of the Setup class, these helpers copy attachments from a project request, a lead or an
' activity into the project's WebDAV storage, and turn numeric project setting codes into display
' labels. Each copy helper builds a WebDAV object bound to the current user, company and project.
' It then loads the source's attachment rows through the shared data object d and copies each
' usable row. The request and activity helpers then list the WebDAV folder and copy any missing
' file once more. A file still missing after that is reported through appendError. The label
' functions stand alone and return an empty string for any code they do not list.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework

Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Projects
Partial Public Class Setup
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region " Handler Process "

#Region " Helper Functions "


    ''' <summary>
    ''' Copies every attachment of the project request identified by requestKey into the root of the
    ''' project's WebDAV folder, then checks the folder and retries files that did not arrive.
    ''' </summary>
    Private Sub copyRequestAttachments(ByVal projectKey As Long, ByVal requestKey As Long)

        Dim objFunc As New GALTEVIO.Framework.Functions
        ' Set to True and never changed, so every test of this flag takes the WebDAV branch.
        Dim inWebDAVFlag As Boolean = True
        Dim objWebDAV As GALTEVIO.Framework.WebDAV = Nothing
        Dim lngAttOriginalKey As Long
        Dim lngAttKey As Long
        Dim strDestPath As String
        Dim strAttFileName As String
        Dim blnProcess As Boolean
        Dim intWebDAVLoopMax As Integer
        Dim arySource As Array
        Dim htTarget As Hashtable
        Dim dvList As DataView
        Dim drv As DataRowView

        If inWebDAVFlag Then
            ' The WebDAV object is tied to userKey, companyKey and projectKey, so every copy below
            ' lands in this project's storage.
            objWebDAV = New GALTEVIO.Framework.WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "", 0)
        End If
        If Not inWebDAVFlag Then
        End If

        ' With inWebDAVFlag True this condition holds no matter what lngAttKey is; lngAttKey is
        ' never assigned here and stays 0.
        If inWebDAVFlag Or lngAttKey > 0 Then
            ' d is shared across calls, so parameters left over from an earlier query are cleared
            ' before this query's parameters are added.
            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "ProjectRequest", 0, 0)
            d.AddParameter("@EntityKey", requestKey, 0, 0)
            dvList = d.ExecuteDataView("sptAttachmentGetEntityList")
            ' When the query returns no rows, nothing is copied and the verification pass is
            ' skipped.
            If d.Populated Then
                For Each drv In dvList
                    lngAttOriginalKey = u.OverrideNull(drv.Item("AttachmentKey"), 0)
                    strAttFileName = u.OverrideNull(drv.Item("FileName"))
                    ' Skips rows whose AttachmentKey was null or 0 (overridden to 0) or whose file
                    ' name is empty.
                    If lngAttOriginalKey > 0 And strAttFileName.Length > 0 Then
                        If inWebDAVFlag Then
                            objWebDAV.copyAttachmentToProject(u.OverrideNull(drv.Item("Path")), strAttFileName, u.OverrideNull(drv.Item("FileID")), "")
                        Else
                            strDestPath = u.GetAppSetting("FileRoot")
                            ' For example, FileRoot "D:\Files" with companyKey 12 and attachment
                            ' 345 named "plan.pdf" builds "D:\Files\12\Attachments\345.pdf", if
                            ' FileExtension yields "pdf".
                            If Not strDestPath.EndsWith("\") Then
                                strDestPath &= "\"
                            End If
                            strDestPath &= companyKey & "\Attachments\"
                            strDestPath &= lngAttOriginalKey & "." & u.FileExtension(strAttFileName)
                        End If
                    End If
                Next

                'Do a check for the files in WebDAV
                If inWebDAVFlag Then
                    ' Holds the lowercased names of files currently in the WebDAV folder. It is
                    ' rebuilt on each pass.
                    htTarget = New Hashtable
                    intWebDAVLoopMax = 0

                    'This loop will copy any file that exists in Fluorine but not in WebDAV.  It only copies once because we don't want
                    'to override any changes that may have occured in this folder in WebDAV.
                    Do
                        'The loop will check every time to see if something new has been added to the 
                        'WebDAV folder
                        blnProcess = False
                        ' Lists the project's root folder, matching the empty destination used by
                        ' the copies above.
                        arySource = objWebDAV.getFolderItems("", "", True, False)

                        ' Cleared each pass so the second listing reflects files copied during the
                        ' first pass.
                        htTarget.Clear()
                        For Each objWebDAVFile As ASObject In arySource
                            If u.OverrideBlank(objWebDAVFile.Item("Type")) = "resource" Then
                                ' Names are lowercased so the comparison ignores case. The
                                ' Contains check is there because Hashtable.Add throws on a
                                ' duplicate key.
                                strAttFileName = u.OverrideBlank(objWebDAVFile.Item("Name")).ToLower
                                If Not htTarget.Contains(strAttFileName) Then
                                    htTarget.Add(strAttFileName, strAttFileName)
                                End If
                            End If
                        Next

                        For Each drv In dvList
                            strAttFileName = u.OverrideNull(drv.Item("FileName"))
                            ' Unlike the first loop, this check does not skip rows with a zero key
                            ' or an empty name.
                            If Not htTarget.Contains(strAttFileName.ToLower) Then
                                'This file is in fluorine, but not WebDAV
                                If intWebDAVLoopMax = 0 Then
                                    blnProcess = True

                                    objWebDAV.copyAttachmentToProject(u.OverrideNull(drv.Item("Path")), strAttFileName, "", "")
                                Else
                                    appendError("Request file: " & strAttFileName & " could not be copied to project", "row", "", "")
                                End If
                            End If
                        Next

                        ' Leaves after the first listing when nothing was missing, so the folder
                        ' is listed once in the common case.
                        If Not blnProcess Then
                            Exit Do
                        End If

                        ' The counter limits the loop to passes 0 and 1, so a file is retried at
                        ' most once.
                        intWebDAVLoopMax += 1
                    Loop While intWebDAVLoopMax <= 1


                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies every attachment linked to the lead identified by leadKey into the project's WebDAV
    ''' root, in one pass and with no verification listing.
    ''' </summary>
    Private Sub copyOpportunityAttachments(ByVal projectKey As Long, ByVal leadKey As Long)

        Dim objFunc As New GALTEVIO.Framework.Functions
        Dim inWebDAVFlag As Boolean = True
        Dim objWebDAV As GALTEVIO.Framework.WebDAV = Nothing
        Dim lngAttOriginalKey As Long
        Dim lngAttKey As Long
        Dim strDestPath As String
        Dim strAttFileName As String
        Dim dvList As DataView
        Dim drv As DataRowView

        If inWebDAVFlag Then
            ' Built before the query so that the copies inside the loop target this project's
            ' storage.
            objWebDAV = New GALTEVIO.Framework.WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "", 0)
        End If

        If inWebDAVFlag Or lngAttKey > 0 Then
            d.RemoveParameters(False)
            ' The entity type "Lead" and leadKey select which attachments the shared stored
            ' procedure returns.
            d.AddParameter("@AssociatedEntity", "Lead", 0, 0)
            d.AddParameter("@EntityKey", leadKey, 0, 0)
            dvList = d.ExecuteDataView("sptAttachmentGetEntityList")
            ' When no rows are returned, the method ends without copying anything.
            If d.Populated Then
                For Each drv In dvList
                    lngAttOriginalKey = u.OverrideNull(drv.Item("AttachmentKey"), 0)
                    strAttFileName = u.OverrideNull(drv.Item("FileName"))
                    ' Rows with a zero key or an empty file name are skipped.
                    If lngAttOriginalKey > 0 And strAttFileName.Length > 0 Then
                        If inWebDAVFlag Then
                            objWebDAV.copyAttachmentToProject(u.OverrideNull(drv.Item("Path")), strAttFileName, u.OverrideNull(drv.Item("FileID")), "")
                        Else
                            strDestPath = u.GetAppSetting("FileRoot")
                            If Not strDestPath.EndsWith("\") Then
                                strDestPath &= "\"
                            End If
                            strDestPath &= companyKey & "\Attachments\"
                            strDestPath &= lngAttOriginalKey & "." & u.FileExtension(strAttFileName)
                        End If
                    End If
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Copies an activity's attachments into destPath within the project's WebDAV storage. attKey
    ''' can limit the copy to one attachment, and fileString to a set of keys. Each copy is recorded
    ''' in the WebDAV file history with its size, and a check-and-retry pass follows.
    ''' </summary>
    Private Sub copyActivityAttachments(ByVal projectKey As Long, ByVal activityKey As Long, Optional ByVal fileString As String = "", Optional ByVal attKey As Long = 0, Optional ByVal destPath As String = "")

        Dim objFunc As New GALTEVIO.Framework.Functions
        Dim inWebDAVFlag As Boolean = True
        Dim objWebDAV As GALTEVIO.Framework.WebDAV = Nothing
        Dim lngAttOriginalKey As Long
        Dim lngAttKey As Long
        Dim strDestPath As String
        Dim strAttFileName As String
        Dim blnProcess As Boolean
        Dim intWebDAVLoopMax As Integer
        Dim arySource As Array
        Dim htTarget As Hashtable
        Dim dvList As DataView
        Dim drv As DataRowView

        If inWebDAVFlag Then
            objWebDAV = New GALTEVIO.Framework.WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "", 0)
        End If
        If Not inWebDAVFlag Then
        End If

        If inWebDAVFlag Or lngAttKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "tActivity", 0, 0)
            d.AddParameter("@EntityKey", activityKey, 0, 0)
            ' Uses the activity-specific procedure. The same d is reused later for history writes,
            ' so its parameters are reset before each use.
            dvList = d.ExecuteDataView("sptAttachmentGetActivityList")
            If d.Populated Then
                For Each drv In dvList
                    lngAttOriginalKey = u.OverrideNull(drv.Item("AttachmentKey"), 0)
                    ' And binds tighter than Or, so this means (key = attKey And attKey > 0) Or
                    ' attKey = 0. An attKey of 0 accepts every row, while an attKey of 7 accepts
                    ' only the row with key 7.
                    If lngAttOriginalKey = attKey And attKey > 0 Or attKey = 0 Then
                        ' fileString is a pipe-delimited key list, and a key must appear with a
                        ' pipe on each side. For example, "|3|7|" admits keys 3 and 7 but not 37.
                        ' An empty fileString applies no filter.
                        If fileString.Length > 0 AndAlso InStr(fileString, "|" & lngAttOriginalKey & "|") = 0 Then Continue For
                        strAttFileName = u.OverrideNull(drv.Item("FileName"))
                        If lngAttOriginalKey > 0 And strAttFileName.Length > 0 Then
                            If inWebDAVFlag Then
                                objWebDAV.copyAttachmentToProject(u.OverrideNull(drv.Item("Path")), strAttFileName, u.OverrideNull(drv.Item("FileID")), destPath)
                                ' Records the copy in the file history with source project 0, the
                                ' destination folder, the file name and the size from the
                                ' attachment row.
                                d.RemoveParameters(False)
                                d.AddParameter("@SourceProjectKey", 0L, 0, 0)
                                d.AddParameter("@DestProjectKey", projectKey, 0, 0)
                                d.AddParameter("@DestPath", destPath, 0, 0)
                                d.AddParameter("@FileName", strAttFileName, 0, 0)
                                d.AddParameter("@Type", "attachment", 0, 0)
                                d.AddParameter("@FileSize", u.OverrideNull(drv.Item("Size")), 0, 0)
                                d.ExecNonQuery("sptWebDavFileHistoryUpdateFileSize")
                            Else
                                strDestPath = u.GetAppSetting("FileRoot")
                                If Not strDestPath.EndsWith("\") Then
                                    strDestPath &= "\"
                                End If
                                strDestPath &= companyKey & "\Attachments\"
                                strDestPath &= lngAttOriginalKey & "." & u.FileExtension(strAttFileName)
                            End If
                        End If
                    End If
                Next

                'Do a check for the files in WebDAV
                If inWebDAVFlag Then
                    htTarget = New Hashtable
                    intWebDAVLoopMax = 0

                    'This loop will copy any file that exists in Fluorine but not in WebDAV.  It only copies once because we don't want
                    'to override any changes that may have occured in this folder in WebDAV.
                    Do
                        'The loop will check every time to see if something new has been added to the 
                        'WebDAV folder
                        blnProcess = False
                        ' Lists destPath rather than the root, because the copies above went into
                        ' that folder.
                        arySource = objWebDAV.getFolderItems(destPath, "", True, False)

                        htTarget.Clear()
                        For Each objWebDAVFile As ASObject In arySource
                            If u.OverrideBlank(objWebDAVFile.Item("Type")) = "resource" Then
                                strAttFileName = u.OverrideBlank(objWebDAVFile.Item("Name")).ToLower
                                If Not htTarget.Contains(strAttFileName) Then
                                    htTarget.Add(strAttFileName, strAttFileName)
                                End If
                            End If
                        Next

                        For Each drv In dvList
                            strAttFileName = u.OverrideNull(drv.Item("FileName"))
                            lngAttOriginalKey = u.OverrideNull(drv.Item("AttachmentKey"), 0)
                            ' Applies the same attKey selection as the first loop, so only the
                            ' targeted attachments are checked.
                            If lngAttOriginalKey = attKey And attKey > 0 Or attKey = 0 Then
                                If Not htTarget.Contains(strAttFileName.ToLower) Then
                                    'This file is in fluorine, but not WebDAV
                                    If intWebDAVLoopMax = 0 Then
                                        blnProcess = True
                                        ' A nonzero InStr result counts as True, so only keys
                                        ' inside the pipe-delimited list are copied again.
                                        If fileString.Length > 0 Then
                                            If InStr(fileString, "|" & lngAttOriginalKey & "|") Then
                                                objWebDAV.copyAttachmentToProject(u.OverrideNull(drv.Item("Path")), strAttFileName, "", destPath)
                                            End If
                                        Else
                                            objWebDAV.copyAttachmentToProject(u.OverrideNull(drv.Item("Path")), strAttFileName, "", destPath)
                                        End If
                                        'update the activity file history
                                        d.RemoveParameters(False)
                                        d.AddParameter("@SourceProjectKey", 0L, 0, 0)
                                        d.AddParameter("@DestProjectKey", projectKey, 0, 0)
                                        d.AddParameter("@DestPath", destPath, 0, 0)
                                        d.AddParameter("@FileName", strAttFileName, 0, 0)
                                        d.AddParameter("@Type", "attachment", 0, 0)
                                        d.AddParameter("@FileSize", u.OverrideNull(drv.Item("Size")), 0, 0)
                                        d.ExecNonQuery("sptWebDavFileHistoryUpdateFileSize")
                                    Else
                                        ' Reached only on the second pass, for a file that is
                                        ' still missing after the retry.
                                        appendError("Request file: " & strAttFileName & " could not be copied to project", "row", "", "")
                                    End If
                                End If
                            End If
                        Next

                        If Not blnProcess Then
                            Exit Do
                        End If

                        ' As in the request helper, at most two listings are made.
                        intWebDAVLoopMax += 1
                    Loop While intWebDAVLoopMax <= 1

                End If
            End If
        End If

    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Maps 1 to "From Project Start" and 2 to "From Project Completion". Any other value,
    ''' including 0, returns an empty string.
    ''' </summary>
    Public Function getScheduleDirectionName(ByVal direction As Long) As String
        Dim strReturn As String = ""
        Select Case direction
            Case 1
                strReturn = "From Project Start"
            Case 2
                strReturn = "From Project Completion"
        End Select
        Return strReturn

    End Function

    ''' <summary>
    ''' Maps codes 1 to 3 to "Daily", "Weekly" and "Summary". Codes outside that range return an
    ''' empty string.
    ''' </summary>
    Public Function getFlightIntervalName(ByVal flightInterval As Long) As String
        Dim strReturn As String = ""
        Select Case flightInterval
            Case 1
                strReturn = "Daily"
            Case 2
                strReturn = "Weekly"
            Case 3
                strReturn = "Summary"
        End Select
        Return strReturn

    End Function

    ''' <summary>
    ''' Maps 1 to "Time and Materials", 2 to "Fixed Fee" and 3 to "Retainer". Other codes return an
    ''' empty string.
    ''' </summary>
    Public Function getBillingMethodName(ByVal billingMethod As Long) As String
        Dim strReturn As String = ""
        Select Case billingMethod
            Case 1
                strReturn = "Time and Materials"
            Case 2
                strReturn = "Fixed Fee"
            Case 3
                strReturn = "Retainer"
        End Select
        Return strReturn
    End Function

    ''' <summary>
    ''' Maps codes 1 to 5 to the source of the markup, from "Client" through "Task". Unlisted codes
    ''' return an empty string.
    ''' </summary>
    Public Function getMarkupFromName(ByVal getMarkupFrom As Long) As String
        Dim strReturn As String = ""
        Select Case getMarkupFrom
            Case 1
                strReturn = "Client"
            Case 2
                strReturn = "Project"
            Case 3
                strReturn = "Item"
            Case 4
                strReturn = "Item Rate Sheet"
            Case 5
                strReturn = "Task"
        End Select
        Return strReturn
    End Function

    ''' <summary>
    ''' Codes 7 and 8 have no case, so they return an empty string just like any other unlisted
    ''' code. Labels exist only for 1 to 6, 9 and 10.
    ''' </summary>
    Public Function getLaborFrom(ByVal laborRateFrom As Long) As String
        Dim strReturn As String = ""

        Select Case laborRateFrom
            Case 1
                strReturn = "Client"
            Case 2
                strReturn = "Project"
            Case 3
                strReturn = "Project User"
            Case 4
                strReturn = "Service"
            Case 5
                strReturn = "Service Rate Sheet"
            Case 6
                strReturn = "Task"
            Case 9
                strReturn = "Billing Title"
            Case 10
                strReturn = "Billing Title Rate Sheet"
        End Select

        Return strReturn
    End Function

End Class
End Namespace
