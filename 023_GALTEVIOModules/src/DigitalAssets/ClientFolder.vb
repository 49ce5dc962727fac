' Loads a project's client folders into a shared DataView, tracks one selected folder row by
' filtering that view, and sends insert, update and delete calls with the matching parameters.
' GetFolders or GetFolder must run first, because CurrentFolderKey, FolderName, FolderDescription
' and DisplayPath all read mdvFolders or mdrFolder. DisplayPath builds an HTML breadcrumb. It
' walks ParentFolderKey links upward through BuildPath on copies of the table, prepending each
' ancestor, and then restores the folder that was selected before. Validation messages go through
' u.ErrorAdd and are read back through ErrorCount and ErrorText.
Option Explicit On
Imports GALTEVIO.Framework
Namespace DigitalAssets
Public Class ClientFolder
  Private mlProjectKey As Long
  Private mlFolderKey As Long
  Private mlUserKey As Long
  Private msFolderName As String
  Private msDisplayPath As String
  Private msRootDirectory As String
  Private msSystemPath As String
  Private mdvFolders As DataView
  Private mdvFiles As DataView
  ''' <summary>
  ''' The selected folder row, taken from mdvFolders by the CurrentFolderKey setter or GetFolder;
  ''' Nothing when the setter finds no matching key.
  ''' </summary>
  Private mdrFolder As DataRowView
  Private d As New DAL
  Private u As New Utilities
  Private s As DBSession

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
      Return u.ErrorGetHTML()
    End Get
  End Property
  Public Sub ErrorClear()
    u.ErrorClearAll()
  End Sub
  Public ReadOnly Property FolderName As String
    Get
      Return u.OverrideNull(mdrFolder("FolderName"))
    End Get
  End Property
  Public ReadOnly Property FolderDescription As String
    Get
      Return u.OverrideNull(mdrFolder("FolderDescription"))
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
  ''' The setter leaves its RowFilter on the shared view, so Folders afterwards exposes only that
  ''' row. For example, setting 42 filters on "ClientFolderKey = 42".
  ''' </summary>
  Public Property CurrentFolderKey As Long
    Get
      Return mlFolderKey
    End Get
    Set(value As Long)
      mlFolderKey = value
      mdvFolders.RowFilter = "ClientFolderKey = " & mlFolderKey
      If mdvFolders.Count > 0 Then
        mdrFolder = mdvFolders(0)
      Else
        mdrFolder = Nothing
      End If
    End Set
  End Property

  Public ReadOnly Property CurrentParentFolderKey As Long
    Get
      Return mdrFolder("ParentFolderKey")
    End Get
  End Property


  Public Sub CleanUp()
    If mdvFolders IsNot Nothing Then
      mdvFolders.Dispose()
    End If
    If mdvFiles IsNot Nothing Then
      mdvFiles.Dispose()
    End If
    d = Nothing
    u = Nothing
  End Sub

  ''' <summary>
  ''' Replaces mdvFolders with the whole project list and records the project key. Parameters are
  ''' cleared first so none from an earlier call are sent.
  ''' </summary>
  Public Function GetFolders(ProjectKey As Long) As DataView

    mlProjectKey = ProjectKey
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", ProjectKey)
    mdvFolders = d.ExecuteDataView("sptDAClientFolderGetProjectList")
    Return mdvFolders

  End Function

  ''' <summary>
  ''' Loads the list for the folder's context and then narrows it to the requested key. With no
  ''' match it adds an error and returns Nothing, and mdrFolder keeps its previous value.
  ''' </summary>
  Public Function GetFolder(FolderKey As Long) As DataRowView

    mlFolderKey = FolderKey
    d.RemoveParameters()
    d.AddParameter("@FolderKey", FolderKey)
    mdvFolders = d.ExecuteDataView("sptDAClientFolderGetProjectListByFolder")
    mdvFolders.RowFilter = "ClientFolderKey = " & FolderKey
    If mdvFolders.Count > 0 Then
      mdrFolder = mdvFolders(0)
      Return mdrFolder
    Else
      u.ErrorAdd("The specified folder could not be found")
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' The result goes straight back to the caller and is not stored in mdvFiles.
  ''' </summary>
  Public Function GetFiles(FolderKey As Long) As DataView

    d.RemoveParameters()
    d.AddParameter("@FolderKey", FolderKey)
    Return d.ExecuteDataView("sptDAClientFolderGetFiles")

  End Function

  ''' <summary>
  ''' Only a name that is empty after trimming gives False; otherwise the result is True once the
  ''' insert call returns.
  ''' </summary>
  Public Function AddNew(ProjectKey As Long, ParentFolderKey As Long, FolderName As String, FolderDescription As String) As Boolean

    FolderName = FolderName.Trim()
    If FolderName.Length = 0 Then
      u.ErrorAdd("A " & s.LangS("Client") & " folder name is required")
      Return False
    End If
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", ProjectKey)
    d.AddParameter("@ParentFolderKey", ParentFolderKey)
    d.AddParameter("@FolderName", FolderName)
    d.AddParameter("@FolderDescription", FolderDescription)
    d.ExecNonQuery("sptDAClientFolderInsert")
    Return True

  End Function

  Public Function Update(FolderKey As Long, ParentFolderKey As Long, FolderName As String, FolderDescription As String) As Boolean

    FolderName = FolderName.Trim()
    d.RemoveParameters()
    d.AddParameter("@FolderKey", FolderKey)
    d.AddParameter("@ParentFolderKey", ParentFolderKey)
    d.AddParameter("@FolderName", FolderName)
    d.AddParameter("@FolderDescription", FolderDescription)
    d.ExecNonQuery("sptDAClientFolderUpdate")
    Return True

  End Function

  ''' <summary>
  ''' A negative ReturnValue from the delete call gives False; zero or positive gives True.
  ''' </summary>
  Public Function Delete(FolderKey) As Boolean

    d.RemoveParameters()
    d.AddParameter("@FolderKey", FolderKey)
    d.ExecNonQuery("sptDAClientFolderDelete")
    If d.ReturnValue < 0 Then
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Returns "" when no folder was selected beforehand, or when FolderKey is not in the loaded
  ''' view; in that second case the previous key is restored first. For folder 7 "C" whose parent 3
  ''' "B" has parent 0, the result is the link to 3 for B, then " \", then the link to 7 for C.
  ''' </summary>
  Public Function DisplayPath(FolderKey As Long, TargetURL As String, Optional CSS As String = "listtopborder") As String

    msDisplayPath = ""
    If mdrFolder Is Nothing Then Return ""
    Dim lCurrentFolderKey As Long = Me.CurrentFolderKey
    'sets the current folderkey which also sets the drFolder used below
    Me.CurrentFolderKey = FolderKey
    If mdrFolder Is Nothing Then
      Me.CurrentFolderKey = lCurrentFolderKey
      Return ""
    End If
    msDisplayPath = "<a class=""" & CSS & """ href=""" & TargetURL & FolderKey & """>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(mdrFolder("FolderName"))) & "</a>"
    ' A copy is passed so BuildPath's RowFilter changes leave mdvFolders and the mdrFolder row
    ' taken from it untouched.
    BuildPath(mdrFolder("ParentFolderKey"), mdvFolders.Table.Copy().DefaultView, TargetURL, CSS)
    'Always return the current folderkey to whatever it was coming in
    Me.CurrentFolderKey = lCurrentFolderKey
    Return msDisplayPath

  End Function

  ''' <summary>
  ''' Recursive: each level filters a fresh copy to one ancestor and prepends its encoded link with
  ''' a " \" separator. It stops when that ancestor's ParentFolderKey is not above 0 or the key has
  ''' no row.
  ''' </summary>
  Private Sub BuildPath(ParentFolderKey As Long, dvFolders As DataView, Optional TargetURL As String = "", Optional CSS As String = "listtopborder")

    dvFolders.RowFilter = "ClientFolderKey = " & ParentFolderKey
    If dvFolders.Count > 0 Then
      msDisplayPath = "<a class=""" & CSS & """ href=""" & TargetURL & ParentFolderKey & """>" & System.Net.WebUtility.HtmlEncode(Convert.ToString(dvFolders(0)("FolderName"))) & "</a>" & " \" & msDisplayPath
      If dvFolders(0)("ParentFolderKey") > 0 Then
        BuildPath(dvFolders(0)("ParentFolderKey"), dvFolders.Table.Copy().DefaultView, TargetURL, CSS)
        dvFolders = Nothing
      Else
        dvFolders = Nothing
      End If
    Else
    End If
  End Sub

End Class
End Namespace
