' Renders the digital-asset side navigation as HTML strings that the hosting page writes out: the
' project folder tree, the client folder tree, the action links for the current folder and for the
' current file, and a thumbnail drop-down. The host must fill the public fields (session, data
' views, current folder and file objects, keys, theme, flags) before calling any Get method. The
' two tree builders add rows to the shared StringBuilder sb, which GetFolders and GetClientFolders
' reset first, so the trees are built one at a time. When mbSearchNav is set, the load event also
' binds the attribute grid used for searching.
Imports GALTEVIO
Imports GALTEVIO.Utilities
Imports System.Text
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace DigitalAssets
Partial Class folder_nav
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Root folder key, set by GetFolders from the first root row by name. It is used there for the
    ''' Documents link and as the start of the recursion.
    ''' </summary>
    Private RootFolderKey As Long

    ' Controls
    Protected AttributeList As GALTEVIO.Framework.Controls.DataGrid

    Protected sXML As String

    Private d As New DAL
    Protected u As New Framework.Utilities
    Public glProjectKey As Long
    Public moFolder As Folder
    Public moFile As File
    Public mlFolderKey As Long
    Public mlFileKey As Long
    Public s As DBSession
    Public mdvFolders As DataView
    Public mdrFile As DataRow
    Public mdvClientFolders As DataView
    Public mlTheme As Long
    Public SelectedOption As Long
    Public mlClientFolderKey As Long
    ''' <summary>
    ''' Shared output buffer for GetFolders and GetClientFolders. The recursive Build functions
    ''' return Nothing and write only into it.
    ''' </summary>
    Private sb As System.Text.StringBuilder
    ''' <summary>
    ''' Must be set before the Load event runs; Page_Load reads it to decide whether to bind
    ''' AttributeList.
    ''' </summary>
    Public mbSearchNav As Boolean = False
    Public bIsClient As Boolean = False
    Public bIsClientUpload As Boolean = False

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Parameters are cleared before new ones are added so that any left over on the shared DAL
        ' instance are not sent with this procedure call.
        If mbSearchNav Then
            ' Get Attributes for searching.
            d.RemoveParameters(False)
            d.AddParameter("@AttributeEntity", "File", 0, 0)
            ' Attributes are scoped to the session's company for the File entity. EntityKey 0 asks
            ' for the edit list without a specific file.
            d.AddParameter("@AttributeEntityKey", s.CompanyKey, 0, 0)
            d.AddParameter("@Entity", "File", 0, 0)
            d.AddParameter("@EntityKey", 0, 0, 0)
            AttributeList.DataSource = d.ExecuteDataView("sptAttributeEntityValueGetEditList")
            AttributeList.DataBind()
        End If

    End Sub

    Public Function GetFolders() As String

        sb = New StringBuilder
        sb.Append("<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=200><tr><td class=""formsectionheader"">Folders</td></tr>")

        ' Get the list of root level folders
        mdvFolders.RowFilter = "ParentFolderKey = 0"
        mdvFolders.Sort = "FolderName"
        ' The root is the first row, by FolderName, among folders whose ParentFolderKey is 0. Any
        ' other root-level folders are ignored. With no such row, indexing row 0 throws, so the
        ' host must supply at least one root folder.
        RootFolderKey = mdvFolders(0).Item("FolderKey")

        ' Determine if there are any children
        mdvFolders.RowFilter = "ParentFolderKey = " & RootFolderKey
        Dim sSelected As String
        ' The root link gets the highlight class only when the page's current folder is the root
        ' itself.
        If mlFolderKey = RootFolderKey Then
            sSelected = "Class=""DANav_ItemOver"""
        Else
            sSelected = ""
        End If
        ' Client-upload mode sends every tree link to the client project files page; otherwise
        ' links go to folder_list.aspx. The root is always labelled "Documents", whatever its
        ' FolderName.
        If bIsClientUpload Then
            sb.Append("<tr><td class=""formlabel""><img src=""../images/" & mlTheme & "/da_folder.gif"" border=0 align=absmiddle> <a " & sSelected & " href=""" & u.BuildLink("../client/project_files.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & RootFolderKey, False) & """>Documents</a></td></tr>")

        Else
            sb.Append("<tr><td class=""formlabel""><img src=""../images/" & mlTheme & "/da_folder.gif"" border=0 align=absmiddle> <a " & sSelected & " href=""" & u.BuildLink("folder_list.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & RootFolderKey, False) & """>Documents</a></td></tr>")
        End If
        ' The tree is built from a fresh unfiltered view over a copy of the table, so the filter
        ' just set on mdvFolders does not limit it. mdvFolders is left filtered to the root's
        ' children after this call.
        BuildFolders(RootFolderKey, mdvFolders.Table.Copy.DefaultView, 0)

        sb.Append("</table>")
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Appends one row per readable child of ParentFolderKey, in name order, and recurses depth
    ''' first after each row, so a folder's subtree follows it directly. Level 0 passed from
    ''' GetFolders becomes 1, so first-level children are indented 16px, their children 32px, and so
    ''' on. ParentFolderKey must form a tree, since a cycle would recurse without end.
    ''' </summary>
    Private Function BuildFolders(ByVal ParentFolderKey As Long, ByVal dv As DataView, ByVal Level As Short)

        Level = Level + 1

        ' Get the list of subfolders
        dv.RowFilter = "ParentFolderKey = " & ParentFolderKey & " AND AllowRead = 1"
        ' Only rows with AllowRead = 1 are shown. A folder hidden this way is never recursed into,
        ' so its whole subtree is left out even when deeper folders are readable.
        dv.Sort = "FolderName"

        Dim iMargin As Short = Level * 16
        If dv.Count > 0 Then
            ' Loop through and build each.
            For Each drv As DataRowView In dv
                Dim sSelected As String
                If mlFolderKey = drv.Item("FolderKey") Then
                    sSelected = "Class=""DANav_ItemOver"""
                Else
                    sSelected = ""
                End If
                sb.Append("<tr><td class=""formlabel""><div style=""margin-left:" & iMargin & "px""><img src=""../images/" & mlTheme & "/da_folder.gif"" border=0 align=absmiddle> ")
                If bIsClientUpload Then
                    sb.Append("<a " & sSelected & " href=""" & u.BuildLink("../client/project_files.aspx",
                                                                       "ProjectKey=" & glProjectKey & "&FolderKey=" & drv.Item("FolderKey"), False) & """>" & System.Web.HttpUtility.HtmlEncode(drv.Item("FolderName")) & "</a></div></td></tr>")

                Else
                    sb.Append("<a " & sSelected & " href=""" & u.BuildLink("folder_list.aspx",
                                                                       "ProjectKey=" & glProjectKey & "&FolderKey=" & drv.Item("FolderKey"), False) & """>" & System.Web.HttpUtility.HtmlEncode(drv.Item("FolderName")) & "</a></div></td></tr>")

                End If
                
                ' ok recurse through it. 
                BuildFolders(drv.Item("FolderKey"), dv.Table.Copy.DefaultView, Level)
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns an empty string when the host has not supplied mdvClientFolders. Otherwise it
    ''' returns a titled table, with an add link for non-client users, and the nested client folder
    ''' rows.
    ''' </summary>
    Public Function GetClientFolders() As String
        ' Can be called for Client Folder Security in faliure.
        If Not (IsNothing(mdvClientFolders)) Then
            ''Build the folder list
            sb = New StringBuilder
            If Not bIsClient Then
                ' Staff see the localized client term in the header; client users see plain
                ' "Folders".
                sb.Append("<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=200><tr><td class=""formsectionheader"">" & s.LangS("Client") & " Folders</td></tr>")
            Else
                sb.Append("<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=200><tr><td class=""formsectionheader"">Folders</td></tr>")
            End If


            ' Get the list of root level folders
            mdvClientFolders.RowFilter = "ParentFolderKey = 0"
            mdvClientFolders.Sort = "FolderName"

            If Not bIsClient Then
                sb.Append("<tr><td class=""formlabel""><img src=""../images/" & mlTheme & "/da_clientfolder.gif"" border=0 align=absmiddle> <a href=""" & u.BuildLink("clientfolder_detail.aspx", "ProjectKey=" & glProjectKey, False) & """>Add a " & s.LangS("Client") & " Folder</a></td></tr>")
            End If


            ' Level -1 becomes 0 inside, so top-level client folders (ParentFolderKey 0) get no
            ' margin and each deeper level adds 16px. The copy ignores the filter and sort set on
            ' mdvClientFolders just above.
            BuildClientFolders(0, mdvClientFolders.Table.Copy.DefaultView, -1)

            sb.Append("</table>")
            Return sb.ToString
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Mirrors BuildFolders for client folders, but without an AllowRead filter. Rows are keyed and
    ''' highlighted by ClientFolderKey against mlClientFolderKey. Staff links open the client folder
    ''' detail page, and client users' links open the client project files page.
    ''' </summary>
    Private Function BuildClientFolders(ByVal ParentFolderKey As Long, ByVal dv As DataView, ByVal Level As Short)

        Level = Level + 1

        ' Get the list of subfolders
        dv.RowFilter = "ParentFolderKey = " & ParentFolderKey
        dv.Sort = "FolderName"

        If dv.Count > 0 Then
            ' Loop through and build each.
            Dim iMargin As Short
            iMargin = Level * 16
            For Each drv As DataRowView In dv
                Dim sSelected As String
                If mlClientFolderKey = drv.Item("ClientFolderKey") Then
                    sSelected = "Class=""DANav_ItemOver"""
                Else
                    sSelected = ""
                End If
                If Not bIsClient Then
                    sb.Append("<tr><td class=""formlabel""><div style=""margin-left:" & iMargin & "px""><img src=""../images/" & mlTheme & "/da_clientfolder.gif"" border=0 align=absmiddle> ")
                    sb.Append("<a " & sSelected & " href=""" & u.BuildLink("clientfolder_detail.aspx",
                                                                           "ProjectKey=" & glProjectKey & "&ClientFolderKey=" & drv.Item("ClientFolderKey"), False) & """>" & System.Web.HttpUtility.HtmlEncode(drv.Item("FolderName")) & "</a></div></td></tr>")
                Else
                    sb.Append("<tr><td class=""formlabel""><div style=""margin-left:" & iMargin & "px""><img src=""../images/" & mlTheme & "/da_clientfolder.gif"" border=0 align=absmiddle> ")
                    sb.Append("<a " & sSelected & " href=""" & u.BuildLink("../client/project_files.aspx",
                                                                           "ProjectKey=" & glProjectKey & "&ClientFolderKey=" & drv.Item("ClientFolderKey"), False) & """>" & System.Web.HttpUtility.HtmlEncode(drv.Item("FolderName")) & "</a></div></td></tr>")

                End If

                ' ok recurse through it. 
                BuildClientFolders(drv.Item("ClientFolderKey"), dv.Table.Copy.DefaultView, Level)
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the highlight class when the action code equals SelectedOption. Folder actions use
    ''' codes 1 to 5 and file actions use codes 100 to 110, e.g. SelectedOption 3 highlights "Edit
    ''' this folder".
    ''' </summary>
    Private Function SelectedCSS(ByVal Action As Short) As String

        If Action = SelectedOption Then
            Return " Class=""DANav_ItemOver"""
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Builds the current folder's action links from its rights. The result is empty when moFolder
    ''' is Nothing, when a file is selected (mlFileKey not 0), or when the user holds none of the
    ''' rights checked.
    ''' </summary>
    Public Function GetFolderActions() As String

        ' This local s hides the DBSession field s inside this function.
        Dim s As String
        s = ""

        ' Can be called for Client Folder Security in faliure.
        If IsNothing(moFolder) Then
            Return ""
        Else
            If mlFileKey = 0 Then
                ' Add File
                Dim lFolderKey As Long
                ' Blank folder keys fall back to 0. A parent key of 0 marks the root folder.
                lFolderKey = u.OverrideBlank(moFolder.CurrentFolderKey, 0, "")
                Dim lParentFolderKey As Long
                lParentFolderKey = u.OverrideBlank(moFolder.CurrentParentFolderKey, 0, "")
                If moFolder.HasRight(FolderRight.AddFile) Then
                    s = s & "<tr><td class='formlabel'><IMG SRC='../images/" & mlTheme & "/da_addfile.png' class=""clearpng"" align=absmiddle border=0> <a" & SelectedCSS(1) & " href='" &
                         u.BuildLink("file_add.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & lFolderKey, False) & "'>Add a File</a></td></tr>"
                End If

                If moFolder.HasRight(FolderRight.Add) Then
                    s = s & "<tr><td class='formlabel'><IMG SRC='../images/" & mlTheme & "/da_addfolder.png' class=""clearpng"" align=absmiddle border=0> <a" & SelectedCSS(2) & " href='" &
                         u.BuildLink("folder_add.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & lFolderKey, False) & "'>Add a Sub Folder</a></td></tr>"
                End If
                ' Edit and delete are offered only below the root, since lParentFolderKey is 0
                ' there. And does not short-circuit, so HasRight is called even for the root.
                If moFolder.HasRight(FolderRight.Change) And lParentFolderKey > 0 Then
                    s = s & "<tr><td class='formlabel'><IMG SRC='../images/" & mlTheme & "/da_edit.png' class=""clearpng"" align=absmiddle border=0> <a" & SelectedCSS(3) & " href='" &
                         u.BuildLink("folder_edit.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & lFolderKey, False) & "'>Edit this folder</a></td></tr>"
                End If
                If moFolder.HasRight(FolderRight.Delete) And lParentFolderKey > 0 Then
                    s = s & "<tr><td class='formlabel'><IMG SRC='../images/" & mlTheme & "/da_delete.png' class=""clearpng"" align=absmiddle border=0> <a" & SelectedCSS(4) & " href='" &
                        u.BuildLink("folder_delete.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & lFolderKey, False) & "'>Delete this folder</a></td></tr>"
                End If
                ' Security rights reuse the Change right and, unlike edit, are offered on the root
                ' as well.
                If moFolder.HasRight(FolderRight.Change) Then

                    s = s & "<tr><td class='formlabel'><IMG SRC='../images/" & mlTheme & "/da_foldersecurity.png' class=""clearpng"" align=absmiddle border=0> <a" & SelectedCSS(5) & " href='" &
                         u.BuildLink("folder_rights.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & lFolderKey, False) & "'>Set security rights</a></td></tr>"

                End If

                ' The titled wrapper is added only when at least one link was produced, so a
                ' folder with no rights yields an empty string.
                If s.Length > 0 Then
                    s = "<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=200><tr><td class=""formsectionheader"">Folder: " & System.Web.HttpUtility.HtmlEncode(moFolder.FolderName) & "</td></tr>" & s & "</table>"
                End If

            End If
            Return s
        End If
       
    End Function

    ''' <summary>
    ''' Builds the action links for the selected file when mlFileKey is positive; otherwise it
    ''' returns an empty string. moFile and mdrFile must be set by the host. CheckedOutByKey 0 means
    ''' the file is not checked out, and editing, check out and delete are offered only in that
    ''' state.
    ''' </summary>
    Public Function GetFileActions() As String
        If mlFileKey > 0 Then
            Dim s As String
            s = ""

            Dim drCurrent As DataRow
            ' The checkout state comes from moFile.CurrentFile, while the header name is taken
            ' from mdrFile.
            drCurrent = moFile.CurrentFile

            Dim sQS As String
            sQS = "ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey

            ' File properties 
            s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_fileprop.png' class=""clearpng"" border=0> <a" & SelectedCSS(100) & " href='" & u.BuildLink("file_detail.aspx", sQS, False) & "'>View File Overview</a></td></tr>"

            If moFile.HasRight(FileRight.Change) And drCurrent.Item("CheckedOutByKey") = 0 Then
                s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_edit.png' class=""clearpng"" border=0> <a" & SelectedCSS(101) & " href='" & u.BuildLink("file_detail_edit.aspx", sQS, False) & "'>Edit File Properties</a></td></tr>"
            End If

            ' Download is always listed. It targets the top frame, carries only FileKey and never
            ' gets the highlight class.
            s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_download.png' class=""clearpng"" border=0> <a target=""_top"" href='" & u.BuildLink("file_download.aspx", "FileKey=" & mlFileKey, False) & "'>Download</a></td></tr>"
            If moFile.HasRight(FileRight.Change) And drCurrent.Item("CheckedOutByKey") = 0 Then
                s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_checkout.png' class=""clearpng"" border=0> <a" & SelectedCSS(104) & " href='" & u.BuildLink("file_checkout.aspx", sQS & "&CheckOut=1", False) & "'>Check Out</a></td></tr>"
            End If

            ' Undo Check Out appears only for the user holding the checkout. It posts CheckIn=1 to
            ' the detail page rather than to the checkout page.
            If drCurrent.Item("CheckedOutByKey") = moFile.UserKey Then
                s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_checkin.png' class=""clearpng"" border=0> <a href='" & u.BuildLink("file_detail.aspx", sQS & "&CheckIn=1", False) & "'>Undo Check Out</a></td></tr>"
            End If

            ' New Version
            If moFile.HasRight(FileRight.Update) Then
                ' has this file been checked out by another user? (no vers control to simplify the UI if so. 
                If drCurrent.Item("CheckedOutByKey") = 0 Or drCurrent.Item("CheckedOutByKey") = moFile.UserKey Then
                    ' A new version may be uploaded when the file is free or checked out by this
                    ' user. A checkout by someone else hides it.
                    s = s & "<tr><td class='formlabel'><IMG" & SelectedCSS(106) & " align=absmiddle SRC='../images/" & mlTheme & "/da_upload.png' class=""clearpng"" border=0> <a" & SelectedCSS(106) & " href='" & u.BuildLink("file_newversion.aspx", sQS, False) & "'>Upload a new version</a></td></tr>"
                End If
            End If

            ' File rights 
            If moFile.HasRight(FileRight.Change) Then
                s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_filesecurity.png' class=""clearpng"" border=0> <a" & SelectedCSS(107) & " href='" & u.BuildLink("file_rights.aspx", sQS, False) & "'>Edit Rights</a></td></tr>"
            End If

            ' Delete File 
            If moFile.HasRight(FileRight.Delete) And drCurrent.Item("CheckedOutByKey") = 0 Then
                s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_delete.png' class=""clearpng"" border=0> <a" & SelectedCSS(108) & " href='" & u.BuildLink("file_delete.aspx", sQS, False) & "'>Delete</a></td></tr>"
            End If

            ' Prior Versions
            s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_versionhist.png' class=""clearpng"" border=0> <a" & SelectedCSS(109) & " href='" & u.BuildLink("file_versions.aspx", sQS, False) & "'>Prior Versions</a></td></tr>"

            ' Access Log
            s = s & "<tr><td class='formlabel'><IMG align=absmiddle SRC='../images/" & mlTheme & "/da_filelog.png' class=""clearpng"" border=0> <a" & SelectedCSS(110) & " href='" & u.BuildLink("file_log.aspx", sQS, False) & "'>Access Log</a></td></tr>"

            ' The overview, download, versions and log links are added unconditionally, so the
            ' wrapper is always applied here.
            If s.Length > 0 Then
                s = "<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=200><tr><td class=""formsectionheader"">File: " & System.Web.HttpUtility.HtmlEncode(mdrFile.Item("FileName")) & "</td></tr>" & s & "</table>"
            End If

            Return s
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Builds the thumbnail options and marks the one matching the posted ShowThumbnails value. A
    ''' blank or missing value falls back to 0, "No Thumbnails".
    ''' </summary>
    Protected Function ThumbnailDD() As String

        Dim sList As String = "<option value='0'>No Thumbnails</option>" _
                                & "<option value='1'>Small Thumbnails</option>" _
                                & "<option value='2'>Large Thumbnails</option>"

        Return u.DDSetSelected(sList, u.OverrideBlank(Request.Form("ShowThumbnails"), 0, ""))

    End Function

    Protected Function FormatAttributeValue(ByVal row As DataRowView) As String

        ' Slight workaround - if a user wants to display 'Client Folders' as 'Requests' unfortunately we need to rewrite it when drawing AttributeURL's so it links correctly. 
        Dim sURL As String = u.OverrideNull(row.Item("AttributeValue"), "")
        sURL = u.Replace(sURL, "Client", s.LangS("Client"))
        ' Both spellings are replaced with the same localized term. For example, "client" and
        ' "Client" in one URL both become the term exactly as LangS returns it, in its own casing.
        sURL = u.Replace(sURL, "client", s.LangS("Client"))

        Return sURL

    End Function

End Class
End Namespace
