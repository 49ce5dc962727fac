' Base page for the digital asset screens: it works out which project folder and file the request
' points at, then hands that state to the folder_nav user control. LoadObjects must run first. It
' reads FolderKey and FileKey from the query string, loads the project's folder list, and falls
' back to the root folder whenever the requested folder or file can't be used. If the project has
' no folders yet, it creates a root folder. One of the three nav loaders then places the control
' in NavPanel, giving it copies of the folder tables. CleanUpObjects releases the views
' afterwards.
Imports GALTEVIO.Modules
Imports Microsoft.VisualBasic
Imports System.Web.UI

Namespace Global.GALTEVIO.Framework

Public Class DAPage
    Inherits Page

    ''' <summary>
    ''' Current folder key, where 0 means none chosen; LoadObjects and SetRootFolder settle it
    ''' before any nav loader reads it.
    ''' </summary>
    Protected mlFolderKey As Long = 0
    ''' <summary>
    ''' Current file key, reset to 0 whenever the file can't be shown (wrong project, no read right,
    ''' root fallback), so the nav control gets 0 in those cases.
    ''' </summary>
    Protected mlFileKey As Long = 0
	Protected moFolder As GALTEVIO.Modules.DigitalAssets.Folder
	Protected moFile As GALTEVIO.Modules.DigitalAssets.File
	''' <summary>
	''' Project folder list. SetRootFolder leaves a ParentFolderKey = 0 RowFilter on it, but the nav
	''' loaders pass a copy of the underlying table, which carries no filter.
	''' </summary>
	Protected mdvFolders As DataView
	Protected mdrFile As DataRow
    Protected moCFolder As GALTEVIO.Modules.DigitalAssets.ClientFolder
    Protected mdvClientFolders As DataView
    ''' <summary>
    ''' This class never assigns it beyond its initial 0; it is only passed on to the nav control.
    ''' </summary>
    Protected mlClientFolderKey As Long = 0
	Protected NavPanel As System.Web.UI.WebControls.PlaceHolder
	Protected bIsClient As Boolean = False

	''' <summary>
	''' With bSetRootFolder True the FolderKey query value is ignored, but FileKey is still read, so
	''' a valid file can still move the page to that file's folder.
	''' </summary>
	Public Sub LoadObjects(Optional bSetRootFolder As Boolean = False)
        If bSetRootFolder Then
            mlFolderKey = 0
        Else
            mlFolderKey = u.OverrideBlank(QS("FolderKey", False), 0, "")
        End If
        mlFileKey = u.OverrideBlank(QS("FileKey", False), 0, "")
        moFolder = New GALTEVIO.Modules.DigitalAssets.Folder(s)
        moFile = New GALTEVIO.Modules.DigitalAssets.File(s)
        moCFolder = New GALTEVIO.Modules.DigitalAssets.ClientFolder(s)
        ' The folder list must be loaded before anything else: Populated decides between resolving
        ' a folder and creating the project's first one, and SetRootFolder filters this view.
        mdvFolders = moFolder.GetFolders(glProjectKey, s.UserKey)
        If moFolder.Populated Then
            ' A file key takes precedence over a folder key, because the folder is then taken from
            ' the file's own row.
            If mlFileKey = 0 Then
                If mlFolderKey = 0 Then
                    SetRootFolder()
                Else
                    ' The requested key is tried first; if FolderIsSet reports it didn't take, the
                    ' page falls back to the root folder instead of failing.
                    moFolder.CurrentFolderKey = mlFolderKey
                    If Not moFolder.FolderIsSet Then
                        SetRootFolder()
                    End If
                End If
            Else
                moFile = New GALTEVIO.Modules.DigitalAssets.File(s)
                mdrFile = moFile.GetFile(mlFileKey, s.UserKey)
                ' If no row comes back for the file key, the request is redirected to the
                ' project's folder list rather than showing an empty page.
                If mdrFile Is Nothing Then
                    mlFileKey = 0
                    Response.Redirect(u.BuildLink("folder_list.aspx", "ProjectKey=" & glProjectKey, False))
                Else
                    ' A file that belongs to another project is not shown; the page drops to this
                    ' project's root folder, and SetRootFolder also clears mlFileKey.
                    If glProjectKey <> mdrFile("ProjectKey") Then
                        SetRootFolder()
                    Else
                        moFolder.CurrentFolderKey = mdrFile("FolderKey")
                        mlFolderKey = mdrFile("FolderKey")
                        If Not moFolder.FolderIsSet Then
                            SetRootFolder()
                        Else
                            ' The read right is checked only after the file's folder has been made
                            ' current. Without it, an error is added and the file key is cleared,
                            ' but the folder stays selected.
                            If Not moFile.HasRight(GALTEVIO.Modules.DigitalAssets.FileRight.Read) Then
                                u.ErrorAdd("You do not have rights to view this file")
                                mlFileKey = 0
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' The project has no folders, so a root folder with parent 0 is created, named after
            ' the project key as text (project 42 gets folder "42"). The list is then reloaded so
            ' that mdvFolders contains it.
            If Not moFolder.AddNew(glProjectKey, 0, glProjectKey.ToString, s.UserKey, "") Then
                u.ErrorAdd(moFolder.ErrorText)
            Else
                mdvFolders = moFolder.GetFolders(glProjectKey, s.UserKey)
                mlFolderKey = moFolder.CurrentFolderKey
                mlFileKey = 0
            End If
        End If
        ' Client folders are loaded only for a positive project key; with 0, mdvClientFolders
        ' keeps whatever value it already had.
        If glProjectKey > 0 Then
            ' set up client folders
            moCFolder = New GALTEVIO.Modules.DigitalAssets.ClientFolder(s)
            mdvClientFolders = moCFolder.GetFolders(glProjectKey)
        End If

	End Sub

	''' <summary>
	''' The root is the first folder row with ParentFolderKey 0. If there is none, an error is added
	''' and mlFolderKey keeps its earlier value. A missing read right adds an error but leaves the
	''' root selected.
	''' </summary>
	Private Sub SetRootFolder()

        mlFileKey = 0
		mdvFolders.RowFilter = "ParentFolderKey = 0"
		If mdvFolders.Count = 0 Then
			u.ErrorAdd("There was an error loading the digital assets record for this project")
		Else
			mlFolderKey = mdvFolders(0)("FolderKey")
            moFolder.CurrentFolderKey = mlFolderKey
            If Not moFolder.HasRight(GALTEVIO.Modules.DigitalAssets.FolderRight.Read) Then
                u.ErrorAdd("You do not have the right to view files in this folder")
            End If
		End If

	End Sub

    ''' <summary>
    ''' Builds the staff-side nav with Folder View as the selected tab and a link to the search
    ''' page. Table copies go to the control, so its own filtering can't alter this page's views.
    ''' </summary>
    Public Sub LoadNav(ByVal SelectedOption As Int16)

		ctlFormTabs.AddSelectedTab("Folder View", 80)
        ctlFormTabs.AddTab("Search", u.BuildLink("file_search.aspx", "ProjectKey=" & glProjectKey, False), 80, False)

		Dim oNav As Modules.DigitalAssets.folder_nav
		oNav = Me.Page.LoadControl("../da/folder_nav.ascx")
		With oNav
            ' View state is off, so the control is rebuilt from these fields on every request.
            .EnableViewState = False
            .s = s
            .SelectedOption = SelectedOption
            .glProjectKey = glProjectKey
            .moFolder = moFolder
            .moFile = moFile
            .mlFolderKey = mlFolderKey
            .mlFileKey = mlFileKey
            .mlClientFolderKey = mlClientFolderKey
            .mdrFile = mdrFile

            If Not IsNothing(mdvClientFolders) Then
                .mdvClientFolders = mdvClientFolders.Table.Copy.DefaultView
            End If
            If Not IsNothing(mdvFolders) Then
                .mdvFolders = mdvFolders.Table.Copy.DefaultView
            End If
            .mlTheme = mlTheme
            .bIsClient = False
            .mbSearchNav = False
            .bIsClientUpload = False
        End With
        NavPanel.Controls.Add(oNav)

	End Sub

    ''' <summary>
    ''' Search variant with the tabs reversed. Both views must already be loaded, because they are
    ''' copied here without a Nothing check.
    ''' </summary>
    Public Sub LoadSearchNav()

        ctlFormTabs.AddTab("Folder View", u.BuildLink("folder_list.aspx", "ProjectKey=" & glProjectKey, False), 80, False)
        ctlFormTabs.AddSelectedTab("Search", 80)

		Dim oNav As Modules.DigitalAssets.folder_nav
		oNav = Me.Page.LoadControl("../da/folder_nav.ascx")
		With oNav
            .EnableViewState = False
            .s = s
            .mbSearchNav = True
            .glProjectKey = glProjectKey
            .moFolder = moFolder
            .moFile = moFile
            .mlFolderKey = mlFolderKey
            .mlFileKey = mlFileKey
            .mdrFile = mdrFile
            .mdvClientFolders = mdvClientFolders.Table.Copy.DefaultView
            .mdvFolders = mdvFolders.Table.Copy.DefaultView
            .mlTheme = mlTheme
        End With
        NavPanel.Controls.Add(oNav)

    End Sub

    ''' <summary>
    ''' Client-side nav with no tabs; the caller chooses the upload and search modes, and bIsClient
    ''' is always True.
    ''' </summary>
    Public Sub LoadClientSideNav(ByVal SelectedOption As Int16, Optional bClientUpload As Boolean = False, Optional bSearchNav As Boolean = False)

        Dim oNav As Modules.DigitalAssets.folder_nav
        oNav = Me.Page.LoadControl("../da/folder_nav.ascx")
        With oNav
            .EnableViewState = False
            .s = s
            .SelectedOption = SelectedOption
            .glProjectKey = glProjectKey
            .moFolder = moFolder
            .moFile = moFile
            .mlFolderKey = mlFolderKey
            .mlFileKey = mlFileKey
            .mlClientFolderKey = mlClientFolderKey
            .mdrFile = mdrFile

            If Not IsNothing(mdvClientFolders) Then
                .mdvClientFolders = mdvClientFolders.Table.Copy.DefaultView
            End If
            If Not IsNothing(mdvFolders) Then
                .mdvFolders = mdvFolders.Table.Copy.DefaultView
            End If
            .mlTheme = mlTheme
            .bIsClient = True
            .mbSearchNav = bSearchNav
            .bIsClientUpload = bClientUpload
        End With
        NavPanel.Controls.Add(oNav)

    End Sub

	''' <summary>
	''' Call after the nav loaders, which have already taken copies of the tables. Both views must
	''' be set, since they are disposed before being cleared.
	''' </summary>
	Public Sub CleanUpObjects()
		mdvClientFolders.Dispose()
        mdvFolders.Dispose()
		mdvFolders = Nothing
        mdvClientFolders = Nothing
		mdrFile = Nothing
	End Sub

End Class

End Namespace
