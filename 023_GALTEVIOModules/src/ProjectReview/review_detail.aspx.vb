Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports WebSupergoo.ABCUpload6
Imports GALTEVIO.Framework

Namespace ProjectReview

    Public Class review_detail
        Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' Key of the approval being edited; 0 means add mode. On a first request it comes from the
        ''' query string, on a postback from the ApprovalKey hidden field.
        ''' </summary>
        Protected mlApprovalKey As Long
        Protected msSubject As String
        Protected msDescription As String
        Protected mdteDueDate As String
        ''' <summary>
        ''' Ordering rule for approvers; FormatMove treats 2 differently from every other value, and
        ''' ClearForm starts a new review at 1.
        ''' </summary>
        Protected miApprovalOrderType As Integer
        ''' <summary>
        ''' User key of the approver whose turn it is; GetCurrentApprovalPos turns it into an order
        ''' number, and FormatDelete refuses a delete link on that user's row.
        ''' </summary>
        Protected mlActiveApprover As Long
        ''' <summary>
        ''' Review status as StatusName reads it: 0 not sent, 1 pending approvals, anything higher
        ''' all reviews complete. It decides which buttons and actions Page_Load offers.
        ''' </summary>
        Protected miStatus As Integer
        Protected mdteDateCreated As String
        Protected mdteDateSent As String
        Protected UserList As GALTEVIO.Framework.Controls.DataGrid
        Protected UpdateUserList As GALTEVIO.Framework.Controls.DataGrid
        Protected ItemList As GALTEVIO.Framework.Controls.DataGrid
        Protected trUserList As System.Web.UI.HtmlControls.HtmlTableRow
        Protected trItemList As System.Web.UI.HtmlControls.HtmlTableRow
        Protected tblSelectList As System.Web.UI.HtmlControls.HtmlTable
        ''' <summary>
        ''' Query-string action (Up, Down or Delete) applied to one approver row on a first request.
        ''' </summary>
        Protected msAction As String
        ''' <summary>
        ''' Flag stored with the review in both Insert and Update and read back from the posted
        ''' ViewOtherComments field.
        ''' </summary>
        Protected miViewOtherComments As Short

        'Item properties
        Protected mbMobile As Boolean
        ''' <summary>
        ''' Item key taken from the posted ApprovalItemKey field by the per-item commands;
        ''' UploadFile passes it as the attachment's EntityKey.
        ''' </summary>
        Protected mlApprovalItemKey As Long
        Protected msItemName As String
        Protected msItemDescription As String
        Protected msURL As String
        Protected msURLName As String
        ''' <summary>
        ''' Item kind, matching FileTypeDD: 1 URL, 2 downloadable file, 3 image, 4 Flash, 5 video. 2
        ''' is the default after ClearItem.
        ''' </summary>
        Protected miFileType As Integer = 2
        Protected miVisible As Integer = 1
        Protected mlFileHeight As Integer
        Protected mlFileWidth As Integer
        Protected mlWindowHeight As Integer
        Protected mlWindowWidth As Integer
        Protected msWindowBackground As String = "#FFFFFF"
        ''' <summary>
        ''' Combined alignment code: the tens digit is the horizontal alignment and the units digit
        ''' the vertical one, so 12 is what AlignToPosition(1, 2) returns for the defaults below.
        ''' </summary>
        Protected mlPosition As Integer = 12
        ''' <summary>
        ''' Horizontal alignment as in AlignDD: 1 Center, 2 Left, 3 Right.
        ''' </summary>
        Protected mlAlignment As Integer = 1
        ''' <summary>
        ''' Vertical alignment as in VAlignDD: 1 Bottom, 2 Middle, 3 Top.
        ''' </summary>
        Protected mlVAlignment As Integer = 2
        Protected msAttachment As String
        Protected mlNumItems As Long
        ''' <summary>
        ''' 0 means the item's file is uploaded with the form, 1 means it links a digital asset file
        ''' version (see AttachmentTypeDD).
        ''' </summary>
        Protected miAttachmentType As Integer = 0

        'Digital Asset Code
        Protected usingWebDAV As Boolean = False
        ''' <summary>
        ''' Set by AddWebDAVItem on the request that opens the WebDAV upload window; while it is
        ''' True, FormatLink outputs nothing for every item.
        ''' </summary>
        Protected tempWebDAVUpload As Boolean = False
        ''' <summary>
        ''' Only assigned when usingWebDAV is True, so code that reads it (FormatLink's WebDAV
        ''' branch) must sit behind the same check.
        ''' </summary>
        Protected opt As GALTEVIO.Framework.WebDAVServerOptions
        Protected msFileDD As String
        Protected mlFolderKey As Long
        ''' <summary>
        ''' Folder tree of the current project, loaded on every request in Page_Load before FolderDD
        ''' and FileDD read it.
        ''' </summary>
        Private moFolder As GALTEVIO.Modules.DigitalAssets.Folder
        Protected mlFileKey As Long
        Protected mlFileVersionKey As Long

        ''' <summary>
        ''' Attachments clients added to their replies for this review, loaded by GetLists and
        ''' filtered per reply by FormatClientAttachments.
        ''' </summary>
        Protected mdvClientAttachments As DataView
        ''' <summary>
        ''' Approver rows of this review; GetCurrentApprovalPos filters it briefly to find the
        ''' active approver's order.
        ''' </summary>
        Protected mdvApprovalList As DataView
        ''' <summary>
        ''' ApprovalOrder of the active approver, or 0 when that user is not in the list; FormatMove
        ''' compares every row against it.
        ''' </summary>
        Protected mlCurrentApprovalOrder As Long

        ''' <summary>
        ''' Default labels for reply statuses 1 to 4; GetDARApprovalOptions replaces each one that
        ''' the company has defined, and ReplyStatusName returns them.
        ''' </summary>
        Protected msDARApprovalOption1 As String = "Approved As Is"
        Protected msDARApprovalOption2 As String = "Approved With Comments"
        Protected msDARApprovalOption3 As String = "See Comments and Resubmit"
        Protected msDARApprovalOption4 As String = "Rejected"

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        ''' <summary>
        ''' Runs every request in a fixed order: the record and project header are loaded before any
        ''' command runs, and the lists, drop-downs and buttons are built after it, so they show the
        ''' effect of the command.
        ''' </summary>
        Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

            ' Turns on calendar support before InitPage sets up the page.
            UsingCalendar = True
            InitPage("approveadd")

            ' Whether the company stores item files through WebDAV; this changes how AddItem
            ' stores a new file and how FormatLink links it.
            usingWebDAV = f.usingWebDAV(s.CompanyKey)
            If usingWebDAV Then
                opt = f.GetWebDAVServerOptions(s.CompanyKey)
            End If

            ' Mobile mode is taken from the query string only on a first request; on a postback
            ' ReadForm restores it from the Mobile hidden field.
            If Not IsPostBack Then
                mbMobile = u.OverrideBlank(QS("mobile"), 0, "")
                mlApprovalKey = u.OverrideBlank(QS("ApprovalKey"), 0, "")
            Else
                mlApprovalKey = u.OverrideBlank(Request.Form("ApprovalKey"), 0, "")
            End If

            ' Loads the stored record before any command runs, so ReadForm sees the database
            ' status (which decides whether ApprovalOrderType is read) and the project fields
            ' needed by the header below are filled.
            GetData()

            ' A ProjectKey on the query string goes through SetProject with reviews.aspx as the
            ' fallback page; without one, the crumb uses the project name GetData just loaded.
            If u.OverrideBlank(QS("ProjectKey"), 0, "") > 0 Then

                SetProject("reviews.aspx")

            Else
                ctlFormTabs.AddCrumb(gsProjectName, "")
            End If

            ' The project header has to be built after the project key is known, since AddField
            ' and the listing link below use glProjectKey.
            LoadProjectHeader("dar", False, "pages/projectreview/Digital_Art_Review_Overview.htm")

            AddField("ProjectKey", glProjectKey)
            msListingPage = u.BuildLink("reviews.aspx", "ProjectKey=" & glProjectKey)

            f.LoadTimeZones()

            ' Reply-status labels are read before any list is bound, because ReplyStatusName uses
            ' them while comments are formatted.
            GetDARApprovalOptions()

            'Get Folder object
            moFolder = New GALTEVIO.Modules.DigitalAssets.Folder(s)
            ' Loads the folders the current user can see in this project so FolderDD and FileDD
            ' have data to work with.
            moFolder.GetFolders(s.ProjectKey, s.UserKey)

            If Not IsPostBack Then

                mlApprovalKey = u.OverrideBlank(QS("ApprovalKey"), 0, "")
                msAction = QS("Action")

                ' Approver-row actions come from links built by FormatMove and FormatDelete; each
                ' is applied only when a positive UserKey is present, and GetData below reloads
                ' the record afterwards.
                Select Case msAction
                    ' Direction -1 moves the approver one step earlier in the order; Down passes
                    ' 1.
                    Case "Up"

                        If u.OverrideBlank(QS("UserKey"), 0, "") > 0 Then

                            d.RemoveParameters()
                            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
                            d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(QS("UserKey"), 0, ""))
                            d.AddParameter("@Direction", -1)
                            d.ExecNonQuery("sptApprovalListMove")

                        End If

                    Case "Down"
                        If u.OverrideBlank(QS("UserKey"), 0, "") > 0 Then

                            d.RemoveParameters()
                            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
                            d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(QS("UserKey"), 0, ""))
                            d.AddParameter("@Direction", 1)
                            d.ExecNonQuery("sptApprovalListMove")

                        End If

                    ' Removes one approver from the list; FormatDelete never offers this link for
                    ' completed rows or the active approver.
                    Case "Delete"
                        If u.OverrideBlank(QS("UserKey"), 0, "") > 0 Then
                            d.RemoveParameters()
                            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
                            d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(QS("UserKey"), 0, ""))
                            d.ExecNonQuery("sptApprovalListDelete")
                        End If
                End Select

                ' Key 0 opens a blank form in add mode; any other key reloads the record so it
                ' reflects the action just applied.
                If mlApprovalKey = 0 Then
                    ClearForm()
                    mbAddMode = True
                Else
                    GetData()
                    mbAddMode = False
                End If
            Else

                ReadForm()

                ' Commands come from the posted CommandButton value that ReadForm registers; add
                ' mode, the key and the status come back from hidden fields.
                Select Case msCommandButton
                    Case "Save"
                        ' The same Save button inserts when AddMode was posted as True and updates
                        ' otherwise.
                        If mbAddMode Then
                            Insert()
                        Else
                            Update()
                            ' The update-recipient list is saved only when the main update
                            ' produced no errors; a new review has no key yet, so Insert does not
                            ' save this list.
                            If u.ErrorCount = 0 Then
                                SaveUpdateList()
                            End If
                        End If

                    Case "New"
                        ClearForm()
                        mbAddMode = True

                    Case "Cancel"
                        Cancel()

                    ' Delete runs only for users with the approvedelete right, the same right that
                    ' controls whether the button is shown.
                    Case "Delete"
                        If s.Right("approvedelete") Then
                            Delete()
                        End If

                    Case "Send"
                        SendRequest()

                    Case "Recall"
                        RecallRequest()

                    ' Adds the item row first and then opens the WebDAV upload window; the window
                    ' later posts WebDAVUploadComplete to tie the uploaded file to that item.
                    Case "AddWebDAVItem"
                        AddWebDAVItem()

                    ' Posted back when the WebDAV upload finishes, with the item key and the
                    ' folder path in hidden fields.
                    Case "WebDAVUploadComplete"
                        WebDAVUploadComplete()

                    Case "AddItem"
                        AddItem()

                    Case "DeleteItem"
                        DeleteItem()

                    Case "ItemUp"
                        MoveItemUp()

                    Case "ItemDown"
                        MoveItemDown()

                    Case "SelectUser"

                        ' Approvers can only be added to a saved review, because every insert
                        ' needs mlApprovalKey.
                        If Not mbAddMode Then
                            AddUserToApprovalList()
                        End If

                    ' These commands only re-read the item inputs, so the page redraws with the
                    ' new choice and the fields shown for it.
                    Case "ChangeFileType", "ChangeAttachmentType", "ChangeFile"
                        ReadItem()

                    ' A different folder lists different files, so the file key is reset and
                    ' FileDD picks the first file of the new folder.
                    Case "ChangeFolder"
                        ReadItem()
                        mlFileKey = 0

                    ' ShowItem(1) and ShowItem(0) set the Visible flag of one item, or of every
                    ' item of the review when no item key was posted.
                    Case "ShowItem"
                        ShowItem(1)

                    Case "HideItem"
                        ShowItem(0)

                    ' No work here: the page is simply rebuilt below with the current data.
                    Case "RefreshItem"

                End Select

            End If

            ' FileDD runs after the commands so it uses any folder or file change, and it may set
            ' mlFileKey to the first file, which FileVersionDD then lists versions for.
            msFileDD = FileDD()

            ' Binds the approver, update-recipient and item lists after all changes so they show
            ' the current database state.
            GetLists()

            With ctlFormTabs
                ' In mobile mode the tab bar is hidden and the submit and recall actions appear as
                ' buttons further down instead.
                If mbMobile Then
                    ctlFormTabs.Visible = False
                Else
                    .AddCrumb("Edit Review")
                    If Not mbAddMode Then
                        If miStatus = 0 Then
                            .AddAction("Submit for Approval", "Submit('Send');")
                        Else
                            .AddAction("Recall this Review", "Submit('Recall');")
                        End If
                    End If
                End If
            End With

            ' Status 0 (not sent) gives the full edit set; status 1 allows only Save, and no Save
            ' is offered once all reviews are complete.
            If miStatus = 0 Then
                With ctlFormButtons
                    .AddButton(" Save ")
                    .AddButton("Cancel")

                    If Not mbAddMode Then
                        .AddButton(" New ")
                        If s.Right("approvedelete") Then
                            .AddButton("Delete")
                        End If

                        If mbMobile Then
                            .AddButton("Submit for Approval", "CommandButton", "Button", "Submit('Send');")
                        End If

                    End If
                End With

            Else

                ' Only pending reviews can still be saved after sending; higher statuses get
                ' Delete only, and only for users with the right.
                If miStatus = 1 Then
                    ctlFormButtons.AddButton("Save")
                End If

                If s.Right("approvedelete") Then
                    ctlFormButtons.AddButton("Delete")
                End If

                ' Recall is offered as a button only in mobile mode, since on other devices it is
                ' a tab action.
                If Not mbAddMode And mbMobile Then
                    ctlFormButtons.AddButton("Recall this Review", "CommandButton", "Button", "Submit('Recall');")
                End If

            End If

            AddSecondButton()

            ' These hidden fields carry the page state to the next postback, where ReadForm and
            ' the item routines read them back.
            AddField("AddMode", mbAddMode)
            AddField("ApprovalKey", mlApprovalKey)
            AddField("Status", miStatus)
            AddField("DateCreated", mdteDateCreated)
            AddField("DateSent", mdteDateSent)
            ' Posted empty; the approver keys and item key a command needs have to be placed in
            ' these fields before the form is submitted.
            AddField("AddUserKey", "")
            AddField("ApprovalItemKey", "")
            AddField("Mobile", mbMobile)

            AddField("WebDAVAttachmentFolder", "")

            ' Reviews with a status above 1 (all reviews complete) get the noprompt field.
            If miStatus > 1 Then
                AddField("noprompt", 1)
            End If

        End Sub

        ''' <summary>
        ''' Adds every user key in the pipe-separated AddUserKey field to the approval list; for
        ''' "12|15|x" it inserts 12 and 15 and skips x, and an empty field adds nobody.
        ''' </summary>
        Private Sub AddUserToApprovalList()

            Dim sUserKey As String = u.OverrideBlank(Request.Form("AddUserKey"), "")

            If sUserKey.Length > 0 Then

                ' Split returns one element when there is no pipe, so a single key still goes
                ' through the loop once.
                Dim arUserKey() As String = Split(sUserKey, "|")
                Dim i As Integer

                For i = 0 To arUserKey.GetUpperBound(0)

                    ' Non-numeric pieces, including empty ones from a trailing pipe, are skipped
                    ' rather than sent to sptApprovalListInsert.
                    If IsNumeric(arUserKey(i)) Then

                        d.RemoveParameters()
                        d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
                        d.AddParameter("@UserKey", SqlDbType.Int, arUserKey(i))
                        d.ExecNonQuery("sptApprovalListInsert")

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Binds the three lists of a saved review; in add mode the selection table is hidden and
        ''' nothing is queried, because every query needs mlApprovalKey.
        ''' </summary>
        Private Sub GetLists()

            ' mdvApprovalList and mlCurrentApprovalOrder are only filled on this path, so the row
            ' formatters that read them are meant for a saved review.
            If mbAddMode Then
                tblSelectList.Visible = False
            Else
                'User List
                d.RemoveParameters()

                d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)

                ' Client reply attachments are loaded first because FormatClientAttachments
                ' filters this view per reply, so it must be filled before any list that formats
                ' reply comments is bound.
                mdvClientAttachments = d.ExecuteDataView("sptApprovalGetClientAttachments")

                d.RemoveParameters()

                d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)

                mdvApprovalList = d.ExecuteDataView("sptApprovalListGetList")

                ' Must run before UserList is bound, because FormatMove compares each row with the
                ' order number it finds.
                GetCurrentApprovalPos()

                UserList.DataSource = mdvApprovalList
                ' Once the review has been sent the Name column is set to a fixed width of 382.
                If miStatus > 0 Then
                    UserList.GetDataItem("Name").Width = 382
                End If
                UserList.s = s
                UserList.Theme = mlTheme
                UserList.DataBind()
                ' The approver row is hidden when the approval list query returned no rows.
                trUserList.Visible = d.Populated

                'Update User List
                d.RemoveParameters()

                ' The update-recipient query takes the company key as well, since SaveUpdateList
                ' reads the same list to decide which checkboxes to look for.
                d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
                d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
                UpdateUserList.DataSource = d.ExecuteDataView("sptApprovalUpdateListGetList")
                UpdateUserList.s = s
                UpdateUserList.Theme = mlTheme
                UpdateUserList.DataBind()

                'item list
                Dim bItems As Boolean
                Dim dvItem As DataView

                d.RemoveParameters()

                d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)

                dvItem = d.ExecuteDataView("sptApprovalItemGetList")

                ' The populated flag is saved right away, before DataBind, so it reflects the item
                ' query.
                bItems = d.Populated

                ' Item count kept for the page, read from the view itself rather than the
                ' populated flag.
                mlNumItems = dvItem.Count

                ItemList.DataSource = dvItem
                ItemList.s = s
                ItemList.Theme = mlTheme
                ItemList.DataBind()

                ' The item grid is hidden when the review has no items.
                ItemList.Visible = bItems

                ' Disposed after ItemList has been bound, which is the last binding in this method
                ' that can format reply attachments.
                mdvClientAttachments.Dispose()

            End If

        End Sub

        ''' <summary>
        ''' Rebuilds the update-recipient list from the posted checkboxes: all rows for the review
        ''' are deleted, then one row is inserted for each checked box.
        ''' </summary>
        Protected Sub SaveUpdateList()

            Dim dv As DataView
            Dim dr As DataRowView

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
            ' Deleting first means unchecked users drop out without a per-user check, and running
            ' the save twice gives the same rows.
            d.ExecNonQuery("sptApprovalUpdateListDelete")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)

            dv = d.ExecuteDataView("sptApprovalUpdateListGetList")

            ' Walks the same candidate list that UpdateUserList was bound to, so every rendered
            ' checkbox has a matching row here.
            For Each dr In dv

                ' The field name is the user key plus "_SendUpdateTo", as SendUpdateTo writes it;
                ' user 42 posts "42_SendUpdateTo", and a missing field counts as unchecked.
                If u.CheckBoxBoolVal(Request.Form(dr("UserKey") & "_SendUpdateTo")) Then
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
                    d.AddParameter("@UserKey", SqlDbType.Int, dr("UserKey"))
                    d.ExecNonQuery("sptApprovalUpdateListInsert")
                End If

            Next

        End Sub

        ''' <summary>
        ''' Resets the review fields for a new record: status 0 (not sent), approval order type 1
        ''' and empty dates.
        ''' </summary>
        Private Sub ClearForm()

            mlApprovalKey = Nothing
            msSubject = Nothing
            msDescription = Nothing
            mdteDueDate = ""
            miApprovalOrderType = 1
            mlActiveApprover = Nothing
            miStatus = 0
            mdteDateCreated = ""
            mdteDateSent = ""
            miViewOtherComments = 0

        End Sub

        ''' <summary>
        ''' Reads the posted review fields; it runs after GetData, so miStatus still holds the
        ''' stored status when the approval order type is considered.
        ''' </summary>
        Private Sub ReadForm()

            GetButton("Save", "CommandButton")

            ' AddMode and ApprovalKey come from the hidden fields Page_Load wrote, which is how
            ' the page remembers on the next postback whether it is inserting or updating.
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
            mlApprovalKey = u.OverrideBlank(Request.Form("ApprovalKey"), 0, "")
            msSubject = u.OverrideBlank(Request.Form("Subject"), "")
            msDescription = u.OverrideBlank(Request.Form("Description"), "")
            mdteDueDate = u.ToSystemDate(Request.Form("DueDate"))
            ' Approval order type can only change while the stored status is 0 (not sent); after
            ' sending, the value loaded by GetData is kept.
            If miStatus = 0 Then
                miApprovalOrderType = u.OverrideBlank(Request.Form("ApprovalOrderType"), 1, "")
            End If
            ' Status is replaced with the posted value only after the check above has used the
            ' stored one.
            miStatus = u.OverrideBlank(Request.Form("Status"), 0, "")
            miViewOtherComments = u.OverrideBlank(Request.Form("ViewOtherComments"), 0, "")
            mdteDateCreated = u.ToSystemDate(Request.Form("DateCreated"))
            mdteDateSent = u.ToSystemDate(Request.Form("DateSent"))
            mbMobile = u.OverrideBlank(Request.Form("Mobile"), False, "")

        End Sub

        ''' <summary>
        ''' Returns False when any error has been recorded, including errors added earlier in the
        ''' request, not only the subject and date checks below.
        ''' </summary>
        Private Function ValidateForm() As Boolean

            u.Required(msSubject, "A Subject is required")
            ' The due date is optional; it is only checked as a date when something was entered.
            If Len(mdteDueDate) > 0 Then
                u.ValidateDate(mdteDueDate, "The due date is not a valid date format")
            End If

            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Cancelling throws away the posted values by reloading the stored record.
        ''' </summary>
        Private Sub Cancel()
            GetData()
        End Sub

        ''' <summary>
        ''' Replaces the default reply-status labels with the company's own strings whose StringID
        ''' is DARApprovalOption1 to DARApprovalOption4.
        ''' </summary>
        Private Sub GetDARApprovalOptions()


            Dim dvWjPref As DataView
            Dim drWJPref As DataRowView

            d.RemoveParameters()

            d.AddParameter("@CompanyKey", s.CompanyKey)
            dvWjPref = d.ExecuteDataView("sptStringCompanyGetList")

            ' When the company has no strings at all, the four defaults set on the fields stay in
            ' place.
            If d.Populated Then

                ' One view is reused with a new RowFilter for each option; only the first matching
                ' row is used, and a missing string keeps its default.
                dvWjPref.RowFilter = "StringID ='DARApprovalOption1' "

                If dvWjPref.Count > 0 Then
                    msDARApprovalOption1 = dvWjPref(0)("StringSingular")
                End If

                dvWjPref.RowFilter = "StringID ='DARApprovalOption2' "

                If dvWjPref.Count > 0 Then
                    msDARApprovalOption2 = dvWjPref(0)("StringSingular")
                End If

                dvWjPref.RowFilter = "StringID ='DARApprovalOption3' "

                If dvWjPref.Count > 0 Then
                    msDARApprovalOption3 = dvWjPref(0)("StringSingular")
                End If

                dvWjPref.RowFilter = "StringID ='DARApprovalOption4' "

                If dvWjPref.Count > 0 Then
                    msDARApprovalOption4 = dvWjPref(0)("StringSingular")
                End If

            End If


        End Sub

        ''' <summary>
        ''' Loads the review by mlApprovalKey into the page fields, together with the project key,
        ''' number and name that the header and email subject use.
        ''' </summary>
        Private Sub GetData()

            d.RemoveParameters()
            ' Called with key 0 in add mode; no row comes back and the form is cleared below.
            d.AddParameter("@ApprovalKey", SqlDbType.Int, 16, mlApprovalKey)
            row = d.ExecuteDataRow("sptApprovalGet")

            ' A null column becomes 0 or an empty string, so later comparisons such as miStatus =
            ' 0 work for partly filled records.
            If d.Populated Then

                mlApprovalKey = u.OverrideNull(row("ApprovalKey"), 0L)
                msSubject = u.OverrideNull(row("Subject"), "")
                msDescription = u.OverrideNull(row("Description"), "")
                mdteDueDate = u.OverrideNull(row("DueDate"), "")
                miApprovalOrderType = u.OverrideNull(row("ApprovalOrderType"), 0)
                mlActiveApprover = u.OverrideNull(row("ActiveApprover"), 0)
                miStatus = u.OverrideNull(row("Status"), 0)
                miViewOtherComments = u.OverrideNull(row("ViewOtherComments"), 0)

                ' Dates are converted to short date strings, and they travel back as strings
                ' through the DateCreated and DateSent hidden fields.
                mdteDateCreated = u.ShortDate(row("DateCreated"))
                mdteDateSent = u.ShortDate(row("DateSent"))

                glProjectKey = u.OverrideNull(row("ProjectKey"), 0L)
                gsProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
                gsProjectName = u.OverrideNull(row("ProjectName"), "")

            Else

                ' A positive key with no record sends the user to the approval list page; key 0
                ' just resets the form.
                If mlApprovalKey > 0 Then
                    Response.Redirect("..\approval\approval_list.aspx")
                Else
                    ClearForm()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Saves edits to an existing review after validation; on success it leaves add mode, marks
        ''' the buttons as updated and reloads the record.
        ''' </summary>
        Private Sub Update()

            If ValidateForm() Then

                d.RemoveParameters()
                d.AddParameter("@ApprovalKey", SqlDbType.Int, 16, u.DBValue(mlApprovalKey))
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(glProjectKey))
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
                d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(msDescription))
                d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate))
                d.AddParameter("@ApprovalOrderType", SqlDbType.SmallInt, 16, u.DBValue(miApprovalOrderType))
                d.AddParameter("@ViewOtherComments", SqlDbType.SmallInt, 16, miViewOtherComments)
                d.AddParameter("@SendUpdatesTo", SqlDbType.Int, 16, System.DBNull.Value)

                d.ExecNonQuery("sptApprovalUpdate")

                ' A negative result is a failure; only -1 adds a message, and other negative
                ' values leave the posted values on the form with no message.
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be updated")
                    End If
                Else
                    mbAddMode = False
                    ctlFormButtons.Updated()
                    GetData()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Creates a review for the current project and user; on success the new identity becomes
        ''' mlApprovalKey, so the following GetData and the hidden fields switch to edit mode.
        ''' </summary>
        Private Sub Insert()

            If ValidateForm() Then

                d.RemoveParameters()
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(glProjectKey))
                d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(msSubject))
                d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(msDescription))
                d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate))
                d.AddParameter("@ApprovalOrderType", SqlDbType.SmallInt, 16, u.DBValue(miApprovalOrderType))
                d.AddParameter("@ViewOtherComments", SqlDbType.SmallInt, 16, miViewOtherComments)
                d.AddParameter("@SendUpdatesTo", SqlDbType.Int, 16, System.DBNull.Value)
                d.AddParameter("@UserKey", s.UserKey)
                ' The new key comes back through the @oIdentity output parameter.
                d.AddIdentity("@oIdentity")

                d.ExecNonQuery("sptApprovalInsert")

                ' Failures in the call itself skip both branches and add mode stays as posted; a
                ' negative return value keeps add mode so the user can save again.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            u.ErrorAdd("This value could not be added")
                        End If
                        mbAddMode = True
                    Else
                        ' The new key must be set before GetData, because GetData reads the record
                        ' by this field.
                        mlApprovalKey = d.GetIdentity("@oIdentity")
                        mbAddMode = False
                        ctlFormButtons.Added()
                        GetData()
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Deletes a review together with its files: client reply attachments, then attachments on
        ''' items, then the approval row through sptApprovalDelete.
        ''' </summary>
        Private Sub Delete()

            Dim dv As DataView
            Dim dr As DataRowView

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
            ' Attachment keys are read while the review still exists, since the key lists come
            ' from queries by approval key.
            dv = d.ExecuteDataView("sptApprovalGetClientAttachments")

            If d.Populated Then
                For Each dr In dv
                    f.DeleteAttachment(dr("AttachmentKey"), s.CompanyKey, s.UserKey)
                Next
            End If

            dv.Dispose()

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)

            ' Each item is checked for an attachment, because items that are URLs or digital asset
            ' links have a null AttachmentKey.
            dv = d.ExecuteDataView("sptApprovalItemGetList")

            For Each dr In dv
                ' Null keys are skipped so only items with an uploaded or WebDAV file lead to a
                ' DeleteAttachment call.
                If Not IsDBNull(dr("AttachmentKey")) Then
                    f.DeleteAttachment(dr("AttachmentKey"), s.CompanyKey, s.UserKey)
                End If
            Next

            dv.Dispose()

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, 16, mlApprovalKey)
            ' The approval row goes last, after every attachment lookup that needs it is done.
            d.ExecNonQuery("sptApprovalDelete")

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                    mbAddMode = False
                Else
                    ' On success the close script is added to the page.
                    AddCloseScript()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns the delete icon link for an approver row, or an empty string for a missing row,
        ''' a completed row or the active approver.
        ''' </summary>
        Protected Function FormatDelete(row As DataRowView) As String

            If IsNothing(row) Then
                Return ""
            Else
                ' Completed approvers and the approver whose turn it is cannot be removed; for
                ' every other row the link reloads this page with Action=Delete and that row's
                ' keys.
                If u.OverrideNull(row("Completed"), 0) = 1 Then
                    Return ""
                Else
                    If u.OverrideNull(row("UserKey"), 0) = mlActiveApprover Then
                        Return ""
                    Else
                        Return "<a href=""" & u.BuildLink("review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("ApprovalKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0) & "&UserKey=" & u.OverrideNull(row("UserKey"), 0) & "&Action=Delete") & """><img src=""../images/" & mlTheme & "/icon_delete.gif"" alt="""" border=0></a>"
                    End If
                End If
            End If

        End Function

        ''' <summary>
        ''' Returns the up and down arrow links for an approver row, or an empty string when that
        ''' row may not be moved.
        ''' </summary>
        Protected Function FormatMove(row As DataRowView) As String

            If IsNothing(row) Then
                Return ""
            Else

                Dim sLink As String

                ' With order type 2 every row at or before the active approver's order is fixed;
                ' with current order 3, rows 1 to 3 get no arrows and rows from 4 on get both.
                If miApprovalOrderType = 2 Then

                    ' When the active approver is not in the list, mlCurrentApprovalOrder is 0 and
                    ' only rows with order 0 or less are fixed.
                    If u.OverrideNull(row("ApprovalOrder"), 0) <= mlCurrentApprovalOrder Then

                        Return ""

                    Else

                        sLink = "<a href=""" & u.BuildLink("review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("ApprovalKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0) & "&UserKey=" & u.OverrideNull(row("UserKey"), 0) & "&Action=Up") & """><img src=""../images/" & mlTheme & "/up.gif"" alt="""" border=0></a>"

                        sLink = sLink & "<a href=""" & u.BuildLink("review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("ApprovalKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0) & "&UserKey=" & u.OverrideNull(row("UserKey"), 0) & "&Action=Down") & """><img src=""../images/" & mlTheme & "/dn.gif"" alt="""" border=0></a>"

                        Return sLink

                    End If

                Else

                    ' With any other order type only the active approver's row and completed rows
                    ' are fixed, whatever their position.
                    If u.OverrideNull(row("ApprovalOrder"), 0) = mlCurrentApprovalOrder Then

                        Return ""

                    Else

                        ' Completed rows keep their place so finished approvals stay where they
                        ' were.
                        If u.OverrideNull(row("Completed"), 0) = 1 Then

                            Return ""

                        Else

                            sLink = "<a href=""" & u.BuildLink("review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("ApprovalKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0) & "&UserKey=" & u.OverrideNull(row("UserKey"), 0) & "&Action=Up") & """><img src=""../images/" & mlTheme & "/up.gif"" alt="""" border=0></a>"

                            sLink = sLink & "<a href=""" & u.BuildLink("review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("ApprovalKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0) & "&UserKey=" & u.OverrideNull(row("UserKey"), 0) & "&Action=Down") & """><img src=""../images/" & mlTheme & "/dn.gif"" alt="""" border=0></a>"

                            Return sLink

                        End If

                    End If

                End If
            End If

        End Function

        ''' <summary>
        ''' Finds the ApprovalOrder of the active approver in mdvApprovalList; if that user has no
        ''' row, mlCurrentApprovalOrder keeps its earlier value, which is 0 by default.
        ''' </summary>
        Private Sub GetCurrentApprovalPos()

            ' A temporary filter on the bound view; with mlActiveApprover 7 it reads "UserKey =
            ' 7".
            mdvApprovalList.RowFilter = "UserKey = " & mlActiveApprover

            If mdvApprovalList.Count > 0 Then
                mlCurrentApprovalOrder = u.OverrideNull(mdvApprovalList.Item(0).Item("ApprovalOrder"), 0)
            End If

            ' The filter is cleared again so UserList is bound to all approvers, not just the
            ' active one.
            mdvApprovalList.RowFilter = ""

        End Sub

        ''' <summary>
        ''' Submits the review with sptApprovalSend and, on success, emails every approver a body
        ''' produced from email_review.aspx; the record is reloaded in every case.
        ''' </summary>
        Private Sub SendRequest()

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)

            d.ExecNonQuery("sptApprovalSend")

            ' -2 means no approvers have been chosen and -1 means no item is visible; other
            ' negative values add no message.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -2
                        u.ErrorAdd("No one has been selected to send this item to")
                    Case -1
                        u.ErrorAdd("There are no visible items to send for approval")
                End Select
            Else

                Dim dvEmail As DataView
                Dim drEmail As DataRowView

                Dim oSMTP As New SMTP(s, Nothing)

                ' The recipients are the rows returned for this review; when there are none, no
                ' mail is built.
                dvEmail = d.ExecuteDataView("sptApprovalGetEmails")

                If d.Populated Then
                    ' The body is taken from the rendered email_review.aspx for this user, company
                    ' and review; when that fails, no approver mail is sent.
                    If oSMTP.GetBodyFromPage(s.CompanyKey, "projectreview", u.BuildLink("email_review.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&ApprovalKey=" & mlApprovalKey & "&Action=1"), False) Then
                        ' Sender is the user's own address when it is set, otherwise the system
                        ' address.
                        oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailhost.example"))
                        oSMTP.Subject = "For Your Review" & " - " & gsProjectNumber & " - " & gsProjectName

                        For Each drEmail In dvEmail
                            oSMTP.AddTo(u.OverrideNull(drEmail("Email")), u.OverrideNull(drEmail("FirstName")) & " " & u.OverrideNull(drEmail("LastName")))
                        Next

                        oSMTP.SendMail()
                    Else
                        ' The review stays sent even when the body cannot be built; the user gets
                        ' this message and the error text, and a separate notice goes out below.
                        u.ErrorAdd("The review was submitted, but there was a problem sending the notification email")

                        ' A second mail object carries the notice with the body link and the first
                        ' object's LastError, so the failure can be traced.
                        Dim objSMTP As GALTEVIO.Framework.SMTP = New GALTEVIO.Framework.SMTP(s, Nothing)

                        With objSMTP
                            .AddTo("support@devteam.example")
                            .Subject = "Email Create Error - " & u.GetAppSetting("InstallLocation")
                            Dim strBody As String = u.BuildLink("email_review.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&ApprovalKey=" & mlApprovalKey & "&Action=1")
                            strBody = strBody & Chr(13) & Chr(10) & oSMTP.LastError
                            .Body = strBody
                            .From = s.SystemEmail("system@mailhost.example")
                            .SendMail()
                        End With

                        ' Also shows the user the underlying error text from the failed body
                        ' fetch.
                        u.ErrorAdd(oSMTP.LastError)

                    End If
                End If

            End If

            ' Reloads the record so miStatus reflects the send and the buttons switch to the
            ' recall set.
            GetData()

        End Sub

        ''' <summary>
        ''' Takes a sent review back: it deletes the attachments clients added to their replies,
        ''' runs sptApprovalRecall and reloads the record.
        ''' </summary>
        Private Sub RecallRequest()

            Dim dv As DataView
            Dim dr As DataRowView

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
            ' Attachment keys are collected before sptApprovalRecall runs, while the reply data is
            ' still in place.
            dv = d.ExecuteDataView("sptApprovalGetClientAttachments")

            If d.Populated Then
                For Each dr In dv
                    f.DeleteAttachment(dr("AttachmentKey"), s.CompanyKey, s.UserKey)
                Next
            End If

            d.RemoveParameters()
            d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
            ' The return value of the recall is not checked; GetData then shows whatever status
            ' the database now holds.
            d.ExecNonQuery("sptApprovalRecall")

            GetData()

        End Sub

#Region "Item Functions"

        ''' <summary>
        ''' Reads the posted item inputs into the item fields, which validation, the insert and the
        ''' redrawn form all use.
        ''' </summary>
        Private Sub ReadItem()
            msItemName = u.OverrideBlank(Request.Form("ItemName"))
            msItemDescription = u.OverrideBlank(Request.Form("ItemDescription"))
            msURL = u.OverrideBlank(Request.Form("ItemURL"))
            ' When no display text is entered, the URL itself is used as the link text.
            msURLName = u.OverrideBlank(Request.Form("ItemDisplayText"), msURL)
            miFileType = u.OverrideBlank(Request.Form("FileType"), 2, "")
            If u.CheckBoxBoolVal(Request.Form("VisibleToClient")) Then
                miVisible = 1
            Else
                miVisible = 0
            End If

            mlFileHeight = u.OverrideBlank(Request.Form("FileHeight"), 0, "")
            mlFileWidth = u.OverrideBlank(Request.Form("FileWidth"), 0, "")
            mlWindowHeight = u.OverrideBlank(Request.Form("WindowHeight"), 0, "")
            mlWindowWidth = u.OverrideBlank(Request.Form("WindowWidth"), 0, "")
            msWindowBackground = u.OverrideBlank(Request.Form("WindowBackground"), "")
            mlAlignment = u.OverrideBlank(Request.Form("Alignment"), 1, "")
            mlVAlignment = u.OverrideBlank(Request.Form("VAlignment"), 2, "")
            ' The combined position is derived from the two alignments read above; Left and Top (2
            ' and 3) give 23.
            mlPosition = AlignToPosition(mlAlignment, mlVAlignment)
            msAttachment = u.OverrideBlank(Request.Form("Attachment"), "")
            miAttachmentType = u.OverrideBlank(Request.Form("AttachmentType"), 0, "")
            mlFolderKey = u.OverrideBlank(Request.Form("FolderKey"), 0, "")
            mlFileKey = u.OverrideBlank(Request.Form("FileKey"), 0, "")
            mlFileVersionKey = u.OverrideBlank(Request.Form("FileVersionKey"), 0, "")

        End Sub

        ''' <summary>
        ''' Checks the item fields and returns False when any error is recorded, including errors
        ''' recorded earlier in the request.
        ''' </summary>
        Private Function ValidateItem() As Boolean

            If u.OverrideBlank(msItemName).Length = 0 Then
                u.ErrorAdd("An Item Title is required")
            End If

            ' URLs (1) need an address; images (3) and Flash (4) need window sizes at least as
            ' large as the file, so a file height of 300 with window height 0 is rejected.
            Select Case miFileType
                Case 1
                    If msURL.Length = 0 Then
                        u.ErrorAdd("A web site address is required")
                    End If
                Case 2
                    'nothing required
                Case 3
                    'image, make sure if they typed a window height or width that it at least accomodates the file
                    If mlWindowHeight < mlFileHeight Then
                        u.ErrorAdd("Window Height cannot be less than Height")
                    End If
                    If mlWindowWidth < mlFileWidth Then
                        u.ErrorAdd("Window Width cannot be less than Width")
                    End If
                Case 4
                    'flash, make sure if they typed a window height or width that it at least accomodates the file
                    If mlWindowHeight < mlFileHeight Then
                        u.ErrorAdd("Window Height cannot be less than Height")
                    End If
                    If mlWindowWidth < mlFileWidth Then
                        u.ErrorAdd("Window Width cannot be less than Width")
                    End If

            End Select

            ' Linking from digital assets (attachment type 1) needs a chosen file version.
            If miAttachmentType = 1 Then
                If mlFileVersionKey = 0 Then
                    u.ErrorAdd("A file version is required to link a file from Digital Assets.")
                End If
            End If

            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Resets the item inputs after a successful add; the position is recalculated from the
        ''' default alignments, giving 12.
        ''' </summary>
        Private Sub ClearItem()
            msItemName = ""
            msItemDescription = ""
            msURL = ""
            msURLName = ""
            miFileType = 2
            miVisible = 1
            mlFileHeight = 0
            mlFileWidth = 0
            mlWindowHeight = 0
            mlWindowWidth = 0
            msWindowBackground = "#FFFFFF"
            mlAlignment = 1
            mlVAlignment = 2
            ' Attachment type and the folder and file choices are not reset here, so they carry
            ' over to the next item.
            mlPosition = AlignToPosition(mlAlignment, mlVAlignment)
            msAttachment = ""
        End Sub

        ''' <summary>
        ''' Inserts the item without a file and then opens the WebDAV upload window for it; nothing
        ''' happens when the insert returned no key.
        ''' </summary>
        Private Sub AddWebDAVItem()

            Dim lApprovalItemKey As Long

            lApprovalItemKey = AddItem()

            If lApprovalItemKey > 0 Then

                ' The window gets the new item key and WebDAVUploadComplete as the command to post
                ' back once the upload is done.
                AddScript("webDAVAttachment", "OpenWindow(200, 400, '../commonPages/webDAV_attachment_add.aspx?AssociatedEntity=ApprovalItem&EntityKey=" & lApprovalItemKey & "&PA=WebDAVUploadComplete');")

                ' Stops FormatLink from drawing item links for this response.
                tempWebDAVUpload = True

            End If

        End Sub

        ''' <summary>
        ''' Links a finished WebDAV upload to its item: the attachment is looked up by the posted
        ''' folder path and its key is written onto the item row.
        ''' </summary>
        Private Sub WebDAVUploadComplete()

            ' Item key and path arrive in hidden fields; a missing key, an empty path, an unknown
            ' path or an attachment key of 0 each leave the item unchanged.
            Dim lListItemKey As Long = u.OverrideBlank(Request.Form("ApprovalItemKey"), 0, "")

            If lListItemKey > 0 Then

                Dim sRelPath As String = u.OverrideBlank(Request.Form("WebDAVAttachmentFolder"))
                If sRelPath.Length > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@Path", sRelPath)
                    Dim dr As DataRow = d.ExecuteDataRow("sptAttachmentGetByPath")
                    If Not dr Is Nothing Then
                        Dim attachKey As Long = u.OverrideNull(dr("AttachmentKey"), 0)
                        If attachKey > 0 Then
                            Dim sSql As String
                            ' Both keys are numeric values, attachKey a Long and lListItemKey a
                            ' Long read from the form, and they are put into the statement as
                            ' text.
                            sSql = "UPDATE tApprovalItem SET AttachmentKey = " & attachKey.ToString & " WHERE ApprovalItemKey = " & lListItemKey

                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, sSql, True)
                        End If
                    End If

                End If
            End If

            GetData()

        End Sub

        ''' <summary>
        ''' Validates and inserts one item and returns its new key, or 0 when validation failed or
        ''' the file could not be stored.
        ''' </summary>
        Private Function AddItem() As Long

            Dim lUploadResult, lApprovalItemKey As Long
            Dim bProcess As Boolean

            ReadItem()

            If ValidateItem() Then

                ' Only file types above 1 need a stored file; URLs (type 1) go straight to the
                ' insert.
                If miFileType > 1 Then
                    'check the attachment type, if 0, its a file upload,
                    'if 1, its a link to a file in digital assets
                    If usingWebDAV Then
                        bProcess = True
                    Else
                        ' With WebDAV the row is inserted without a file; otherwise attachment
                        ' type 0 needs a successful upload and type 1 links an existing file
                        ' version.
                        If miAttachmentType = 0 Then
                            lUploadResult = UploadFile()

                            ' A key of 0 from UploadFile (no file, an error or no folder) leaves
                            ' bProcess False, so no item row is written.
                            If lUploadResult > 0 Then
                                bProcess = True
                                msAttachment = ""
                            End If
                        Else
                            bProcess = True
                        End If
                    End If

                Else
                    ' A URL item has no attachment, so lUploadResult stays 0 and is sent as the
                    ' attachment key.
                    bProcess = True
                End If

                If bProcess Then

                    d.RemoveParameters()
                    d.AddParameter("@ApprovalKey", SqlDbType.Int, 16, u.DBValue(mlApprovalKey))
                    d.AddParameter("@ItemName", SqlDbType.VarChar, 200, u.DBValue(msItemName))
                    d.AddParameter("@Description", SqlDbType.VarChar, 6000, u.DBValue(msItemDescription))
                    d.AddParameter("@AttachmentType", SqlDbType.SmallInt, 16, u.DBValue(miAttachmentType))
                    d.AddParameter("@FileVersionKey", SqlDbType.Int, 16, u.DBValue(mlFileVersionKey))
                    ' Holds the uploaded attachment's key, or 0 when nothing was uploaded by this
                    ' request.
                    d.AddParameter("@AttachmentKey", SqlDbType.Int, 16, lUploadResult)
                    d.AddParameter("@URL", SqlDbType.VarChar, 1000, msURL)
                    d.AddParameter("@URLName", SqlDbType.VarChar, 300, msURLName)
                    d.AddParameter("@FileType", SqlDbType.SmallInt, 16, u.DBValue(miFileType))
                    d.AddParameter("@Visible", SqlDbType.TinyInt, 16, u.DBValue(miVisible))
                    d.AddParameter("@FileHeight", SqlDbType.Int, 16, u.DBValue(mlFileHeight))
                    d.AddParameter("@FileWidth", SqlDbType.Int, 16, u.DBValue(mlFileWidth))
                    d.AddParameter("@WindowHeight", SqlDbType.Int, 16, u.DBValue(mlWindowHeight))
                    d.AddParameter("@WindowWidth", SqlDbType.Int, 16, u.DBValue(mlWindowWidth))
                    d.AddParameter("@WindowBackground", SqlDbType.VarChar, 50, u.DBValue(msWindowBackground))
                    d.AddParameter("@Position", SqlDbType.Int, 16, u.DBValue(mlPosition))
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptApprovalItemInsert")

                    ' Read only after an insert; when bProcess was False this stays 0, and that is
                    ' the value returned.
                    lApprovalItemKey = d.GetIdentity("@oIdentity")

                End If

                ' Inputs are cleared only when no errors were recorded, so a failed add redraws
                ' the form with what the user typed.
                If u.ErrorCount = 0 Then
                    ClearItem()
                End If

            End If

            ' Callers that need the new item, such as AddWebDAVItem, treat any value above 0 as
            ' success.
            Return lApprovalItemKey

        End Function

        ''' <summary>
        ''' Sets the Visible flag to iVisible (1 shown, 0 hidden) for the posted item, or for every
        ''' item of the review when no item key was posted.
        ''' </summary>
        Private Sub ShowItem(ByVal iVisible As Integer)

            Dim sSql As String

            mlApprovalItemKey = u.OverrideBlank(Request.Form("ApprovalItemKey"), 0, "")

            ' FormatChangeVisibility calls HideItem or ShowItem on the client with a single item
            ' key.
            If mlApprovalItemKey > 0 Then

                sSql = "UPDATE tApprovalItem SET Visible = " & iVisible & " WHERE ApprovalItemKey = " & mlApprovalItemKey

                d.ExecNonQuery(CommandType.Text, sSql, True)

            Else

                ' Without an item key the whole review is changed at once.
                sSql = "UPDATE tApprovalItem SET Visible = " & iVisible & " WHERE ApprovalKey = " & mlApprovalKey

                d.ExecNonQuery(CommandType.Text, sSql, True)

            End If

        End Sub

        ''' <summary>
        ''' Saves the posted Attachment file under the company's attachments folder, named by a new
        ''' attachment record key, and returns that key or 0.
        ''' </summary>
        Private Function UploadFile() As Long
            Dim objUpload As New Upload
            Dim objFile As UploadedFile = objUpload.Files("Attachment")
            Dim sPath As String

            ' With FileRoot "D:\Files" and logged company 5 the folder is
            ' "D:\Files\5\Attachments\"; a trailing backslash on FileRoot is not doubled.
            sPath = u.GetAppSetting("FileRoot")
            If Not sPath.EndsWith("\") Then
                sPath = sPath & "\" & s.Session("LoggedCompanyKey") & "\Attachments\"
            Else
                sPath = sPath & s.Session("LoggedCompanyKey") & "\Attachments\"
            End If

            ' No Attachment field returns 0 without an error; an empty file adds "No file was
            ' selected".
            If Not IsNothing(objFile) Then
                If objFile.ContentLength > 0 Then
                    If u.FolderExists(sPath) Then

                        Dim sFile As String
                        Dim lngAttachKey As Long

                        Try

                            sFile = u.OverrideBlank(objFile.WinSafeFileName)
                            ' The attachment row is written inside a transaction so its identity
                            ' is known before the file is saved and can be rolled back if saving
                            ' fails.
                            d.BeginTransaction()
                            d.RemoveParameters()
                            d.AddParameter("@CompanyKey", s.CompanyKey)
                            d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "ApprovalItem")
                            d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlApprovalItemKey))
                            d.AddParameter("@AddedBy", SqlDbType.Int, 16, s.UserKey)
                            d.AddParameter("@FileName", SqlDbType.VarChar, 255, u.DBValue(objFile.WinSafeFileName))
                            d.AddParameter("@Comments", SqlDbType.VarChar, 1000, "")
                            d.AddParameter("@oIdentity", SqlDbType.Int, System.Data.ParameterDirection.Output)
                            d.ExecNonQuery("sptAttachmentInsert")

                            If d.ErrorCount = 0 Then

                                ' The new key becomes the stored file name, followed by the
                                ' uploaded file's extension.
                                lngAttachKey = d.GetParameterValue("@oIdentity")
                                ' MacBinary uploads are saved with SaveSFM, all others with
                                ' SaveAs.
                                If objFile.MacBinary = True Then
                                    objFile.SaveSFM(sPath & lngAttachKey & objFile.Extension)
                                Else
                                    objFile.SaveAs(sPath & lngAttachKey & objFile.Extension)
                                End If

                                ' Commit happens only after the file is on disk, so a save
                                ' exception rolls back the attachment row.
                                d.CommitTransaction()

                                Return lngAttachKey

                            Else
                                u.ErrorAdd("There were problems uploading the file")
                                d.RollbackTransaction()
                            End If

                        Catch ex As Exception
                            u.ErrorAdd(ex.Message)
                            ' Any exception rolls back and returns 0, which AddItem treats as no
                            ' upload.
                            d.RollbackTransaction()
                            Return Nothing
                        End Try
                    Else
                        u.ErrorAdd("The attachments folder could not be found or created")
                    End If
                Else
                    u.ErrorAdd("No file was selected")
                    Return Nothing
                End If

            Else
                ' A path that falls through without returning, such as a missing folder, also
                ' yields 0 as the Long default.
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Deletes the posted item row and then every attachment filed under the ApprovalItem
        ''' entity with that key; nothing happens without a positive key.
        ''' </summary>
        Private Sub DeleteItem()

            mlApprovalItemKey = u.OverrideBlank(Request.Form("ApprovalItemKey"), 0, "")

            If mlApprovalItemKey > 0 Then

                d.RemoveParameters()
                d.AddParameter("@ApprovalItemKey", SqlDbType.Int, mlApprovalItemKey)
                ' The item row is removed first, and its attachments are then found by entity name
                ' and key rather than through the row.
                d.ExecNonQuery("sptApprovalItemDelete")
                '#Remove attachments
                f.DeleteAttachments("ApprovalItem", mlApprovalItemKey, s.CompanyKey, s.UserKey)

            End If

        End Sub

        ''' <summary>
        ''' Moves the posted item one place earlier (direction -1) through sptApprovalItemMove.
        ''' </summary>
        Private Sub MoveItemUp()

            d.RemoveParameters()

            mlApprovalItemKey = u.OverrideBlank(Request.Form("ApprovalItemKey"), 0, "")

            d.AddParameter("@ApprovalItemKey", SqlDbType.Int, u.DBValue(mlApprovalItemKey))
            ' MoveItemDown sends 1 instead; the rest of the call is the same.
            d.AddParameter("@Direction", -1)
            d.ExecNonQuery("sptApprovalItemMove")

        End Sub

        ''' <summary>
        ''' Moves the posted item one place later (direction 1).
        ''' </summary>
        Private Sub MoveItemDown()

            d.RemoveParameters()

            mlApprovalItemKey = u.OverrideBlank(Request.Form("ApprovalItemKey"), 0, "")

            d.AddParameter("@ApprovalItemKey", SqlDbType.Int, u.DBValue(mlApprovalItemKey))
            d.AddParameter("@Direction", 1)
            d.ExecNonQuery("sptApprovalItemMove")

        End Sub

        ''' <summary>
        ''' Description row for an item, HTML-encoded with line breaks turned into br tags; an empty
        ''' description gives no row.
        ''' </summary>
        Protected Function FormatDescription(ByVal row As DataRowView) As String
            If u.OverrideNull(row("Description")).Length > 0 Then
                Return "<tr><td colspan=2 class=""formlabel"">" & Replace(Server.HtmlEncode(u.OverrideNull(row("Description"))), vbCrLf, "<br>") & "</td></tr>"
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Visibility checkbox for an item row; clicking a checked box calls HideItem, an unchecked
        ''' one ShowItem, each with the item key, and a null Visible counts as visible.
        ''' </summary>
        Protected Function FormatChangeVisibility(ByVal row As DataRowView) As String
            If u.OverrideNull(row("Visible"), 1) = 1 Then
                Return "Visible&nbsp;<input type=checkbox name=Visibility checked onclick=""javascript:HideItem('" & row("ApprovalItemKey") & "');"">"
            Else
                Return "Visible&nbsp;<input type=checkbox name=Visibility onclick=""javascript:ShowItem('" & row("ApprovalItemKey") & "');"">"
            End If
        End Function

        ''' <summary>
        ''' Builds the view and download rows for one item from its type, attachment and storage;
        ''' any exception returns an empty string so a bad row does not stop the list.
        ''' </summary>
        Protected Function FormatLink(ByVal row As DataRowView) As String

            ' Right after AddWebDAVItem the new item has no file yet, so every item's link is left
            ' out for that response.
            If tempWebDAVUpload Then
                Return ""
            End If

            Try
                Dim iType As Integer = 2
                Dim sDisplay As String = ""
                ' A stored URL makes the item type 1 whatever FileType says; otherwise FileType is
                ' used, with 2 when null.
                If u.OverrideNull(row("URL")).Length > 0 Then
                    iType = 1
                Else
                    iType = u.OverrideNull(row("FileType"), 2)
                End If

                Dim iWindowHeight As Long = u.OverrideNull(row("WindowHeight"), 0)
                Dim iWindowWidth As Long = u.OverrideNull(row("WindowWidth"), 0)
                ' WebDAV storage only applies to file items; URL items fall through to the
                ' type-based links below.
                If usingWebDAV And iType > 1 Then
                    ' Attachment type 0 means the file is a server attachment; it gets a download
                    ' link, plus a thumbnail for image extensions when opt.isDORLEMEX is set.
                    If u.OverrideNull(row("AttachmentType"), 0) = 0 Then
                        'this will be stored on server

                        If opt.isDORLEMEX Then

                            Select Case UCase(u.FileExtension(row("FileName")))
                                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                                    sDisplay = sDisplay & "<tr><td colspan=2 class=""formlabel"">"

                                    sDisplay = sDisplay & "<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row("AttachmentKey")) & """ target=""_new"">"
                                    sDisplay = sDisplay & "<img border=0 src=""" & ThumbnailPage(row) & """></a>"

                                    sDisplay = sDisplay & "</td></tr>"
                            End Select
                        End If

                        sDisplay = sDisplay & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                        sDisplay = sDisplay & "<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row("AttachmentKey")) & """ target=""_new"">"
                        sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("ItemName"))) & "</a>"
                        sDisplay = sDisplay & "</td></tr>"
                    Else

                        Dim lngUserKey As Long = s.UserKey
                        Dim lngCompanyKey As Long = s.CompanyKey
                        Dim objWebDAV As GALTEVIO.Framework.WebDAV = New GALTEVIO.Framework.WebDAV(lngUserKey, lngCompanyKey, Server, New com.TheSilentGroup.Fluorine.ASObject(), u.OverrideNull(row("ProjectKey"), 0))

                        ' For linked files the address is the item's WebDAV folder path plus a
                        ' safe file name, with an "a" parameter holding the encrypted user and
                        ' company keys.
                        Dim sLink As String = objWebDAV.pathEndsWith(objWebDAV.getFullPath(u.OverrideNull(row("WebDavRelativePath")), True)) & GALTEVIO.Framework.WebDAV.safeFileName(u.OverrideNull(row("FileName")), opt) & "?a=" & u.Encrypt(s.UserKey & "|" & s.CompanyKey, True, False, False)

                        Select Case UCase(u.FileExtension(row("FileName")))
                            Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"

                                ' Image files get a preview from the same address with width and
                                ' height 200 added.
                                Dim sImagePath As String = sLink & "&width=200&height=200"

                                sDisplay = sDisplay & "<tr><td colspan=2 class=""formlabel"">"

                                sDisplay = sDisplay & "<a href=""" & sLink & """ target=""_new"">"
                                sDisplay = sDisplay & "<img border=0 src=""" & sImagePath & """></a>"

                                sDisplay = sDisplay & "</td></tr>"
                        End Select

                        sDisplay = sDisplay & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                        sDisplay = sDisplay & "<a href=""" & sLink & """ target=""_new"">"
                        sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("ItemName"))) & "</a>"
                        sDisplay = sDisplay & "</td></tr>"


                    End If
                Else
                    ' Without WebDAV the link depends on type: 1 URL, 2 download, 3 image viewer,
                    ' 4 Flash viewer, 5 video page; any other type gives an empty string.
                    Select Case iType
                        Case 1
                            sDisplay = sDisplay & "<tr><td  colspan=2  class=""formlabel"" height=30>"
                            sDisplay = sDisplay & "<a href=""javascript:OpenWindow(600, 800, '"

                            ' The address is URL-decoded, given a scheme if needed, encoded for a
                            ' JavaScript string and then HTML-encoded, because it sits in a quoted
                            ' argument inside an href.
                            sDisplay = sDisplay & Server.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(ItemLinkAddress(Server.UrlDecode(u.OverrideNull(row("URL")))))) & "');"">"
                            sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("URLName"))) & "</a>"

                            sDisplay = sDisplay & "</td></tr>"

                            sDisplay = sDisplay & "<tr><td colspan=2 class=""formlabel"">" & Replace(Server.HtmlEncode(u.OverrideNull(row("ItemName"))), vbCrLf, "<br>") & "</td></tr>"

                        Case 2
                            Select Case UCase(u.FileExtension(row("FileName")))
                                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                                    sDisplay = sDisplay & "<tr><td colspan=2 class=""formlabel"">"

                                    ' Image extensions get a thumbnail that opens the viewer in a
                                    ' window of the stored size; other files only get the download
                                    ' row below.
                                    sDisplay = sDisplay & "<a href=""javascript:OpenWindow(" & iWindowHeight & ", " & iWindowWidth & ", '" & ViewItemPage(row) & "');"">"
                                    sDisplay = sDisplay & "<img border=0 src=""" & ThumbnailPage(row) & """></a>"

                                    sDisplay = sDisplay & "</td></tr>"
                            End Select

                            sDisplay = sDisplay & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                            sDisplay = sDisplay & "<a href=""" & DownloadPage(row) & """ target=""_new"">"
                            sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("ItemName"))) & "</a>"
                            sDisplay = sDisplay & "</td></tr>"

                        Case 3
                            Select Case UCase(u.FileExtension(row("FileName")))
                                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                                    sDisplay = sDisplay & "<tr><td colspan=2 class=""formlabel"">"

                                    sDisplay = sDisplay & "<a href=""javascript:OpenWindow(" & iWindowHeight & ", " & iWindowWidth & ", '" & ViewItemPage(row) & "');"">"
                                    sDisplay = sDisplay & "<img border=0 src=""" & ThumbnailPage(row) & """></a>"

                                    sDisplay = sDisplay & "</td></tr>"
                            End Select

                            sDisplay = sDisplay & "<tr><td  colspan=2 class=""formlabel"" height=30>"

                            sDisplay = sDisplay & "<a href=""javascript:OpenWindow(" & iWindowHeight & ", " & iWindowWidth & ", '" & ViewItemPage(row) & "');"">"
                            sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("ItemName"))) & "</a>"
                            sDisplay = sDisplay & "</td></tr>"

                        ' Flash opens in a window without scrollbars, sized from the stored window
                        ' height and width.
                        Case 4
                            sDisplay = sDisplay & "<tr><td  colspan=2 class=""formlabel"" height=30>"

                            sDisplay = sDisplay & "<a href=""javascript:OpenWindowNoScrollbar(" & iWindowHeight & ", " & iWindowWidth & ", '" & ViewItemPage(row) & "');"">"
                            sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("ItemName"))) & "</a>"
                            sDisplay = sDisplay & "</td></tr>"

                        ' Video items link to the attachment view page for the item's
                        ' AttachmentKey.
                        Case 5
                            sDisplay = sDisplay & "<tr><td  colspan=2 class=""formlabel"" height=30>"
                            sDisplay = sDisplay & "<a href=""" & u.BuildLink("../commonpages/attachment_view.aspx", "AttachmentKey=" & row("AttachmentKey")) & """ target=""_new"">"
                            sDisplay = sDisplay & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(row("ItemName"))) & "</a>"
                            sDisplay = sDisplay & "</td></tr>"

                    End Select

                End If

                Return sDisplay

            Catch ex As Exception
                ' Errors such as a missing column for this row's branch end with no output for
                ' that item.
                Return ""
            End Try

        End Function

        Private Function ItemLinkAddress(ByVal sURL As String) As String
            Dim iPos As Integer = sURL.IndexOf("://")
            ' iPos must be above 0, so an address that starts with "://" is prefixed too.
            If iPos > 0 Then
                Select Case sURL.Substring(0, iPos).Trim().ToLowerInvariant()
                    Case "http", "https", "ftp"
                        Return sURL
                End Select
            End If
            Return "http://" & sURL
        End Function

        ''' <summary>
        ''' Thumbnail address for an item: an uploaded attachment by its key, otherwise the digital
        ''' asset file version it links.
        ''' </summary>
        Private Function ThumbnailPage(ByRef row As DataRowView) As String

            If u.OverrideNull(row("AttachmentKey"), 0) > 0 Then

                Return u.BuildLink("../commonpages/attachment_thumbnail.aspx", "AttachmentKey=" & row("AttachmentKey"))

            Else

                Dim lFileVersionKey, lFileKey As Long

                Dim oFile As New GALTEVIO.Modules.DigitalAssets.File(s)

                lFileVersionKey = u.OverrideNull(row("FileVersionKey"), 0)
                lFileKey = u.OverrideNull(row("FileKey"), 0)

                oFile.GetFileVersion(lFileVersionKey, s.UserKey)

                ' When the linked version is still current, the link is by file key; with linked
                ' version 8 and current 9 it points at FileVersionKey=8 instead.
                If oFile.CurrentVersionKey = lFileVersionKey Then
                    Return u.BuildLink("../da/file_thumbnail.aspx", "FileKey=" & lFileKey)
                Else
                    Return u.BuildLink("../da/file_thumbnail.aspx", "FileVersionKey=" & lFileVersionKey)
                End If

            End If

        End Function

        ''' <summary>
        ''' Viewer address with the same rule: view_item.aspx for attachments, otherwise the digital
        ''' asset viewer by file key when the linked version is current and by version key when it
        ''' is not.
        ''' </summary>
        Private Function ViewItemPage(ByRef row As DataRowView) As String

            If u.OverrideNull(row("AttachmentKey"), 0) > 0 Then

                Return u.BuildLink("view_item.aspx", "ApprovalItemKey=" & row("ApprovalItemKey"))

            Else

                Dim lFileVersionKey, lFileKey As Long

                Dim oFile As New GALTEVIO.Modules.DigitalAssets.File(s)

                lFileVersionKey = u.OverrideNull(row("FileVersionKey"), 0)
                lFileKey = u.OverrideNull(row("FileKey"), 0)

                oFile.GetFileVersion(lFileVersionKey, s.UserKey)

                If oFile.CurrentVersionKey = lFileVersionKey Then
                    Return u.BuildLink("../da/file_view.aspx", "FileKey=" & lFileKey & "&ApprovalItemKey=" & row("ApprovalItemKey"))
                Else
                    Return u.BuildLink("../da/file_view.aspx", "FileVersionKey=" & lFileVersionKey & "&ApprovalItemKey=" & row("ApprovalItemKey"))
                End If

            End If

        End Function

        ''' <summary>
        ''' Download address: the attachment download page for uploads, otherwise the digital asset
        ''' download page chosen by the same current-version rule.
        ''' </summary>
        Private Function DownloadPage(ByRef row As DataRowView) As String

            If u.OverrideNull(row("AttachmentKey"), 0) > 0 Then

                Return u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row("AttachmentKey"))

            Else

                Dim lFileVersionKey, lFileKey As Long

                Dim oFile As New GALTEVIO.Modules.DigitalAssets.File(s)

                lFileVersionKey = u.OverrideNull(row("FileVersionKey"), 0)
                lFileKey = u.OverrideNull(row("FileKey"), 0)

                oFile.GetFileVersion(lFileVersionKey, s.UserKey)

                If oFile.CurrentVersionKey = lFileVersionKey Then
                    Return u.BuildLink("../da/file_download.aspx", "FileKey=" & lFileKey)
                Else
                    Return u.BuildLink("../da/file_download.aspx", "FileVersionKey=" & lFileVersionKey)
                End If

            End If

        End Function


        ''' <summary>
        ''' Edit icon for image and Flash items (types 3 and 4); other types get a 16-pixel blank
        ''' image so the rows stay aligned.
        ''' </summary>
        Protected Function FormatEditItem(ByVal row As DataRowView) As String

            Dim sReturn As String = ""

            ' A null FileType counts as 1 and so gets the blank image.
            If (u.OverrideNull(row("FileType"), 1) > 2 And u.OverrideNull(row("FileType"), 1) < 5) Then
                sReturn = "<a href=""javascript:EditItem('" & row("ApprovalItemKey") & "');""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>&nbsp;"
            Else
                sReturn = "<img src=""../images/blank.gif"" border=0 align=absmiddle width=16>&nbsp;"
            End If

            Return sReturn

        End Function

        ''' <summary>
        ''' Comments block for an item, built from its replies once the review has been sent; status
        ''' 0 returns an empty string.
        ''' </summary>
        Protected Function OtherComments(ByVal row As DataRowView) As String

            Dim sComments As String
            Dim sClientAttachments As System.Text.StringBuilder = New System.Text.StringBuilder()

            ' Unsent reviews have no replies, so the reply query is skipped.
            If miStatus > 0 Then

                Dim dvReply As DataView
                Dim drReply As DataRowView

                d.RemoveParameters()

                d.AddParameter("@ApprovalItemKey", row("ApprovalItemKey"))

                dvReply = d.ExecuteDataView("sptApprovalItemReplyGetList")

                If d.Populated Then

                    For Each drReply In dvReply

                        ' A reply is listed when it has comments or a status above 0; a reply with
                        ' neither (awaiting response, no comment) is left out.
                        If u.OverrideNull(drReply("Comments")).Length > 0 Or drReply("Status") > 0 Then

                            If sClientAttachments.Length > 0 Then
                                sClientAttachments.Append("<BR>")
                            End If

                            sClientAttachments.Append("<b>" & drReply("UserName") & "</b> (" & ReplyStatusName(drReply("Status")) & ")")

                            If u.OverrideNull(drReply("DateUpdated")).Length > 0 Then
                                sClientAttachments.Append("<br><b>Updated:</b>&nbsp;" & u.FormatDateTime(f.ToLocalTime(CDate(drReply("DateUpdated")), s.TimeZoneIndex), s.Culture))
                            End If

                            If u.OverrideNull(drReply("Comments")).Length > 0 Then
                                sClientAttachments.Append("<br>" & u.ToHTML(drReply("Comments")))
                            End If

                            ' The reply's client attachments follow its text, filtered from
                            ' mdvClientAttachments by the reply key.
                            sClientAttachments.Append(FormatClientAttachments(drReply("ApprovalItemReplyKey")))

                        End If

                    Next

                    ' When replies exist but none qualify, sComments is never assigned and the
                    ' function returns Nothing.
                    If sClientAttachments.Length > 0 Then
                        sComments = "<tr><td colspan=2 class=""formsubsectionheader"">Comments</td></tr><tr><td colspan=2 class=""formlabel"">" & sClientAttachments.ToString & "</td></tr>"
                    End If
                Else
                    Return ""
                End If

            Else
                Return ""
            End If

            Return sComments

        End Function

        ''' <summary>
        ''' Download links for the attachments on one reply, or an empty string when it has none.
        ''' </summary>
        Protected Function FormatClientAttachments(ByVal lApprovalItemReplyKey As Long) As String

            Dim sClientAttachments As System.Text.StringBuilder = New System.Text.StringBuilder()

            ' Sets a filter on the shared view and leaves it in place; each call sets its own
            ' filter, so calls do not depend on each other.
            mdvClientAttachments.RowFilter = "ApprovalItemReplyKey = " & lApprovalItemReplyKey

            If mdvClientAttachments.Count = 0 Then
                Return ""
            Else
                ' One leading break plus one break per attachment separates the links from the
                ' reply text and from each other.
                sClientAttachments.Append("<BR>")

                Dim drAttachment As DataRowView

                For Each drAttachment In mdvClientAttachments
                    sClientAttachments.Append("<BR>")
                    sClientAttachments.Append("<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & drAttachment("AttachmentKey")) & """ target=""_new"">")
                    sClientAttachments.Append("<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & Server.HtmlEncode(u.OverrideNull(drAttachment("FileName"), "")) & "</a>")
                Next

                Return sClientAttachments.ToString
            End If

        End Function

#End Region

        ''' <summary>
        ''' Labels for review status: 0 not sent, 1 pending approvals, and every other value,
        ''' negative ones included, is shown as all reviews complete.
        ''' </summary>
        Protected Function StatusName(ByVal Status As Long) As String
            Select Case Status
                Case 0
                    Return "Not Sent"
                Case 1
                    Return "Pending Approvals"
                Case Else
                    Return "All Reviews Complete"
            End Select
        End Function

        ''' <summary>
        ''' Labels for a reply status: 0 awaiting response and 1 to 4 the company's option labels;
        ''' any other value leaves the result Nothing.
        ''' </summary>
        Public Function ReplyStatusName(ByVal lStatusFlag As Long) As String
            Select Case lStatusFlag
                Case 0
                    ReplyStatusName = "Awaiting Response"
                Case 1
                    ReplyStatusName = msDARApprovalOption1
                Case 2
                    ReplyStatusName = msDARApprovalOption2
                Case 3
                    ReplyStatusName = msDARApprovalOption3
                Case 4
                    ReplyStatusName = msDARApprovalOption4
            End Select
        End Function

        ''' <summary>
        ''' File type options whose values match miFileType and the type numbers FormatLink and
        ''' ValidateItem use.
        ''' </summary>
        Protected Function FileTypeDD() As String
            Dim sReturn As String = _
            "<option value='1'>URL</option>" & _
            "<option value='2'>Downloadable File</option>" & _
            "<option value='3'>Image</option>" & _
            "<option value='4'>Flash</option>" & _
            "<option value='5'>Video</option>"
            ' The option matching the current item type is marked selected.
            sReturn = u.DDSetSelected(sReturn, miFileType)
            Return sReturn
        End Function

        Protected Function AlignDD() As String
            Dim sReturn As String = _
                "<option value='1'>Center</option>" & _
                "<option value='2'>Left</option>" & _
                "<option value='3'>Right</option>"
            sReturn = u.DDSetSelected(sReturn, mlAlignment)
            Return sReturn
        End Function

        Protected Function VAlignDD() As String
            Dim sReturn As String = _
                "<option value='1'>Bottom</option>" & _
                "<option value='2'>Middle</option>" & _
                "<option value='3'>Top</option>"
            sReturn = u.DDSetSelected(sReturn, mlVAlignment)
            Return sReturn
        End Function

        ''' <summary>
        ''' Packs the two alignments into one number, horizontal as tens and vertical as units;
        ''' out-of-range values fall back to 1 and 2, so (5, 0) gives 12.
        ''' </summary>
        Public Function AlignToPosition(ByVal lAlignment As Integer, ByVal lVAlignment As Integer) As Integer

            If lAlignment < 1 Or lAlignment > 3 Then lAlignment = 1
            If lVAlignment < 1 Or lVAlignment > 3 Then lVAlignment = 2

            ' Both values are single digits after the range checks, so "23" gives 23.
            Dim sPosition As String = lAlignment.ToString & lVAlignment.ToString
            Dim iPosition As Integer

            ' After the range checks the string is always two digits, so the fallback 12 should
            ' not be reached.
            Try
                iPosition = CInt(sPosition)
            Catch ex As Exception
                iPosition = 12
            End Try

            Return iPosition

        End Function

        ''' <summary>
        ''' Reads the horizontal alignment from the first digit of a position; 23 gives 2, and a
        ''' digit outside 1 to 3 gives 1.
        ''' </summary>
        Public Function PositionToAlign(ByVal lPosition As Integer) As Integer

            Dim sAlign As String = lPosition.ToString
            Dim iAlign As Integer

            Try
                ' Negative positions start with "-", which CInt cannot convert, so they fall back
                ' to 1.
                sAlign = sAlign.Substring(0, 1)
                iAlign = CInt(sAlign)
            Catch ex As Exception
                iAlign = 1
            End Try

            If iAlign < 1 Or iAlign > 3 Then iAlign = 1

            Return iAlign
        End Function

        ''' <summary>
        ''' Reads the vertical alignment from the second digit; 23 gives 3, and a single-digit
        ''' position such as 5 has no second digit and gives 2.
        ''' </summary>
        Public Function PositionToVAlign(ByVal lPosition As Integer) As Integer

            Dim sAlign As String = lPosition.ToString
            Dim iAlign As Integer

            Try
                ' Substring(1, 1) throws for a one-character string, which the Catch turns into 2.
                sAlign = sAlign.Substring(1, 1)
                iAlign = CInt(sAlign)
            Catch ex As Exception
                iAlign = 2
            End Try

            If iAlign < 1 Or iAlign > 3 Then iAlign = 2

            Return iAlign
        End Function

        ''' <summary>
        ''' Checkbox for the update-recipient list, named with the user key and "_SendUpdateTo" so
        ''' SaveUpdateList can find it.
        ''' </summary>
        Protected Function SendUpdateTo(ByVal row As DataRowView) As String

            ' In add mode the current user's box starts checked; otherwise the stored SendUpdateTo
            ' value of 1 decides.
            If mbAddMode And row("UserKey") = s.UserKey Then
                Return "<INPUT type='checkbox' name='" & row("UserKey") & "_SendUpdateTo' Checked >"
            Else
                Return "<INPUT type='checkbox' name='" & row("UserKey") & "_SendUpdateTo' " & u.SetChecked(row("SendUpdateTo"), "1") & ">"
            End If

        End Function

        ''' <summary>
        ''' Attachment source options: 0 upload a file, 1 link to digital assets, with the current
        ''' miAttachmentType selected.
        ''' </summary>
        Protected Function AttachmentTypeDD() As String

            Dim sReturn As String = _
                "<option value='0'>Upload File</option>" & _
                "<option value='1'>Link to Digital Assets</option>"

            sReturn = u.DDSetSelected(sReturn, miAttachmentType)
            Return sReturn

        End Function

        ''' <summary>
        ''' Folder options: the readable top-level folder shown as "Documents", then its readable
        ''' subfolders as an indented tree, with mlFolderKey selected.
        ''' </summary>
        Protected Function FolderDD() As String

            Dim dv As DataView
            Dim sReturn As String

            If moFolder.Folders Is Nothing Then
                Return "<option value=''></option>"
            Else
                ' Works on a copy of the folder table so the filters here and in BuildDD do not
                ' change moFolder's own view.
                dv = moFolder.Folders.Table.Copy.DefaultView
                dv.RowFilter = "ParentFolderKey = 0 and AllowRead = 1"

                If dv.Count > 0 Then

                    ' Only the first readable top-level folder is used as the tree root.
                    sReturn = "<option value='" & dv(0)("FolderKey") & "'>Documents</option>"

                    ' Children start at level 1, which puts five dots before each first-level
                    ' name.
                    sReturn = sReturn & BuildDD(dv(0)("FolderKey"), dv.Table.Copy.DefaultView, 1)

                End If

                dv.Dispose()

                Return u.DDSetSelected(sReturn, mlFolderKey)
            End If

        End Function

        'Builds tree for drop down list
        Private Function BuildDD(ByVal ParentFolderKey As Long, ByVal dv As DataView, ByVal Level As Long) As String

            Dim sReturn As String = ""
            Dim dr As DataRowView

            ' Lists the readable children of ParentFolderKey sorted by name, each followed by its
            ' own subtree, so the options appear in tree order.
            dv.RowFilter = "ParentFolderKey = " & ParentFolderKey & " and AllowRead = 1"
            dv.Sort = "FolderName"

            For Each dr In dv
                ' Indent is five dots per level: level 1 gets 5 dots and level 2 gets 10.
                sReturn = sReturn & "<option value='" & dr("FolderKey") & "'>" & "".PadLeft(Level * 5, "."c) & u.OverrideNull(dr("FolderName")) & "</option>"
                ' Each recursion gets a fresh copy of the table, because changing the RowFilter of
                ' the view being looped over would change the rows in the loop.
                sReturn = sReturn & BuildDD(dr("FolderKey"), dv.Table.Copy.DefaultView, Level + 1)
            Next

            dv.Dispose()
            Return sReturn

        End Function

        ''' <summary>
        ''' File options for the chosen folder of the current project, with mlFileKey selected; with
        ''' a ProjectKey of 0 on s no value is returned.
        ''' </summary>
        Protected Function FileDD() As String

            Dim sDD As String
            Dim dv As DataView
            Dim oFile As GALTEVIO.Modules.DigitalAssets.File

            If s.ProjectKey > 0 Then

                ' When no folder has been chosen, the project's root folder is used.
                If mlFolderKey = 0 Then
                    mlFolderKey = moFolder.RootFolderKey
                End If

                oFile = New GALTEVIO.Modules.DigitalAssets.File(s)

                dv = oFile.GetFolderFiles(mlFolderKey, s.UserKey)

                sDD = u.DDBuildDropDown(dv, "FileName", "FileKey")

                ' When no file is chosen the first file of the folder becomes the selection, so
                ' FileVersionDD has a file to list versions for; an empty folder keeps 0.
                If mlFileKey = 0 Then
                    If dv.Count > 0 Then
                        mlFileKey = u.OverrideNull(dv(0)("FileKey"), 0)
                    Else
                        mlFileKey = 0
                    End If

                End If

                Return u.DDSetSelected(sDD, mlFileKey)

            Else

            End If

        End Function

        ''' <summary>
        ''' Version options for mlFileKey, each labeled with its version number and local date and
        ''' time; with no file key no value is returned.
        ''' </summary>
        Protected Function FileVersionDD() As String

            Dim sDD As String

            Dim dv As DataView

            Dim dr As DataRowView
            Dim ci As Globalization.CultureInfo = u.ci(s.Culture)

            If mlFileKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@FileKey", mlFileKey)
                dv = d.ExecuteDataView("sptDAFileVersionGetAllVersions")

                If d.Populated Then
                    Dim sVersionNumDate As String
                    Dim sVersionDate As String

                    ' Dates are shifted into the user's time zone when one is found and formatted
                    ' with the culture's short date and short time patterns.
                    Dim tz As Framework.Win32TimeZone = f.TimeZone(s.TimeZoneIndex)
                    For Each dr In dv
                        sVersionNumDate = u.OverrideNull(dr("VersionNumber"), "") & ": "
                        sVersionDate = u.OverrideNull(dr("VersionDate"), "")

                        If IsDate(sVersionDate) Then

                            If Not tz Is Nothing Then
                                ' Only values that parse as dates are converted; others are shown
                                ' as stored.
                                sVersionDate = Format(tz.ToLocalTime(CDate(sVersionDate)), ci.DateTimeFormat.ShortDatePattern & " " & ci.DateTimeFormat.ShortTimePattern)
                            End If
                        End If

                        ' The label is written into the VersionNumDate column of each returned
                        ' row, so the drop-down below can use it as its text; version 3 shows as
                        ' "3: " followed by the date.
                        dr("VersionNumDate") = sVersionNumDate & sVersionDate

                    Next
                End If


                ' Option values are version keys, so the posted FileVersionKey matches
                ' mlFileVersionKey for selection and validation.
                sDD = u.DDBuildDropDown(dv, "VersionNumDate", "FileVersionKey")

                Return u.DDSetSelected(sDD, mlFileVersionKey)

            Else

            End If


        End Function

    End Class

End Namespace
