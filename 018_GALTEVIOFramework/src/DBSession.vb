' Keeps a per-entity set of named values as an XML document whose root is SESSION, reading it from
' and writing it to the database through sptSessionGet and sptSessionUpdate. Load records the
' entity and key and parses the stored XML. For the "user" entity, Load also fills nested
' DBSession instances for "rights" and "strings" and caches the user's row, an ASObject built from
' it and the company preference row. SetValue marks the document dirty, and Save writes it only
' when it is dirty and the key is not 0. The Session overloads read values back with typed
' fallbacks, and the preference properties read Pref, so loadUserFromDB must have run before they
' are used.
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationManager
Imports System.Web
Imports System.Data.SqlClient
Imports System.Xml
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpContext
Imports System.Data
Imports System.Web.HttpServerUtility
Imports System.Security.Principal
Imports System.Web.HttpApplication

Public Class DBSession

    ''' <summary>
    ''' Holds every stored value; Init and Load replace its contents.
    ''' </summary>
    Dim moDOMDoc As XmlDocument
    ''' <summary>
    ''' All values are direct children of this root, so it must be refreshed whenever moDOMDoc is
    ''' reloaded.
    ''' </summary>
    Dim moRootNode As XmlElement
    Public msEntity As String = "user"
    ''' <summary>
    ''' Save does nothing while this is 0, which is the state after New.
    ''' </summary>
    Public mlEntityKey As Long = 0
    Dim rights As DBSession
    ''' <summary>
    ''' Nested session read by LangS, LangP, LangDD and UseDD; it is only set by Load or by
    ''' LoadEntity for "user", so those functions need one of these to have run first.
    ''' </summary>
    Dim strings As DBSession
    Dim u As New Utilities
    ''' <summary>
    ''' Dirty flag, set by SetValue and RemoveAll and cleared by Init, Load and Save.
    ''' </summary>
    Dim mbChanged As Boolean = False

    Private Const ksSessionTextName = "DBSession_SessionXMLDoc"

    ''' <summary>
    ''' Replaced in loadUserFromDB by an object built from the user row; Culture, the limits and the
    ''' user name properties read it.
    ''' </summary>
    Public User As New ASObject()
    ''' <summary>
    ''' Company preference row fetched in loadUserFromDB; every preference property dereferences it.
    ''' </summary>
    Public Pref As DataRow
    ''' <summary>
    ''' Becomes True only in Load, after the user row has been loaded.
    ''' </summary>
    Public hasRights As Boolean = False
    Dim mlUserKey As Long = 0
    Dim mlCompanyKey As Long = 0
    Dim mlCulture As Integer = 0
    Dim mlTimezoneIndex As Long = 0
    Dim msUserEmail As String = ""
    Dim msFirstName As String = ""
    Dim msLastName As String = ""

    ''' <summary>
    ''' Resets to an empty SESSION document and clears the dirty flag; msEntity and mlEntityKey are
    ''' left untouched. A positive key also reloads the cached user data.
    ''' </summary>
    Private Sub Init(Optional ByVal userKey As Long = 0)

        moDOMDoc = New XmlDocument
        moDOMDoc.loadXML("<SESSION></SESSION>")
        moRootNode = moDOMDoc.DocumentElement()
        mbChanged = False

        'Load the datarow for the user so that it's available
        If userKey > 0 Then
            'Recreate User structure
            loadUserFromDB(userKey)

        End If

    End Sub


    ''' <summary>
    ''' Each stored key is one child element, so this is the number of keys.
    ''' </summary>
    Function Count() As Long

        Return moRootNode.ChildNodes.Count

    End Function

    ''' <summary>
    ''' Serialized document, e.g. "&lt;SESSION&gt;&lt;THEME&gt;2&lt;/THEME&gt;&lt;/SESSION&gt;"
    ''' after SetValue("theme", 2).
    ''' </summary>
    Public Function SessionText() As String

        Return moDOMDoc.outerXML

    End Function

    Sub New()

        'Start a new entry
        Init(0)

    End Sub


    ''' <summary>
    ''' Returns the stored XML for any entity as a separate document, leaving this instance's
    ''' document, entity, key and dirty flag alone. A null or empty Data column, or no row at all,
    ''' yields "&lt;Entity/&gt;", e.g. "&lt;prefs/&gt;" for entity "prefs". For "user" it also
    ''' replaces strings and the cached user fields as a side effect, but not rights.
    ''' </summary>
    Public Function LoadEntity(ByVal Entity As String, ByVal EntityKey As Long) As XmlDocument

        Dim oData As DataRow
        Dim oDal As New DAL
        Dim xmlDoc As New XmlDocument
        xmlDoc = New XmlDocument

        oDal.Parameters.Clear()
        oDal.AddParameter("@Entity", Entity)
        oDal.AddParameter("@EntityKey", EntityKey)

        oData = oDal.ExecuteDataRow("sptSessionGet")

        If oDal.Populated Then

            ' Null and empty text are both treated as empty.
            If u.OverrideNull(oData("Data"), "") = "" Then

                'Empty
                xmlDoc.loadXML("<" & Entity & "/>")

            Else

                'Load up the document
                xmlDoc.loadXML(u.OverrideNull(oData("Data"), ""))

            End If


        Else

            'Create an empty document
            xmlDoc.loadXML("<" & Entity & "/>")

        End If

        'If we're loading a user object, also load their strings and user data
        If Entity = "user" Then
            strings = New DBSession
            strings.Load("strings", EntityKey)
            loadUserFromDB(EntityKey)
        End If

        Return xmlDoc

    End Function


    ''' <summary>
    ''' Caches the user's keys, names and email, builds User from the same row, then fetches the
    ''' preference row for the company.
    ''' </summary>
    Private Sub loadUserFromDB(ByVal UserKey As Long)
        Dim fn As New Functions
        Dim drUser As DataRow
        drUser = fn.GetUserRow(UserKey)
        mlUserKey = UserKey
        ' OwnerCompanyKey is read first, with CompanyKey passed as the fallback value.
        mlCompanyKey = u.OverrideBlank(drUser("OwnerCompanyKey"), u.OverrideNull(drUser("CompanyKey")))
        ' A blank time zone becomes index 35.
        mlTimezoneIndex = u.OverrideBlank(drUser("TimeZoneIndex"), 35, "")
        msFirstName = u.OverrideBlank(drUser("FirstName"))
        msLastName = u.OverrideBlank(drUser("LastName"))
        msUserEmail = u.OverrideBlank(drUser("Email"))

        User = u.getASObjectFromDataRow(drUser, False)

        Pref = fn.GetPreferenceRow(CompanyKey)
    End Sub

    ''' <summary>
    ''' Writes the given document every time, whatever mbChanged or the key is; it is the write-side
    ''' counterpart of LoadEntity.
    ''' </summary>
    Sub SaveEntity(ByVal Entity As String, ByVal EntityKey As Long, ByVal Data As XmlDocument)

        Dim oDal As New DAL
        Dim fn As New Functions

        oDal.AddParameter("@Entity", Entity)
        oDal.AddParameter("@EntityKey", EntityKey)
        oDal.AddParameter("@Data", Data.outerXML)

        oDal.ExecNonQuery("sptSessionUpdate")

    End Sub


    Sub LoadUser(ByVal UserKey As Long, Optional ByVal ForceDBLoad As Boolean = False)

        Load("user", UserKey, ForceDBLoad)

    End Sub

    ''' <summary>
    ''' Entity and key are stored before the query, so even when nothing is found a later Save
    ''' writes under them. Each call creates new rights and strings sessions, which stay empty
    ''' unless a user with stored data is loaded.
    ''' </summary>
    Sub Load(ByVal Entity As String, ByVal EntityKey As Long, Optional ByVal ForceDBLoad As Boolean = False)

        'Get from DB
        Dim oData As DataRow

        msEntity = Entity
        mlEntityKey = EntityKey

        Dim oDal As New DAL

        oDal.AddParameter("@Entity", msEntity)
        oDal.AddParameter("@EntityKey", mlEntityKey)

        oData = oDal.ExecuteDataRow("sptSessionGet")

        'initialize our rights object which is a session only object

        rights = New DBSession
        strings = New DBSession

        ' There are three outcomes: a row with data is parsed, a row with empty data starts an
        ' empty document, and no row starts an empty document that, for a user, also loads the
        ' user row.
        If oDal.Populated Then

            If u.OverrideNull(oData("Data"), "") = "" Then

                'Empty
                Init(0)

            Else

                'Load up the document
                Try
                    ' A parse failure is logged and the document starts empty. Load errors below
                    ' go to the caller.
                    moDOMDoc.loadXML(CType(oData("Data"), String))
                    ' loadXML replaces the document element, so the old root reference would be
                    ' detached and SetValue and Session would no longer reach the document.
                    moRootNode = moDOMDoc.DocumentElement
                Catch ex As Exception
                    u.logError(ex.Message)
                    ' Init is called with key 0 here, so a parse failure does not load user data
                    ' itself; the user branch below still runs.
                    Init()
                End Try

                'If we're loading a user object, also load their rights across
                If Entity = "user" Then

                    ' This nested Load uses entity "rights", so it does not recurse into this
                    ' branch again.
                    rights.Load("rights", EntityKey)
                    strings.Load("strings", EntityKey)

                    'dont love this but cant seem to find a way to populate the user object
                    loaduserFromDB(EntityKey)
                    ' Only set once the user row is loaded.
                    hasRights = True

                End If

            End If

        Else

            'We'll want to create a new record when we save
            If msEntity = "user" Then
                'Create an empty user document
                Init(mlEntityKey)
            Else
                ' A record that does not exist yet starts empty; Save later sends it through
                ' sptSessionUpdate once something changes.
                Init()
            End If

        End If

        ' Whatever was just loaded matches the database, so the session starts clean.
        mbChanged = False

    End Sub

    ''' <summary>
    ''' Writes the whole document and clears the dirty flag, but only when the key is not 0 and
    ''' something has changed since the last Load, Init or Save.
    ''' </summary>
    Sub Save()

        Dim oDal As New DAL
        Dim fn As New Functions

        'If we're new, don't save
        If mlEntityKey = 0 Then

            Exit Sub

        Else

            'Has this changed?
            If mbChanged Then

                oDal.AddParameter("@Entity", msEntity)
                oDal.AddParameter("@EntityKey", mlEntityKey)
                oDal.AddParameter("@Data", moDOMDoc.outerXML)
                oDal.ExecNonQuery("sptSessionUpdate")

                mbChanged = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Keys are uppercased, so "theme" and "THEME" name the same element, and the key must be a
    ''' valid XML element name. The dirty flag is set only when the stored text changes or plain
    ''' text is converted to CDATA.
    ''' </summary>
    Sub SetValue(ByVal sKey As String, oValue As Object, Optional ByVal wrapInCDATA As Boolean = False)

        Dim xmlVal As XmlElement
        Dim xmlCDATA As XmlCDataSection
        Dim bAddCDATA As Boolean

        'Does this already exist?
        xmlVal = moRootNode.selectSingleNode(UCase(sKey))

        ' A new key is created as an element appended to the root.
        If xmlVal Is Nothing Then

            'Add it
            xmlVal = moDOMDoc.createElement(UCase(sKey))


            'decide whether to add as CDATA or straight up
            If wrapInCDATA = True Then

                'wrap in CDATA to avoid conflicts
                xmlCDATA = moDOMDoc.CreateCDataSection(oValue.ToString)
                xmlVal.appendChild(xmlCDATA)

            Else

                'Just add as regular text
                xmlVal.InnerText = oValue

            End If

            moRootNode.AppendChild(xmlVal)
            mbChanged = True

        Else

            'Only if the value is different
            If xmlVal.InnerText <> CStr(oValue) Then

                'Remove CDATA wrapper if there, before trying to assign new value
                If xmlVal.childnodes.count > 0 Then
                    ' Only the first child is checked; an existing CDATA section is removed before
                    ' the new value is assigned.
                    If xmlVal.FirstChild.NodeType = XmlNodeType.CDATA Then
                        xmlVal.RemoveChild(xmlVal.FirstChild)
                    End If
                End If

                'decide whether to add as CDATA or straight up
                If wrapInCDATA = True Then

                    'wrap in CDATA to avoid conflicts
                    xmlVal.InnerText = ""
                    ' Clearing InnerText first leaves the CDATA section as the element's only
                    ' child.
                    xmlCDATA = moDOMDoc.CreateCDataSection(oValue.ToString)
                    xmlVal.appendChild(xmlCDATA)

                Else

                    'Just add as regular text
                    xmlVal.InnerText = oValue

                End If

                mbChanged = True

            Else
                'double-check that the content has a CDATA wrapper, as some stored session content does not
                'if wrap in cdata is true, check to see if it's not cdata and fix it

                If wrapInCDATA = True Then
                    ' The value is unchanged, but if CDATA is requested and the element holds
                    ' plain text or nothing, the content is rewritten as CDATA. For example,
                    ' stored text "a&b" set again with wrapInCDATA becomes a CDATA section and
                    ' marks the session dirty, so Save persists the new form.
                    If xmlVal.ChildNodes.Count = 0 Then
                        bAddCDATA = True
                    Else
                        If xmlVal.FirstChild.NodeType <> XmlNodeType.CDATA Then
                            bAddCDATA = True
                        End If
                    End If
                    If bAddCDATA = True Then
                        xmlVal.InnerText = "" ' make sure there isn't an existing value
                        xmlCDATA = moDOMDoc.CreateCDataSection(oValue.ToString)
                        xmlVal.appendChild(xmlCDATA)
                        mbChanged = True
                    End If

                End If

            End If

        End If

    End Sub


    ''' <summary>
    ''' Looks the key up uppercased; a missing key returns "", which cannot be told apart from a
    ''' stored empty value.
    ''' </summary>
    Function Session(ByVal sKey As String) As String

        Dim xmlVal As XmlElement
        xmlVal = moRootNode.selectSingleNode(UCase(sKey))

        If xmlVal Is Nothing Then

            Return ""

        Else

            Return xmlVal.InnerText

        End If

    End Function


    'Various signatures
    Function Session(ByVal sKey As String, ByVal OverrideBlank As Boolean) As Boolean
        ' "true" or "FALSE" in any case go through CBool, and "1" or "0" are accepted after
        ' trimming. Anything else, such as "yes", returns the fallback.
        Dim ss As String = Session(sKey)

        If ss.Length = 0 Then
            Return OverrideBlank
        Else
            If ss.ToUpper = "TRUE" Or ss.ToUpper = "FALSE" Then
                Return CBool(ss)
            ElseIf ss.Trim = "1" Then
                Return True
            ElseIf ss.Trim = "0" Then
                Return False
            Else
                Return OverrideBlank
            End If
        End If
    End Function

    ''' <summary>
    ''' Non-numeric text returns the fallback; numeric text is rounded by CLng, so "2.6" gives 3.
    ''' </summary>
    Function Session(ByVal sKey As String, ByVal OverrideBlank As Long) As Long
        Dim ss As String = Session(sKey)

        If ss.Length = 0 Then
            Return OverrideBlank
        Else
            If IsNumeric(ss) Then
                Return CLng(ss)
            Else
                Return OverrideBlank
            End If
        End If
    End Function

    Function Session(ByVal sKey As String, ByVal OverrideBlank As Double) As Double
        Dim ss As String = Session(sKey)

        If ss.Length = 0 Then
            Return OverrideBlank
        Else
            If IsNumeric(ss) Then
                Return CDbl(ss)
            Else
                Return OverrideBlank
            End If
        End If
    End Function

    ''' <summary>
    ''' Only an empty or missing value is replaced by the fallback.
    ''' </summary>
    Function Session(ByVal sKey As String, ByVal OverrideBlank As String) As String
        Dim ss As String = Session(sKey)

        If ss.Length = 0 Then
            Return OverrideBlank
        Else
            Return ss
        End If
    End Function

    ''' <summary>
    ''' Asks Functions for the right on every call, using UserKey; the rights session is not
    ''' consulted.
    ''' </summary>
    Function Right(ByVal sKey As String) As Boolean

        Dim fn As New Functions
        Return fn.GetUserRight(UserKey, sKey)

    End Function

    ''' <summary>
    ''' Switches to the given entity and key and empties the document, but marks it dirty so the
    ''' next Save overwrites the stored data with an empty SESSION.
    ''' </summary>
    Sub RemoveAll(ByVal Entity As String, ByVal EntityKey As Long)

        msEntity = Entity
        mlEntityKey = EntityKey

        'Put back to empty
        Init(0)
        mbChanged = True

    End Sub

    ReadOnly Property Authentication As String
        Get
            ' The ticket carries the user and company keys, the tag "webdav" and a one-day
            ' lifetime. The last argument encrypts "user|company", e.g. "7|12".
            Return u.getAuthTicket(mlUserKey, mlCompanyKey, "webdav", TimeSpan.FromDays(1), , u.Encrypt(CStr(mlUserKey) & "|" & CStr(mlCompanyKey)))
        End Get
    End Property

    ''' <summary>
    ''' Checks the company's "Customizations" preference by substring, so "Inv" also matches a list
    ''' such as "Invoice,PO". An empty preference returns False.
    ''' </summary>
    Function HasCustomization(ByVal sModName As String) As Boolean

        Dim sCustomers As String
        Dim fn As New Functions

        sCustomers = fn.GetPreference(mlCompanyKey, "Customizations")

        If sCustomers.Length = 0 Then
            HasCustomization = False
            Exit Function
        End If

        'Now
        If InStr(sCustomers, sModName) > 0 Then

            'Its in the list
            HasCustomization = True

        Else

            'Not in list
            HasCustomization = False

        End If

    End Function

    ''' <summary>
    ''' Goes through Right, so each read queries again.
    ''' </summary>
    ReadOnly Property AcctEditAnytime As Boolean
        Get
            Return Right("accteditanytime")
        End Get
    End Property

    ReadOnly Property CompanyKey As Long
        Get
            Return mlCompanyKey
        End Get
    End Property

    ReadOnly Property UserKey As Long
        Get
            Return mlUserKey
        End Get
    End Property

    ''' <summary>
    ''' Uses the user's Culture item and falls back to 1033 when it is null; Pref is consulted only
    ''' when User is Nothing.
    ''' </summary>
    ReadOnly Property Culture As Integer
        Get
            If Not IsNothing(Me.User) Then
                Return u.OverrideNull(Me.User.Item("Culture"), 1033)
            Else
                Return u.OverrideNull(Me.Pref.Item("Culture"), 1033)
            End If


        End Get
    End Property

    ''' <summary>
    ''' The symbol follows the culture id chosen by Culture.
    ''' </summary>
    ReadOnly Property CurrencySymbol As String
        Get
            Return u.ci(Me.Culture).NumberFormat.CurrencySymbol
        End Get
    End Property

    ''' <summary>
    ''' Taken from the stored session values; 0 when the value is missing or non-numeric.
    ''' </summary>
    ReadOnly Property ProjectKey As Long
        Get
            Return Session("ProjectKey", 0)
        End Get
    End Property

    ReadOnly Property Theme As Long
        Get
            Return Session("Theme", 0)
        End Get
    End Property

    ReadOnly Property RequireGLAccounts As Boolean
        Get

            'Bring in from the app setup
            Dim fn As New Functions
            ' A null preference becomes 0 before DBBool converts it; the flag properties below
            ' follow the same pattern.
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireGLAccounts"), 0))

        End Get
    End Property

    ReadOnly Property UseGLCompanies As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseGLCompany"), 0))
        End Get
    End Property

    ReadOnly Property RequireGLCompanies As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireGLCompany"), 0))
        End Get
    End Property
    ReadOnly Property UseOffices As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseOffice"), 0))
        End Get
    End Property


    ReadOnly Property RequireOffices As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireOffice"), 0))
        End Get
    End Property

    ReadOnly Property UseDepartments As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseDepartment"), 0))
        End Get
    End Property

    ReadOnly Property RequireDepartments As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireDepartment"), 0))
        End Get
    End Property

    ReadOnly Property UseItems As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseItems"), 0))
        End Get
    End Property
    ReadOnly Property RequireItems As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireItems"), 0))
        End Get
    End Property

    ReadOnly Property UseTasks As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseTasks"), 0))
        End Get
    End Property

    ReadOnly Property RequireTasks As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireTasks"), 0))
        End Get
    End Property

    ReadOnly Property UseClasses As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseClass"), 0))
        End Get
    End Property

    ReadOnly Property RequireClasses As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RequireClasses"), 0))
        End Get
    End Property

    ''' <summary>
    ''' A null date gives "", otherwise the date is formatted with the current culture's short date
    ''' pattern.
    ''' </summary>
    ReadOnly Property GLClosedDate As String
        Get
            If Not IsDBNull(Me.Pref.Item("GLClosedDate")) Then
                Return CDate(Me.Pref.Item("GLClosedDate")).ToShortDateString
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' A null first month defaults to 1.
    ''' </summary>
    ReadOnly Property GLFirstMonth As Long
        Get
            Return u.OverrideNull(Me.Pref.Item("FirstMonth"), 1)
        End Get
    End Property

    ReadOnly Property ProductVersion As String
        Get
            Return "CM"
        End Get
    End Property


    ReadOnly Property ClientVendorLogin As Boolean
        Get
            ' Read from the User object rather than Pref; a null value becomes 0 before
            ' conversion.
            Return u.DBBool(u.OverrideNull(Me.User.Item("ClientVendorLogin"), 0))
        End Get
    End Property

    ReadOnly Property POLimit As Double
        Get
            Return u.OverrideBlank(Me.User.Item("POLimit"), 0, "")
        End Get
    End Property

    ReadOnly Property IOLimit As Double
        Get
            Return u.OverrideBlank(Me.User.Item("IOLimit"), 0, "")
        End Get
    End Property

    ReadOnly Property BCLimit As Double
        Get
            Return u.OverrideBlank(Me.User.Item("BCLimit"), 0, "")
        End Get
    End Property

    ReadOnly Property TimeZoneIndex As Long
        Get
            ' Reads the user's "TimeZone" item with a default of 0, independently of the index
            ' cached in loadUserFromDB.
            Return u.OverrideBlank(Me.User.Item("TimeZone"), 0, "")
        End Get
    End Property


    ReadOnly Property UserName As String
        Get
            Return u.OverrideBlank(Me.User.Item("UserName"))
        End Get
    End Property

    ReadOnly Property UserEmail As String
        Get
            Return u.OverrideBlank(Me.User.Item("Email"))
        End Get
    End Property

    ''' <summary>
    ''' The optional address is used only when the preference row has no SystemEmail.
    ''' </summary>
    Public Function SystemEmail(Optional ByVal CMAccount As String = "system@mailer.example") As String
        Return u.OverrideNull(Me.Pref.Item("SystemEmail"), CMAccount)
    End Function

    ReadOnly Property UseCompanyFolders As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseCompanyFolders"), 0))
        End Get
    End Property

    ReadOnly Property UseContactFolders As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseContactFolders"), 0))
        End Get
    End Property

    ReadOnly Property UseLeadFolders As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseLeadFolders"), 0))
        End Get
    End Property

    ReadOnly Property UseActivityFolders As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseActivityFolders"), 0))
        End Get
    End Property

    ReadOnly Property UseBillingTitles As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseBillingTitles"), 0))
        End Get
    End Property

    ReadOnly Property UseOppFolders As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("UseOppFolders"), 0))
        End Get
    End Property

    ReadOnly Property RestrictToGLCompany As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("RestrictToGLCompany"), 0))
        End Get
    End Property

    ReadOnly Property ShowICTSetup As Boolean
        Get
            Return u.DBBool(u.OverrideNull(Me.Pref.Item("ShowICTSetup"), 0))
        End Get
    End Property

    Public Function LangS(ByVal StringID As String) As String
        ' Reads the "LangS_" entry from the strings session; a missing string gives "".
        Return strings.Session("LangS_" + StringID)
    End Function

    Public Function LangP(ByVal StringID As String) As String
        Return strings.Session("LangP_" + StringID)
    End Function

    Public Function LangDD(ByVal StringID As String) As String
        ' The stored entry is pipe-delimited and handed to DDBuildDropDown.
        Return u.DDBuildDropDown(strings.Session("LangDD_" + StringID), "|")
    End Function

    Public Function UseDD(ByVal StringID As String) As Boolean
        ' True exactly when a non-empty "LangDD_" entry exists for the id.
        If Len(strings.Session("LangDD_" + StringID)) = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
