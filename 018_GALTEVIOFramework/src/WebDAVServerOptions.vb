' Holds the settings for one storage server and converts them to and from a pipe-delimited string.
' The string constructor accepts 12-field, 5-field or 1-field strings and passes the fields to one
' of two init overloads. optionsString writes all 12 fields back in the same order, so its output
' can be parsed again. serverVersion is not part of that string and is set only by the
' two-argument constructor. getClientNode and getProjectNode build folder names from the folder
' settings, and getProjectNumber reads the number back out of a project folder name.
Imports GALTEVIO.Utilities

Public Class WebDAVServerOptions
#Region "Enums"
    ''' <summary>
    ''' Both enums are stored in the options string as their integer values, so reordering members
    ''' changes how saved strings are read.
    ''' </summary>
    Public Enum ProjectOption
        NUMBER
        NUMBER_NAME
    End Enum

    ''' <summary>
    ''' NOT_USED is pinned to -1 so that ID, NAME and ID_NAME keep the values 0, 1 and 2.
    ''' </summary>
    Public Enum ClientOption
        NOT_USED = -1
        ID
        NAME
        ID_NAME
    End Enum

    Public Const SEPARATOR_SPACE As String = " "
    Public Const SEPARATOR_DASH As String = "-"
    Public Const SEPARATOR_SPACE_DASH As String = " - "
#End Region

#Region "Properties"
    Public serverURL As String = ""
    Public clientFolder As ClientOption = ClientOption.ID
    Public clientSeparator As String = SEPARATOR_DASH
    Public projectFolder As ProjectOption = ProjectOption.NUMBER
    Public projectSeparator As String = SEPARATOR_DASH
    Public serverVersion As String = ""
    Public alternateDownloadPath As String = ""
    Public type As WebDAV.ServerType = WebDAV.ServerType.DORLEMEX
    Public userID As String = ""
    Public password As String = ""
    Public rootPath As String = ""
    Public authToken As String = ""
    Public webDavServerKey As Long
    Public amazonLambdaFunction As String = ""
    Private u As New Utilities

    Public ReadOnly Property isDORLEMEX As Boolean
        Get
            Return type = WebDAV.ServerType.DORLEMEX
        End Get
    End Property

    Public ReadOnly Property isBox As Boolean
        Get
            Return type = WebDAV.ServerType.BOX_NET
        End Get
    End Property

    Public ReadOnly Property isDropbox As Boolean
        Get
            Return type = WebDAV.ServerType.DROPBOX
        End Get
    End Property

    Public ReadOnly Property isMac As Boolean
        Get
            Return type = WebDAV.ServerType.MAC
        End Get
    End Property

    Public ReadOnly Property isAmazon As Boolean
        Get
            Return type = WebDAV.ServerType.AMAZON
        End Get
    End Property

    ''' <summary>
    ''' Compares the enum's numeric value, so any ServerType member numbered 100 or more counts
    ''' here, whatever its name.
    ''' </summary>
    Public ReadOnly Property isDORLEMEXAmazon As Boolean
        Get
            Return (type >= 100)
        End Get
    End Property

    ''' <summary>
    ''' True for the Amazon, DORLEMEX and Mac types, and for any type numbered 100 or above.
    ''' </summary>
    Public ReadOnly Property useSafeFileName As Boolean
        Get
            Return isAmazon Or isDORLEMEX Or isMac Or isDORLEMEXAmazon
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal serverURL As String, ByVal clientFolder As String, ByVal clientSeparator As String,
                   ByVal projectFolder As String, ByVal projectSeparator As String, ByVal type As WebDAV.ServerType,
                   ByVal alternateDownloadPath As String, ByVal userID As String, ByVal password As String,
                   ByVal rootPath As String, ByVal authToken As String, ByVal webDavServerKey As Long)
        init(serverURL, clientFolder, clientSeparator, projectFolder, projectSeparator, type, alternateDownloadPath, userID, password, rootPath, authToken, webDavServerKey)
    End Sub

    ''' <summary>
    ''' The field count selects the format. Twelve fields set everything, five set only the URL,
    ''' folder layout and separators, and one sets only the URL. Any other count leaves every field
    ''' at its default.
    ''' </summary>
    Public Sub New(ByVal optionsString As String)
        If u.OverrideBlank(optionsString).Length > 0 Then
            Dim b As String() = optionsString.Split("|")
            If b.Length = 12 Then
                ' The field order must match optionsString; b(5) becomes the server type through
                ' CInt, so it has to be the numeric enum value.
                init(b(0), b(1), b(2), b(3), b(4), CInt(b(5)), b(6), b(7), b(8), b(9), b(10), CLng(b(11)))
            ElseIf b.Length = 5 Then
                init(b(0), b(1), b(2), b(3), b(4))
            ElseIf b.Length = 1 Then
                Me.serverURL = u.OverrideBlank(b(0))
            End If
        End If
    End Sub

    ''' <summary>
    ''' serverVersion is assigned after parsing because the options string does not carry it.
    ''' </summary>
    Public Sub New(ByVal optionsString As String, ByVal serverVersion As String)
        Me.New(optionsString)
        Me.serverVersion = serverVersion
    End Sub

    ''' <summary>
    ''' Used for 5-field strings; type, credentials, paths and key keep their initial values.
    ''' </summary>
    Private Sub init(ByVal serverURL As String, ByVal clientFolder As String, ByVal clientSeparator As String, ByVal projectFolder As String, ByVal projectSeparator As String)

        Me.serverURL = u.OverrideBlank(serverURL)
        Me.clientFolder = CInt(u.OverrideBlank(clientFolder, 0, ""))
        ' A stored " -" is widened to the spaced form " - " before being kept.
        Me.clientSeparator = u.OverrideBlank(IIf(clientSeparator = " -", SEPARATOR_SPACE_DASH, clientSeparator), SEPARATOR_DASH)
        Me.projectFolder = CInt(u.OverrideBlank(projectFolder, 0, ""))
        ' The project separator gets SEPARATOR_SPACE as its fallback argument, unlike the dash
        ' given for clients and the dash used as this field's initial value.
        Me.projectSeparator = u.OverrideBlank(IIf(projectSeparator = " -", SEPARATOR_SPACE_DASH, projectSeparator), SEPARATOR_SPACE)

    End Sub

    ''' <summary>
    ''' Sets the same five fields as the short overload, then copies the remaining seven values as
    ''' given.
    ''' </summary>
    Private Sub init(ByVal serverURL As String, ByVal clientFolder As String, ByVal clientSeparator As String, ByVal projectFolder As String,
        ByVal projectSeparator As String, ByVal type As WebDAV.ServerType, ByVal alternateDownloadPath As String, ByVal userID As String,
        ByVal password As String, ByVal rootPath As String, ByVal authToken As String, ByVal webDavServerKey As Long)

        Me.serverURL = u.OverrideBlank(serverURL)
        Me.clientFolder = CInt(u.OverrideBlank(clientFolder, 0, ""))
        Me.clientSeparator = u.OverrideBlank(IIf(clientSeparator = " -", SEPARATOR_SPACE_DASH, clientSeparator), SEPARATOR_DASH)
        Me.projectFolder = CInt(u.OverrideBlank(projectFolder, 0, ""))
        Me.projectSeparator = u.OverrideBlank(IIf(projectSeparator = " -", SEPARATOR_SPACE_DASH, projectSeparator), SEPARATOR_SPACE)

        Me.alternateDownloadPath = u.OverrideBlank(alternateDownloadPath)
        Me.type = type
        Me.userID = userID
        Me.password = password
        Me.rootPath = rootPath
        Me.authToken = authToken
        Me.webDavServerKey = webDavServerKey

    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' Joins the 12 fields with "|" in the order the string constructor reads them, with enum
    ''' fields written as their numbers.
    ''' </summary>
    Public ReadOnly Property optionsString As String
        Get
            Return serverURL & "|" & clientFolder & "|" & clientSeparator & "|" & projectFolder & "|" & projectSeparator & "|" &
            type & "|" & alternateDownloadPath & "|" & userID & "|" & password & "|" & rootPath & "|" & authToken & "|" & webDavServerKey

        End Get
    End Property

    ''' <summary>
    ''' With NUMBER the whole folder name is the number. Otherwise the text before the separator is
    ''' returned; for example, "1234 - Office" with separator " - " gives "1234".
    ''' </summary>
    Public Function getProjectNumber(ByVal project As String) As String
        If projectFolder = ProjectOption.NUMBER Then
            Return project
        Else
            Dim a As String() = project.Split(projectSeparator)
            If a.Length >= 1 Then
                Return a(0)
            Else
                Return project
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the client level of a folder path. For example, ID_NAME with ID "C01", separator "-"
    ''' and name "North" gives "C01-North/". NOT_USED gives an empty string, so the path has no
    ''' client level.
    ''' </summary>
    Public Function getClientNode(ByVal clientID As String, ByVal clientName As String, Optional ByVal endsWithSlash As Boolean = True) As String
        Select Case clientFolder
            Case ClientOption.NOT_USED
                Return ""
            Case ClientOption.ID
                Return clientID & IIf(endsWithSlash, "/", "")
            Case ClientOption.NAME
                Return clientName & IIf(endsWithSlash, "/", "")
            Case ClientOption.ID_NAME
                Return clientID & clientSeparator & clientName & IIf(endsWithSlash, "/", "")
        End Select
        ' Reached only when clientFolder holds a number outside the declared members, such as one
        ' read from an options string.
        Return ""
    End Function

    ''' <summary>
    ''' Mirrors getClientNode. NUMBER_NAME with number "1234", separator " - " and name "Office"
    ''' gives "1234 - Office/", which getProjectNumber splits back to "1234".
    ''' </summary>
    Public Function getProjectNode(ByVal projectNumber As String, ByVal projectName As String, Optional ByVal endsWithSlash As Boolean = True) As String
        Select Case projectFolder
            Case ProjectOption.NUMBER
                Return projectNumber & IIf(endsWithSlash, "/", "")
            Case ProjectOption.NUMBER_NAME
                Return projectNumber & projectSeparator & projectName & IIf(endsWithSlash, "/", "")
        End Select
        Return ""
    End Function

#End Region

End Class
