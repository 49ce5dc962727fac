' Resolves validation messages in the user's language. The constructor picks a language code from
' the user, then from the company preference row, then falls back to "EN". Message templates are
' parsed on first use from a script file of addStrings calls. They are cached in an object keyed
' first by entity and then by error number. translateString finds a template, fetches a
' per-language JSON file for non-English users, and translate returns that file's entry or the
' template's default text.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters

Public Class Language
    ''' <summary>
    ''' This stays "EN" when userKey is not positive, and "EN" skips any language file fetch.
    ''' </summary>
    Private langID As String = "EN"

    Protected u As New Utilities
    Protected permissions As Rights
    Protected f As New Functions
    Public ReadOnly Property errMsgs As ASObject
        Get
            ' The message object is built on first access and then reused, but each Language
            ' instance reads the script file again.
            If Me._errMsgs Is Nothing Then
                Me._errMsgs = Me.createMsgObj
            End If
            Return Me._errMsgs
        End Get
    End Property

    Public Sub New(userKey As Integer)
        Dim settingsLang As String = "EN"
        If userKey > 0 Then
            Me.permissions = New Rights(userKey, True)
            ' The preference row comes from OwnerCompanyKey when it is present and otherwise from
            ' CompanyKey.
            Dim pref As DataRow = f.GetPreferenceRow(CType(u.OverrideNull(Me.permissions.user("OwnerCompanyKey"), u.OverrideNull(Me.permissions.user("CompanyKey"))), Long))
            If Not pref Is Nothing Then
                settingsLang = u.OverrideNull(pref("LanguageID"), "EN")
            End If
            ' A language set on the user wins over the company preference.
            Me.langID = u.OverrideNull(Me.permissions.user("LanguageID"), settingsLang)
        Else
            Me.langID = "EN"
        End If
    End Sub

    Public Function translateString(entity As String, errNumber As Integer, Optional ByVal path As String = "") As String
        ' Looks up the template for the entity and error number, then translates it using the
        ' validationstrings section.
        Return translateString(getErrorString(entity, errNumber), path, "validationstrings")
    End Function
    Public Function translateString(text As String, Optional ByVal path As String = "", Optional ByVal section As String = "validationstrings") As String
        ' English needs no fetch because the default text in the template is already English.
        If Me.langID = "EN" Then Return Me.translate(text)
        Dim ret As String
        Try
            Dim defFile As String
            If path.Length > 0 Then
                defFile = "https://langfiles.example/" & path & "_" & Me.langID & ".json"
            Else
                defFile = "https://langfiles.example/system_" & Me.langID & ".json"
            End If
            Dim langfile As String = Me.u.RenderPageFromDifferentDomain(defFile)
            If u.OverrideBlank(langfile).Length > 0 Then
                Dim ser As New WJsonSerializer
                Dim msgs As ASObject = CType(ser.DeserializeObject(langfile), ASObject)
                ' The system file groups its messages under section names, while a path-specific
                ' file holds them at the top level.
                If path.Length = 0 Then
                    ret = Me.translate(text, CType(CType(msgs, Hashtable)(section), ASObject))
                Else
                    ret = Me.translate(text, msgs)
                End If
            Else
                ret = Me.translate(text)
            End If
        Catch ex As Exception
            ' Any failure to fetch or parse the file falls back to the default text instead of
            ' raising an error.
            ret = Me.translate(text)
        End Try
        Return ret
    End Function

    Private _errMsgs As ASObject
    Private Function createMsgObj() As ASObject
        Dim u As New Utilities
        Dim filepath As String = HttpContext.Current.Server.MapPath("~/" & u.AppFolder & "core/js/Strings.js")
        Dim strobj As String = IO.File.ReadAllText(filepath)
        ' Splitting on the call name leaves chunks that start with the argument list, so for
        ' "('Person', {...})" the key is read from offset 2 up to the next quote, giving "Person".
        Dim objs() As String = strobj.Split(New String() {"ValidationManager.addStrings"}, StringSplitOptions.RemoveEmptyEntries)
        Dim objStr As String = ""
        Dim msgHashTable As New Hashtable
        Dim ser As New WJsonSerializer
        Dim key As String
        Dim body As String
        Dim pos As Integer
        Dim objresult As ASObject = Nothing
        Dim ret As New ASObject
        For Each obj As String In objs
            ' A chunk shorter than three characters cannot hold a quoted key.
            If obj.Length >= 3 Then
                Try
                    pos = obj.IndexOf("'", 2)
                    key = obj.Substring(2, pos - 2)
                    If obj.Length >= pos + 2 Then
                        ' The body starts two characters past the closing quote, which skips the
                        ' quote and the comma.
                        body = obj.Substring(pos + 2)
                        objresult = CType(ser.DeserializeObject(body), ASObject)
                    End If
                    If Not objresult Is Nothing Then
                        CType(ret, Hashtable)(key) = objresult
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
        Return ret
    End Function


    Public Function getErrorString(entity As String, errNumber As Integer) As String
        Dim ent As ASObject = CType(Me.errMsgs, Hashtable)(entity)
        If Not ent Is Nothing Then
            Dim u As New Utilities
            ' Error numbers are looked up as string keys, so 12 is looked up as "12".
            Return u.OverrideBlank(CType(ent, Hashtable)(errNumber.ToString()))
        End If
        ' An entity with no entry yields an empty string.
        Return ""
    End Function

    Private Function translate(text As String, Optional ByVal trans As ASObject = Nothing) As String
        ' Templates take the form prefix|id|default, so "x|42|Required" returns the "S42" entry
        ' from the language file if there is one, and "Required" otherwise.
        Dim vals() As String = text.Split("|"c)
        If vals.Length >= 3 Then
            If Not trans Is Nothing Then
                Dim key As Long = Me.u.OverrideBlank(vals(1), 0L, "")
                ' An id that is not positive skips the lookup and falls through to the default
                ' text.
                If key > 0 Then
                    If CType(trans, Hashtable)("S" & key.ToString) IsNot Nothing Then
                        Return CType(trans, Hashtable)("S" & key.ToString)
                    End If
                End If

            End If
            Return u.OverrideBlank(vals(2))
        End If
        ' Text with fewer than two pipes is not a template and is returned as it is, apart from
        ' blank handling.
        Return u.OverrideBlank(text)
    End Function


End Class
