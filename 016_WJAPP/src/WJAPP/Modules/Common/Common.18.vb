' Serves remote requests that switch labs on or off for a company, store or clear a user's menu
' text, list licensed labs with each lab's activation state, and report the installed .NET
' Framework 4.x version from the registry. Each request handler first passes through initRequest
' and returns the shared response early when that fails. The handlers then clear the shared
' parameter list on d before each database call, because d is reused between calls. The version
' lookup builds its text in the versionString field.
Imports System.Data
Imports Microsoft.Win32
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.cs
Imports MELVOTRO.IO
Imports MELVOTRO.Utils
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Common
Partial Public Class Common
  Inherits GALTEVIO.Framework.RemoteObjectHandler

  ''' <summary>
  ''' Numbering starts at 1, and each later member counts up from it, so Approved is 4 and Cancelled
  ''' is 5.
  ''' </summary>
  Public Enum entityStatus As Integer
    NotSentForApproval = 1
    SentForApproval
    Rejected
    Approved
    Cancelled
  End Enum

#Region "Lab"
  ''' <summary>
  ''' Any action other than labon or laboff skips the update, but the company's lab list is still
  ''' returned.
  ''' </summary>
  Public Function setLab(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Select Case parms("action")
      Case "labon"
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@LabKey", parms("LabKey"), 0, 0)
        d.AddParameter("@HasLab", 1L, 0, 0)
        d.ExecNonQuery("sptLabUpdate")
      Case "laboff"
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@LabKey", parms("LabKey"), 0, 0)
        d.AddParameter("@HasLab", 0L, 0, 0)
        d.ExecNonQuery("sptLabUpdate")
    End Select

    ' This runs after every action, so the caller always gets the lab list as it stands after the
    ' change.
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    addTable(d.ExecuteDataTable("sptLabGetCompanyActivateList"), "labs", "")
    setEndTime()

    ' Return the result.
    Return response
  End Function

#End Region

#Region "UserMenu"
  ''' <summary>
  ''' The menu text is placed inside a quoted SQL literal, and the row is chosen by the current
  ''' user's key.
  ''' </summary>
  Public Function saveUserMenu(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim sql As String
    sql = "Update tUser Set UserDesktopImage = '"
    ' Single quotes are doubled so the text stays inside the literal, for example a'b becomes
    ' a''b.
    sql &= u.Replace(parms("userMenu"), "'", "''") & "' "
    sql &= "Where UserKey = " & userKey

    d.RemoveParameters(False)
    d.ExecNonQuery(CommandType.Text, sql, True)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Sets UserDesktopImage to NULL for the current user, so no menu is stored for that user
  ''' afterwards.
  ''' </summary>
  Public Function deleteUserMenu(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim sql As String
    sql = "Update tUser Set UserDesktopImage = NULL "
    sql &= "Where UserKey = " & userKey

    d.RemoveParameters(False)
    d.ExecNonQuery(CommandType.Text, sql, True)

    Return setResponse()
  End Function
#End Region

#Region "Personal Labs"
  ''' <summary>
  ''' A lab activated for the company takes precedence, and the user's own setting is read only when
  ''' the company flag is off.
  ''' </summary>
  Function loadPersonalLabs(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim user As New GALTEVIO.Framework.AppSession(userKey)

    'get the list of the labs that have been licensed for the company
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    Dim dt As DataTable = d.ExecuteDataTable("sptLabGetCompanyList")

    ' When the query returns no rows, the loop is skipped and the table is added as it came back.
    If d.Populated Then

      For Each row In dt.Rows

        If row("HasLab") = 1 Then 'if lab is marked as active, then set it as selectable
          row("selected") = 1
          row("Activated") = "Activated For Company"
        Else
          ' Reads the per-user value named LAB_ plus the lab's ID, with 0 as the default, so a
          ' missing setting counts as not activated.
          If user.getValueN("LAB_" & row("LabID"), 0, 0) = 1 Then
            row("selected") = 1
            row("UserHasLab") = 1
            row("Activated") = "Activated For User"
          Else
            row("Activated") = "Not Activated"
          End If
        End If
      Next

    End If

    addTable(dt, "Labs", "")
    data("test") = hasLab("LAB_templates")

    Return setResponse()

  End Function
#End Region

#Region ".NET Version"
  ''' <summary>
  ''' Any exception during the registry read replaces versionString with a fixed message, so the
  ''' caller always receives a version entry.
  ''' </summary>
  Public Function versionCheck() As ASObject
    Dim ret As New ASObject
    Try
      Get45PlusFromRegistry()
    Catch ex As Exception
      versionString = "Unable to retrieve .net version"
    End Try
    ret("version") = versionString
    Return ret
  End Function

  ''' <summary>
  ''' Blank input adds nothing, and the text is appended to versionString rather than replacing it.
  ''' </summary>
  Private Sub WriteVersion(version As String, Optional spLevel As String = "")
    version = version.Trim
    If String.IsNullOrEmpty(version) Then Exit Sub

    Dim sp = ""
    If Not String.IsNullOrEmpty(spLevel) Then
      sp = " Service Pack " & spLevel
    End If

    versionString &= String.Format("{0}{1}", version, sp)

  End Sub

  ''' <summary>
  ''' The Version value is preferred, and Release is mapped only when Version is absent. If the key
  ''' is missing, versionString is left unchanged.
  ''' </summary>
  Private Sub Get45PlusFromRegistry()

    Using ndpKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")

      If ndpKey Is Nothing Then Return

      If (Not ndpKey.GetValue("Version") Is Nothing) Then
        WriteVersion(ndpKey.GetValue("Version").ToString, "")
      ElseIf (Not ndpKey Is Nothing) AndAlso (Not ndpKey.GetValue("Release") Is Nothing) Then
        WriteVersion(CheckFor45PlusVersion(CInt(ndpKey.GetValue("Release"))), "")
      End If

    End Using

  End Sub

  ''' <summary>
  ''' The thresholds are checked from highest to lowest, so the first match wins; for example,
  ''' 461310 fails the 461808 test, passes 461308 and returns 4.7.1.
  ''' </summary>
  Private Function CheckFor45PlusVersion(releaseKey As Integer) As String

    If releaseKey >= 528040 Then
      Return "4.8"
    ElseIf releaseKey >= 461808 Then
      Return "4.7.2"
    ElseIf releaseKey >= 461308 Then
      Return "4.7.1"
    ElseIf releaseKey >= 460798 Then
      Return "4.7"
    ElseIf releaseKey >= 394802 Then
      Return "4.6.2"
    ElseIf releaseKey >= 394254 Then
      Return "4.6.1"
    ElseIf releaseKey >= 393295 Then
      Return "4.6"
    ElseIf releaseKey >= 379893 Then
      Return "4.5.2"
    ElseIf releaseKey >= 378675 Then
      Return "4.5.1"
    ElseIf releaseKey >= 378389 Then
      Return "4.5"
    End If

    ' This code should never execute. A non-null release key should mean
    ' that 4.5 or later is installed.
    Return ""

  End Function
#End Region

End Class
End Namespace
