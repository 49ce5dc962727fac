' Manages a project's folder tree, which carries per-user rights flags, together with a matching
' directory on disk. GetFolders and GetFolder load folder rows into mdvFolders, which
' CurrentFolderKey, RootFolderKey, SystemPath, FolderPath and DisplayPath all filter or copy.
' Selecting a folder sets mdrFolder, which HasRight and the name and description properties read.
' AddNew validates the name and path length, inserts the row inside a transaction, and commits
' only after u.FolderExists succeeds for the new directory; otherwise it rolls back. Path text
' comes from FolderPath and BuildPath walking ParentFolderKey links upward. They skip the root,
' which DisplayPath shows as "Documents".
Option Explicit On
Imports GALTEVIO.Framework
Namespace DigitalAssets
Public Class Folder

  Private mlProjectKey As Long
  Private mlFolderKey As Long
  Private mlUserKey As Long
  Private msFolderName As String
  Private msDisplayPath As String
  Private msSystemPath As String
  ''' <summary>
  ''' Shared by every property that filters it; its RowFilter stays at whatever the last caller set.
  ''' </summary>
  Private mdvFolders As DataView
  Private mdvFiles As DataView
  Private mdrFolder As DataRowView

  Private d As New DAL
  Private s As DBSession
  Private u As New Utilities

  Public Sub New(oSession As DBSession)
    'constructor. This runs automatically when the class is instantiated
    s = oSession
  End Sub
  Public ReadOnly Property Populated As Boolean
    Get
      Return d.Populated
    End Get
  End Property
  Public ReadOnly Property ErrorCount() As Long
    Get
      Return u.ErrorCount
    End Get
  End Property
  Public ReadOnly Property ErrorText As String
    Get
      Return u.ErrorGetHTML
    End Get
  End Property

  ''' <summary>
  ''' Joins the FileRoot setting, passed through u.EndsWith with "\", to the session's CompanyKey
  ''' and "\Files\". For CompanyKey 12 the result ends in "\12\Files\".
  ''' </summary>
  Public ReadOnly Property RootDirectory As String
    Get
      Return u.EndsWith(u.GetAppSetting("FileRoot"), "\") & s.CompanyKey & "\Files\"
    End Get
  End Property

  ''' <summary>
  ''' Reading this replaces the shared view's RowFilter with the root-row filter. After that,
  ''' Folders no longer shows the row picked by CurrentFolderKey, although mdrFolder still holds it.
  ''' Returns 0 when no root row is loaded.
  ''' </summary>
  Public ReadOnly Property RootFolderKey As Long
    Get
      Me.mdvFolders.RowFilter = "ParentFolderKey = 0"
      If mdvFolders.Count > 0 Then
        Return mdvFolders(0)("FolderKey")
      Else
        Return 0
      End If
    End Get
  End Property

  Public Sub ErrorClear()
    u.ErrorClearAll()
  End Sub
  ''' <summary>
  ''' The root folder (ParentFolderKey 0) always reads "Documents", whatever name is stored.
  ''' </summary>
  Public ReadOnly Property FolderName As String
    Get
      If Me.mdrFolder("ParentFolderKey") = 0 Then
        Return "Documents"
      Else
        Return u.OverrideNull(mdrFolder("FolderName"))
      End If
    End Get
  End Property

  Public ReadOnly Property ProjectKey As Long
    Get
      Return mlProjectKey
    End Get
  End Property

  Public Property Folders As DataView
    Get
      Return mdvFolders
    End Get
    Set(value As DataView)
      mdvFolders = value
    End Set
  End Property

  ''' <summary>
  ''' The setter clears mdrFolder first. An unmatched key therefore leaves FolderIsSet False and
  ''' CurrentParentFolderKey 0, instead of keeping the old row.
  ''' </summary>
  Public Property CurrentFolderKey As Long
    Get
      Return mlFolderKey
    End Get
    Set(value As Long)
      mdrFolder = Nothing
      mlFolderKey = value
      mdvFolders.RowFilter = "FolderKey = " & mlFolderKey
      If mdvFolders.Count > 0 Then
        mdrFolder = mdvFolders(0)
      End If
    End Set
  End Property

  Public ReadOnly Property FolderIsSet As Boolean
    Get
      If IsNothing(mdrFolder) Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentParentFolderKey As Long
    Get
      If IsNothing(mdrFolder) Then
        Return 0
      Else
        Return mdrFolder("ParentFolderKey")
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentFolderDescription As String
    Get
      Return u.OverrideNull(mdrFolder("FolderDescription"))
    End Get
  End Property

  ''' <summary>
  ''' Checks run in order and stop at the first failure, each adding one message. Names longer than
  ''' 260 characters fail, as do empty names, names containing any listed character, and names that
  ''' are exactly "." or "..".
  ''' </summary>
  Private Function ValidName(sName As String) As Boolean
    If sName.Length() > 260 Then
      u.ErrorAdd("The name is too long. Names must be shorter than 260 Characters")
      Return False
    End If
    If sName.Length() = 0 Then
      u.ErrorAdd("A name is required")
      Return False
    End If
    If sName.IndexOf("~") >= 0 _
    Or sName.IndexOf("'") >= 0 _
    Or sName.IndexOf("""") >= 0 _
    Or sName.IndexOf("#") >= 0 _
    Or sName.IndexOf("$") >= 0 _
    Or sName.IndexOf("%") >= 0 _
    Or sName.IndexOf("^") >= 0 _
    Or sName.IndexOf("&") >= 0 _
    Or sName.IndexOf("*") >= 0 _
    Or sName.IndexOf("@") >= 0 _
    Or sName.IndexOf("!") >= 0 _
    Or sName.IndexOf("\") >= 0 _
    Or sName.IndexOf("/") >= 0 _
    Or sName = "." _
    Or sName = ".." Then
      u.ErrorAdd("The name can not contain any special characters '""#$%^~&*@!\/ or be . or ..")
      Return False
    End If
    Return True
  End Function

  Public Sub CleanUp()
    If mdvFolders IsNot Nothing Then
      mdvFolders.Dispose()
    End If
    d = Nothing
    u = Nothing
  End Sub

  ''' <summary>
  ''' When the call returns no rows it records the missing-root error and returns Nothing. Otherwise
  ''' the root row becomes the current folder; if there is no root row, mlFolderKey becomes 0 and
  ''' mdrFolder is not touched. The returned view is still filtered to root rows.
  ''' </summary>
  Public Function GetFolders(ProjectKey As Long, UserKey As Long) As DataView

    mlProjectKey = ProjectKey
    mlUserKey = UserKey
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", ProjectKey)
    d.AddParameter("@UserKey", UserKey)
    mdvFolders = d.ExecuteDataView("sptDAFolderGetProjectList")
    If d.Populated = False Then
      u.ErrorAdd("A root folder has not been setup for this project")
      Return Nothing
    End If
    mdvFolders.RowFilter = "ParentFolderKey = 0"
    If mdvFolders.Count = 0 Then
      mlFolderKey = 0
    Else
      mdrFolder = mdvFolders(0)
      mlFolderKey = CLng(mdvFolders(0)("FolderKey"))
    End If
    Return Me.mdvFolders

  End Function

  ''' <summary>
  ''' Besides selecting the folder, this takes mlProjectKey from the found row, so later calls use
  ''' that folder's project.
  ''' </summary>
  Public Function GetFolder(FolderKey As Long, UserKey As Long) As DataRowView

    mlUserKey = UserKey
    mlFolderKey = FolderKey
    d.RemoveParameters()
    d.AddParameter("@FolderKey", FolderKey)
    d.AddParameter("@UserKey", UserKey)
    mdvFolders = d.ExecuteDataView("sptDAFolderGetProjectListByFolder")
    If d.Populated = False Then
      u.ErrorAdd("A root folder has not been setup for this project")
      Return Nothing
    End If
    mdvFolders.RowFilter = "FolderKey = " & FolderKey
    If mdvFolders.Count > 0 Then
      mdrFolder = mdvFolders(0)
      mlProjectKey = mdrFolder("ProjectKey")
      Return mdrFolder
    Else
      u.ErrorAdd("The specified folder could not be found")
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' With nothing selected, or for a right not listed here, the answer is False. The root folder is
  ''' never deletable, whatever its AllowDelete flag says.
  ''' </summary>
  Public Function HasRight(RightType As FolderRight) As Boolean
    If mdrFolder Is Nothing Then Return False
    Select Case RightType
      Case FolderRight.Add
        Return u.DBBool(mdrFolder("AllowAdd"))
      Case FolderRight.AddFile
        Return u.DBBool(mdrFolder("AllowAddFile"))
      Case FolderRight.Change
        Return u.DBBool(mdrFolder("AllowChange"))
      Case FolderRight.Delete
        If mdrFolder("ParentFolderKey") = 0 Then
          Return False
        Else
          Return u.DBBool(mdrFolder("AllowDelete"))
        End If
      Case FolderRight.Read
        Return u.DBBool(mdrFolder("AllowRead"))
    End Select
    Return False
  End Function

  ''' <summary>
  ''' The system path is relative to the company root. A root folder uses just the project key, for
  ''' example "15". A child uses the key, the parent's FolderPath and the new name, for example
  ''' "15\Plans\Site\Drawings". The combined length with the root directory is checked before the
  ''' name itself is validated.
  ''' </summary>
  Public Function AddNew(ProjectKey As Long, ParentFolderKey As Long, FolderName As String, UserKey As Long, Optional FolderDescription As String = "") As Boolean
    FolderName = FolderName.Trim()
    Dim bOK As Boolean
    Dim sPhysicalPath As String
    Dim sSystemPath As String
    Dim sRoot As String = u.EndsWith(u.GetAppSetting("FileRoot"), "\") & s.CompanyKey & "\Files\"
    'Get SystemPath
    If ParentFolderKey = 0 Then 'project root folder
      sSystemPath = CStr(ProjectKey)
    Else
      ' This reloads mdvFolders for the parent's context, which FolderPath then reads.
      If GetFolder(ParentFolderKey, UserKey) Is Nothing Then Return False
      Dim sPath As String = FolderPath(ParentFolderKey)
      If sPath.Length > 0 Then sPath = u.EndsWith(sPath, "\")
      sSystemPath = ProjectKey & "\" & sPath & FolderName
    End If
    If Len(sRoot & sSystemPath) > 255 Then 'was 248 but don't know why
      u.ErrorAdd("This folder would create a path that is longer than the total allowed characters")
      Return False
    End If
    If ValidName(FolderName) Then
      d.BeginTransaction()
      d.RemoveParameters()
      d.AddParameter("@ProjectKey", ProjectKey)
      d.AddParameter("@ParentFolderKey", ParentFolderKey)
      d.AddParameter("@FolderName", FolderName)
      d.AddParameter("@FolderDescription", FolderDescription)
      d.AddParameter("@SystemPath", sSystemPath)
      d.ExecNonQuery("sptDAFolderInsert")
      ' Codes -1 and -2 get specific messages; any other negative code rolls back without a
      ' message.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("A root folder already exists for this project")
          Case -2
            u.ErrorAdd("A folder with this name already exists")
        End Select
        d.RollbackTransaction()
        Return False
      End If
      ' On success the positive return value is taken as the new folder's key.
      mlFolderKey = d.ReturnValue
      If ParentFolderKey = 0 Then
        ' A new root is not in the loaded view yet, so its directory comes straight from
        ' RootDirectory and the system path.
        If u.FolderExists(RootDirectory & sSystemPath, True) Then
          d.CommitTransaction()
          Return True
        Else
          d.RollbackTransaction()
          Return False
        End If
      End If
      ' Reloading brings the new row into mdvFolders, because SystemPath can only find keys
      ' present there.
      GetFolder(mlFolderKey, UserKey)
      If u.FolderExists(SystemPath(mlFolderKey), True) Then
        d.CommitTransaction()
        Return True
      Else
        d.RollbackTransaction()
        Return False
      End If
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Returns False when the folder row is absent, or its AllowDelete is off. It also fails for any
  ''' of its rows in mdvFiles that is not deletable or has CheckedOutByKey above 0, and for any
  ''' subfolder that fails the same check recursively. The caller's view is left filtered to the
  ''' children.
  ''' </summary>
  Public Function CheckDelete(FolderKey As Long, dvFolder As DataView) As Boolean
    dvFolder.RowFilter = "FolderKey = " & FolderKey
    If dvFolder.Count > 0 Then
      If u.DBBool(dvFolder(0)("AllowDelete")) = False Then
        dvFolder = Nothing
        Return False
      End If
      Dim drFile As DataRowView
      mdvFiles.RowFilter = "FolderKey = " & FolderKey
      For Each drFile In mdvFiles
        If u.DBBool(drFile("AllowDelete")) = False Or drFile("CheckedOutByKey") > 0 Then
          drFile = Nothing
          dvFolder = Nothing
          Return False
        End If
      Next
      Dim drFolder As DataRowView
      dvFolder.RowFilter = "ParentFolderKey = " & FolderKey
      For Each drFolder In dvFolder
        ' Each recursive call gets its own copy because it re-filters its view, while this loop is
        ' still enumerating dvFolder.
        If CheckDelete(drFolder("FolderKey"), dvFolder.Table.Copy.DefaultView) = False Then
          dvFolder = Nothing
          Return False
        End If
      Next
      drFile = Nothing
      dvFolder = Nothing
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' The root is always shown as "Documents", linked to RootFolderKey when a URL is given. For
  ''' "Site" under "Plans" under the root with no URL, the result is "Documents \ Plans\Site".
  ''' </summary>
  Public Function DisplayPath(FolderKey As Long, Optional TargetURL As String = "") As String
    Dim msDisplayPath As String = FolderPath(FolderKey, TargetURL)
    If u.OverrideBlank(msDisplayPath).Length > 0 Then
      msDisplayPath = " \ " & msDisplayPath
    End If
    If TargetURL.Length > 0 Then
      Return "<a class=""listtopborder"" href=""" & TargetURL & RootFolderKey & """>Documents</a>" & msDisplayPath
    Else
      Return "Documents" & msDisplayPath
    End If

  End Function

  ''' <summary>
  ''' Returns "" when the key is not in the loaded view. Otherwise it is RootDirectory plus the
  ''' stored SystemPath, passed through u.EndsWith with "\".
  ''' </summary>
  Public Function SystemPath(FolderKey As Long) As String
    'The point of the copy is that the order of rows won't affect ours
    Dim dv As DataView = mdvFolders.Table.Copy().DefaultView
    dv.RowFilter = "FolderKey = " & FolderKey
    If dv.Count = 0 Then
      SystemPath = ""
    Else
      SystemPath = u.EndsWith(RootDirectory & dv(0)("SystemPath"), "\")
    End If
    dv = Nothing
  End Function

  ''' <summary>
  ''' A root folder gives "" because only folders with a parent above 0 are added. The previous key
  ''' is set again afterwards, which also puts mdvFolders' RowFilter back on that key.
  ''' </summary>
  Public Function FolderPath(FolderKey As Long, Optional TargetURL As String = "") As String
    msDisplayPath = ""
    Dim lCurrentFolderKey As Long = CurrentFolderKey
    'sets the current folderkey which also sets the drFolder used below
    CurrentFolderKey = FolderKey
    If mdrFolder("ParentFolderKey") > 0 Then
      If TargetURL.Length > 0 Then
        msDisplayPath = "<a class=""listtopborder"" href=""" & TargetURL & FolderKey & """>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(mdrFolder("FolderName"))) & "</a>"
      Else
        msDisplayPath = CStr(mdrFolder("FolderName"))
      End If
      ' The copy keeps BuildPath's filtering off mdvFolders and the mdrFolder row read just above.
      BuildPath(mdrFolder("ParentFolderKey"), mdvFolders.Table.Copy().DefaultView, TargetURL)
    End If
    'Always return the current folderkey to whatever it was coming in
    CurrentFolderKey = lCurrentFolderKey
    Return msDisplayPath

  End Function

  ''' <summary>
  ''' Prepends each ancestor except the root, whose row ends the recursion without being added.
  ''' Plain text joins names with "\"; link mode uses encoded anchors separated by " \".
  ''' </summary>
  Private Sub BuildPath(ParentFolderKey As Long, dvFolders As DataView, Optional TargetURL As String = "")
    dvFolders.RowFilter = "FolderKey = " & ParentFolderKey
    If dvFolders.Count > 0 Then
      If dvFolders(0)("ParentFolderKey") > 0 Then 'We dont add the root to the display path
        If TargetURL.Length > 0 Then
          msDisplayPath = "<a class=""listtopborder"" href=""" & TargetURL & ParentFolderKey & """>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dvFolders(0)("FolderName"))) & "</a>" & " \" & msDisplayPath
        Else
          msDisplayPath = dvFolders(0)("FolderName") & "\" & msDisplayPath
        End If
        BuildPath(dvFolders(0)("ParentFolderKey"), dvFolders.Table.Copy().DefaultView, TargetURL)
        dvFolders = Nothing
      End If
    Else
    End If
  End Sub

End Class
End Namespace
