' Describes where client and project folders sit in a path and how their names are built, using
' folder options read from app settings when the object is created. ProjectPath holds the parts of
' one resolved path and takes the file name from its last segment. FolderOptions turns a project
' folder name back into its number and encodes its settings into a single string.
Imports System

Public Class ProjectPath
    Public clientID As String = ""
    Public projectNumber As String = ""
    Public projectFolderName As String = ""
    Public path As String = ""
    Public ReadOnly Property fileName() As String
        Get
            ' For "a/b.txt" indx is 1 and the result is "b.txt"; with no slash indx is -1 and the
            ' whole path is returned; a trailing slash gives "".
            Dim indx As Integer = path.LastIndexOf("/")
            If (indx < path.Length) Then
                Return path.Substring(indx + 1)
            Else
                Return ""
            End If
        End Get
    End Property
End Class

Public Class FolderOptions

    Public Enum ClientOption
        NOT_USED = -1
        ID = 0
        NAME = 1
        ID_NAME = 2
    End Enum

    Public Enum ProjectOption
        NUMBER = 0
        NUMBER_NAME = 1
    End Enum

    Public Const SEPARATOR_SPACE As String = " "
    Public Const SEPARATOR_DASH As String = "-"
    Public Const SEPARATOR_SPACE_DASH As String = " - "


    Dim u As New Utilities
    Public clientFolder As ClientOption = CType(u.OverrideBlank(u.GetAppSetting("ClientFolderOption"), ClientOption.ID, ""), ClientOption)
    Public clientSeparator As String = u.OverrideBlank(u.GetAppSetting("ClientFolderSeparator"), "-")


    Public projectFolder As ProjectOption = CType(u.OverrideBlank(u.GetAppSetting("ProjectFolderOption"), ProjectOption.NUMBER, ""), ProjectOption)
    Public projectSeparator As String = u.OverrideBlank(u.GetAppSetting("ProjectFolderSeparator"), "-")
    Public Function getProjectNumber(project As String) As String
        If (projectFolder = ProjectOption.NUMBER) Then Return project

        ' Only the separator's first character is used as the split character, and Split always
        ' returns at least one element; for "1234-Bridge" with "-" the result is "1234".
        Dim s As String() = project.Split(New Char() {projectSeparator})
        If s.Length >= 1 Then
            Return s(0)
        End If
        Return project
    End Function

    Public ReadOnly Property optionsString() As String
        Get
            ' For option values ID and NUMBER with "-" separators this yields "|0|-|0|-".
            Return "|" & CStr(CInt(clientFolder)) & "|" & clientSeparator & "|" & CStr(CInt(projectFolder)) & "|" & projectSeparator
        End Get
    End Property

End Class
