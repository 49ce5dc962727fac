' Wraps a Slack API reply stored as an ASObject and reads its fields by key through a Hashtable
' cast. Reading errorCode always overwrites "error_message" with text chosen from "error".
' errorMessage fills that text only when it is blank. So reading errorCode first replaces any
' message Slack sent, and for restricted_action it adds an "Error:" prefix. The constructor swaps
' Nothing for an empty ASObject so that key lookups can run, but the resp setter accepts Nothing.
Imports com.TheSilentGroup.Fluorine

Public Class SlackResponse
    ''' <summary>
    ''' Every getter except resp indexes this field directly. If it is set to Nothing, the CType
    ''' gives Nothing and indexing it throws.
    ''' </summary>
    Dim _resp As ASObject

    Private ReadOnly u As New Utilities

    Public Property resp As ASObject
        Get
            If _resp IsNot Nothing Then
                Return _resp
            Else
                ' A new empty object is returned on each read while unset, so changes made to it
                ' are not kept.
                Return New ASObject
            End If
        End Get
        Set(value As ASObject)
            _resp = value
        End Set
    End Property

    Public ReadOnly Property hasError As Boolean
        Get
            ' Checks the "error" entry, for example "invalid_auth" gives True.
            Return IIf(u.OverrideBlank(CType(_resp, Hashtable)("error")).Length > 0, True, False)
        End Get
    End Property

    Public ReadOnly Property errorCode As String
        Get
            ' A missing or unlisted "error" falls to Case Else, so even a reply with no error gets
            ' the generic message written into "error_message".
            Select Case CType(_resp, Hashtable)("error")
                Case "invalid_auth"
                    CType(_resp, Hashtable)("error_message") = "Some aspect of authentication cannot be validated. Either the provided token is invalid or the request originates from an IP address disallowed from making the request."
                Case "restricted_action"
                    CType(_resp, Hashtable)("error_message") = "Error: Restricted Action.  Please check your Slack admin section Settings & Permissions and make sure Channel Management is set to Everyone."
                Case "already_in_channel"
                    CType(_resp, Hashtable)("error_message") = "This Slack User already exists in the channel."
                Case "not_in_channel"
                    CType(_resp, Hashtable)("error_message") = "This Slack Channel has had the application for Evrebex removed.  Please go to the integration tab in the channel in your Slack app and re-add the Evrebex Slack app."
                Case "is_archived"
                    CType(_resp, Hashtable)("error_message") = "This Slack Channel has been archived.  You can't post a message to an archived channel."
                Case "name_taken"
                    CType(_resp, Hashtable)("error_message") = "A channel already exists with this name.  Check your Slack app to see if it is there and archived."
                Case Else
                    CType(_resp, Hashtable)("error_message") = "An error occurred while processing your request."
            End Select

            ' Returns the raw Slack code, such as "name_taken", not the readable text.
            Return u.OverrideBlank(CType(_resp, Hashtable)("error"))
        End Get
    End Property

    Public ReadOnly Property errorMessage As String
        Get
            ' Only fills in a blank message, so text already in "error_message" from Slack or an
            ' earlier errorCode read is kept.
            If u.OverrideBlank(CType(_resp, Hashtable)("error_message")) = "" Then
                Select Case CType(_resp, Hashtable)("error")
                    Case "invalid_auth"
                        CType(_resp, Hashtable)("error_message") = "Some aspect of authentication cannot be validated. Either the provided token is invalid or the request originates from an IP address disallowed from making the request."
                    Case "restricted_action"
                        ' This wording has no "Error:" prefix, unlike the one in errorCode, so the
                        ' text depends on which property is read first.
                        CType(_resp, Hashtable)("error_message") = "Please check your Slack admin section Settings & Permissions and make sure Channel Management is set to Everyone."
                    Case "already_in_channel"
                        CType(_resp, Hashtable)("error_message") = "This Slack User already exists in the channel."
                    Case "not_in_channel"
                        CType(_resp, Hashtable)("error_message") = "This Slack Channel has had the application for Evrebex removed.  Please go to the integration tab in the channel in your Slack app and re-add the Evrebex Slack app."
                    Case "is_archived"
                        CType(_resp, Hashtable)("error_message") = "This Slack Channel has been archived.  You can't post a message to an archived channel."
                    Case "name_taken"
                        CType(_resp, Hashtable)("error_message") = "A channel already exists with this name.  Check your Slack app to see if it is there and archived."
                    Case Else
                        CType(_resp, Hashtable)("error_message") = "An error occurred while processing your request."
                End Select
            End If

            Return u.OverrideBlank(CType(_resp, Hashtable)("error_message"))
        End Get
    End Property

    Public ReadOnly Property ok As Boolean
        Get
            ' Uses the three-argument OverrideBlank with False, and the result is converted to
            ' Boolean on return.
            Return u.OverrideBlank(CType(_resp, Hashtable)("ok"), False, "")
        End Get
    End Property

    Public ReadOnly Property access_token As String
        Get
            Return u.OverrideBlank(CType(_resp, Hashtable)("access_token"))
        End Get
    End Property

    Public ReadOnly Property refresh_token As String
        Get
            Return u.OverrideBlank(CType(_resp, Hashtable)("refresh_token"))
        End Get
    End Property

    Public ReadOnly Property expires_in As String
        Get
            Return u.OverrideBlank(CType(_resp, Hashtable)("expires_in"))
        End Get
    End Property

    Public ReadOnly Property message As ASObject
        Get
            ' Both branches give the stored value or Nothing, so this returns the "message" entry
            ' as it is, cast to ASObject.
            Return IIf(CType(_resp, Hashtable)("message") IsNot Nothing, CType(_resp, Hashtable)("message"), Nothing)
        End Get
    End Property

    Public ReadOnly Property channel As ASObject
        Get
            Return IIf(CType(_resp, Hashtable)("channel") IsNot Nothing, CType(_resp, Hashtable)("channel"), Nothing)
        End Get
    End Property

    Public ReadOnly Property member As ASObject
        Get
            Return IIf(CType(_resp, Hashtable)("member") IsNot Nothing, CType(_resp, Hashtable)("member"), Nothing)
        End Get
    End Property

    Public ReadOnly Property members As Array
        Get
            ' If short-circuits, so toArray is late-bound on the stored object only when "members"
            ' exists. Otherwise the result is Nothing.
            Return If(CType(_resp, Hashtable)("members") IsNot Nothing, CType(_resp, Hashtable)("members").toArray, Nothing)
        End Get
    End Property

    Public ReadOnly Property channels As Array
        Get
            Return If(CType(_resp, Hashtable)("channels") IsNot Nothing, CType(_resp, Hashtable)("channels").toArray, Nothing)
        End Get
    End Property

    Public ReadOnly Property response_metadata As ASObject
        Get
            Return IIf(CType(_resp, Hashtable)("response_metadata") IsNot Nothing, CType(_resp, Hashtable)("response_metadata"), Nothing)
        End Get
    End Property

    Public ReadOnly Property current_id As String
        Get
            ' A missing "current_id" gives Nothing rather than an empty string, unlike the token
            ' properties.
            Return IIf(CType(_resp, Hashtable)("current_id") IsNot Nothing, CType(_resp, Hashtable)("current_id"), Nothing)
        End Get
    End Property

    Public Sub New(Optional ByVal resp As ASObject = Nothing)
        ' Substituting an empty ASObject lets a parameterless construction still answer hasError
        ' as False and ok without error.
        _resp = If(resp, New ASObject)
    End Sub

End Class
