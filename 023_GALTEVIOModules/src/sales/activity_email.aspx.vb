' Builds the data behind an activity notification email from query-string options. Page_Load reads
' the options, then GetData loads the activity's thread through the sptActivityGetThread
' procedure. GetData sets the main row, the comment table, the post label and the project and
' activity links, and the page fields then hold these for the markup. Page_Load must run GetData
' before it reads the row's Notes, because rowActivity is set only there.
Imports GALTEVIO.Framework.ControlHelper
Imports GALTEVIO.Framework.Commands
Imports GALTEVIO.Modules.sales.Activity

Namespace sales
    Partial Public Class activity_email
        Inherits GALTEVIO.Framework.Page

        Protected activityKey As Long
        Protected rowActivity As DataRow
        Protected dtComments As DataTable
        Protected projectLink As String = "#"
        Protected activityLink As String = "#"
        Protected activityLinkMobile As String = "#'"
        Protected recipientIsClientVendor As Boolean = False
        Protected replyMessageVisible As Boolean = False
        Protected postLabel As String = "replied"
        ''' <summary>
        ''' This starting value is always replaced in Page_Load, which falls back to s.TimeZoneIndex
        ''' when the query string gives no index.
        ''' </summary>
        Protected timeZoneIndex As Integer = s.Culture
        Protected customSubject As String = ""
        Protected hasCustomSubject As Boolean = False
        Protected notes As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Each option falls back to a default when its query-string value is blank. For
            ' example, a missing ActivityKey gives 0.
            activityKey = u.OverrideBlank(QS("ActivityKey", False), 0, "")
            recipientIsClientVendor = u.OverrideBlank(QS("ToClientVendor", False), False, "")
            replyMessageVisible = u.OverrideBlank(QS("HideReplyMessage", False), False, "")
            timeZoneIndex = u.OverrideBlank(QS("TimeZoneIndex", False), s.TimeZoneIndex, "")
            customSubject = Server.UrlDecode(u.OverrideBlank(QS("CustomSubject", False)))
            hasCustomSubject = customSubject.Length > 0

            ' A custom subject always wins over the reply flag, so that flag ends up False
            ' whatever the query string held.
            If hasCustomSubject Then
                replyMessageVisible = False
            End If

            GetData()
            notes = u.OverrideNull(rowActivity("Notes"))
            notes = formatText(notes)
        End Sub
        Protected Sub GetData()
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)

            ' The procedure returns the whole thread. The first row is taken as the main activity,
            ' and the other rows are filtered out as comments below.
            Dim dv As DataView = d.ExecuteDataView("sptActivityGetThread")

            If dv.Count > 0 Then

                'set label to posted
                If dv.Count = 1 Then
                    postLabel = "posted"
                End If
                rowActivity = dv.ToTable.Rows(0)

                'build mobile activity link
                activityLinkMobile = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/activities_detail.aspx", "ActivityKey=" & activityKey, False)

                'build links if needed
                If recipientIsClientVendor = True Then
                    ' Client or vendor recipients get clientProjectCentral links, and other
                    ' recipients get pmProjectEdit. A task opens the schedule section with its
                    ' TaskKey, and any other entity opens the diary section.
                    If u.OverrideBlank(rowActivity("ActivityEntity")) = "ToDo" Then
                        'if a task then need to include the task key
                        projectLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=clientProjectCentral&actionkey=" & rowActivity("ProjectKey") & "&initobjectparms=initSection~initTaskKey&initobjectvals=schedule~" & rowActivity("TaskKey"), False)
                    Else
                        projectLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=clientProjectCentral&actionkey=" & rowActivity("ProjectKey") & "&initobjectparms=initSection&initobjectvals=diary", False)
                    End If
                    activityLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=cmActivityEdit&actionkey=" & activityKey, False)
                Else
                    If u.OverrideBlank(rowActivity("ActivityEntity")) = "ToDo" Then
                        'if a task then need to include the task key
                        projectLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=pmProjectEdit&actionkey=" & rowActivity("ProjectKey") & "&initobjectparms=initSection~initTaskKey&initobjectvals=schedule~" & rowActivity("TaskKey"), False)
                    Else
                        projectLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=pmProjectEdit&actionkey=" & rowActivity("ProjectKey") & "&initobjectparms=initSection&initobjectvals=diary", False)
                    End If
                    activityLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=cmActivityEdit&actionkey=" & activityKey, False)
                End If

                If u.OverrideBlank(rowActivity("ActivityEntity")) = "Diary" Then
                    'entity is diary so view is opened from a diary
                    '(dv will contain all entries - filter for passed activity then filter for its parent entry)
                    dv.RowFilter = "ActivityKey = " & activityKey.ToString
                    ' The thread's first row may not be the requested entry, so the row is taken
                    ' again from the view filtered to the passed key.
                    rowActivity = dv.ToTable.Rows(0)
                    ' A blank parent key becomes -1, so the filter is still a complete expression.
                    ' For example, entry 42 with parent 10 leaves dtComments holding only row 10.
                    dv.RowFilter = "ActivityKey = " & u.OverrideBlank(rowActivity("ParentActivityKey"), -1, "").ToString
                    dtComments = dv.ToTable

                Else
                    'get comments - if 2 or more records then we have comments (dv will contain all entries - filter for comments then sort descending by activity key (newest entries first))
                    dv.RowFilter = "ParentActivityKey > 0"
                    ' Sorting happens after the filter, so dtComments holds only rows that have a
                    ' parent.
                    dv.Sort = "ActivityKey DESC"
                    dtComments = dv.ToTable
                End If
            End If
        End Sub
        Protected Function GetActivityType() As String
            Select Case rowActivity("ActivityEntity")
                Case "ToDo"
                    Return "To Do"
                Case Else
                    Return rowActivity("ActivityEntity")
            End Select
        End Function
        ''' <summary>
        ''' Used on the activity notes so that each "&amp;apos;" sequence is shown as a plain
        ''' apostrophe in the email.
        ''' </summary>
        Protected Function formatText(ByVal text As String) As String
            Dim s As String = text
            s = u.Replace(s, "&apos;", "'")
            Return s
        End Function


    End Class
End Namespace
