' Base user control for a dashboard module. It holds the module's key, display status, theme and
' settings, saves minimize, maximize and close clicks through DashConfig, and sets up the
' title-bar buttons at PreRender. Each click handler stores the new status for the session user,
' updates DisplayStatus, then calls the overridable SetLayout, which is empty here and is where a
' derived part redraws itself. The three time-zone helpers share a table of Win32TimeZone objects
' keyed by index, cached in application state.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Collections

Imports GALTEVIO.Framework
Imports System.Web.UI.HtmlControls

Namespace CommonPages
    Public Class DashPart
        Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

        Protected WithEvents Minimize As System.Web.UI.WebControls.ImageButton
        Protected WithEvents Maximize As System.Web.UI.WebControls.ImageButton
        Protected WithEvents Close As System.Web.UI.WebControls.ImageButton
        Protected trExpanded As System.Web.UI.HtmlControls.HtmlTableRow
        Protected pnlDashPart As System.Web.UI.WebControls.Panel

#End Region

        ''' <summary>
        ''' The click handlers read s.UserKey, so s has to be assigned before any button postback is
        ''' handled.
        ''' </summary>
        Public s As DBSession
        Public d As New DAL
        Public f As New Functions
        ''' <summary>
        ''' While this stays True, PreRender skips the block that sets button visibility and only
        ''' assigns the image URLs.
        ''' </summary>
        Public HideControls As Boolean = True

        Public bIsEditMode As Boolean = False
        Public mlTheme As Long = 0
        Public DisplayStatus As DisplayStatus = DisplayStatus.maximized
        Public UserSettings As String = "<settings></settings>"
        Public DashboardModuleKey As Long = 0
        Protected GraphLink As String
      Public Parameters As New System.Collections.Hashtable
        ''' <summary>
        ''' Disposes the DAL when the control unloads, so d cannot be used after this point.
        ''' </summary>
        Protected Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload

            d.Dispose()
            d = Nothing

            f = Nothing

        End Sub

        Protected Sub Minimize_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Minimize.Click
            ' Each click creates its own DashConfig, and the Finally disposes it even if the
            ' update throws. If the update throws, DisplayStatus and the layout are left
            ' unchanged.
            Dim oDash As New DashConfig
            Try
                oDash.UpdateDisplaySetting(DashboardModuleKey, s.UserKey, DisplayStatus.minimized)
            Finally
                oDash.CleanUp()
            End Try
            oDash = Nothing
            DisplayStatus = DisplayStatus.minimized

            ' Runs after the field is changed, so a derived layout reflects the status that was
            ' just saved.
            SetLayout()

        End Sub

        Protected Sub Maximize_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Maximize.Click
            Dim oDash As New DashConfig
            Try
                oDash.UpdateDisplaySetting(DashboardModuleKey, s.UserKey, DisplayStatus.maximized)
            Finally
                oDash.CleanUp()
            End Try
            oDash = Nothing
            DisplayStatus = DisplayStatus.maximized

            SetLayout()
        End Sub

        Protected Sub Close_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Close.Click
            Dim oDash As New DashConfig
            Try
                oDash.UpdateDisplaySetting(DashboardModuleKey, s.UserKey, DisplayStatus.closed)
            Finally
                oDash.CleanUp()
            End Try
            oDash = Nothing
            DisplayStatus = DisplayStatus.closed

            SetLayout()
        End Sub

        Protected Overridable Sub SetLayout()

        End Sub
        Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            '========================================
            'determine which buttons will be displayed
            Maximize.ImageUrl = "../../images/" & mlTheme & "/icon_max.gif"
            ' Button images come from one folder per theme number; for example, mlTheme 2 gives
            ' ../../images/2/icon_min.gif.
            Minimize.ImageUrl = "../../images/" & mlTheme & "/icon_min.gif"
            Close.ImageUrl = "../../images/" & mlTheme & "/icon_close.gif"

            If Not HideControls Then
                ' Only the button that changes the current state is shown. A closed status, or any
                ' other status, falls to the Else branch and offers Maximize.
                Select Case DisplayStatus

                    Case DisplayStatus.maximized
                        Maximize.Visible = False
                        Minimize.Visible = True
                    Case DisplayStatus.minimized
                        Maximize.Visible = True
                        Minimize.Visible = False
                    Case Else
                        Maximize.Visible = True
                        Minimize.Visible = False
                End Select
                Close.Visible = True
            End If
        End Sub

        Public Function ToLocalTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
            '-------------------------------------------------------------
      Dim aTimeZones() As Win32TimeZone
      ' This empty table is replaced by the cached one whenever application state already holds
      ' it.
      Dim htTimeZones As New Hashtable
      Dim oTimeZone As Win32TimeZone

            ' The first call builds the index-to-zone table and stores it for the whole
            ' application. If two zones share an index, the first one seen is kept.
            If Application("TimeZones") Is Nothing Then
                aTimeZones = TimeZones.GetTimeZones
                For Each oTimeZone In aTimeZones
          If Not htTimeZones.ContainsKey(oTimeZone.Index) Then
            htTimeZones.Add(oTimeZone.Index, oTimeZone)
          End If
                Next
                Application("TimeZones") = htTimeZones
            Else
                htTimeZones = Application.Item("TimeZones")
            End If
            ' An index that is not in the table returns the input time unchanged instead of
            ' raising an error.
            If htTimeZones.ContainsKey(TimeZoneIndex) Then
                oTimeZone = CType(htTimeZones.Item(TimeZoneIndex), Win32TimeZone)

            Else
                Return dteTime
            End If
            ToLocalTime = oTimeZone.ToLocalTime(dteTime)
            oTimeZone = Nothing

        End Function

        Public Function ToUTCTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
            '-------------------------------------------------------------
            Dim aTimeZones() As Win32TimeZone
            Dim htTimeZones As New Hashtable
            Dim oTimeZone As Win32TimeZone

            If Application("TimeZones") Is Nothing Then
                aTimeZones = TimeZones.GetTimeZones
                For Each oTimeZone In aTimeZones
                    If Not htTimeZones.ContainsKey(oTimeZone.Index) Then
                        htTimeZones.Add(oTimeZone.Index, oTimeZone)
                    End If
                Next
                Application("TimeZones") = htTimeZones
            Else
                htTimeZones = Application.Item("TimeZones")
            End If
            If htTimeZones.ContainsKey(TimeZoneIndex) Then
                oTimeZone = CType(htTimeZones.Item(TimeZoneIndex), Win32TimeZone)

            Else
                Return dteTime
            End If
            ' The daylight-saving flag is worked out from dteTime itself, the local time being
            ' converted.
            ToUTCTime = oTimeZone.ToUniversalTime(dteTime, oTimeZone.IsDaylightSavingTime(dteTime))
            oTimeZone = Nothing

        End Function

        Public Function TimeZoneName(ByVal TimeZoneIndex As Integer) As String
            '-------------------------------------------------------------
            Dim aTimeZones() As Win32TimeZone
            Dim htTimeZones As New Hashtable
            Dim oTimeZone As Win32TimeZone

            If Application("TimeZones") Is Nothing Then
                aTimeZones = TimeZones.GetTimeZones
                For Each oTimeZone In aTimeZones
                    If Not htTimeZones.ContainsKey(oTimeZone.Index) Then
                        htTimeZones.Add(oTimeZone.Index, oTimeZone)
                    End If
                Next
                Application("TimeZones") = htTimeZones
            Else
                htTimeZones = Application.Item("TimeZones")
            End If
            If htTimeZones.ContainsKey(TimeZoneIndex) Then
                oTimeZone = CType(htTimeZones.Item(TimeZoneIndex), Win32TimeZone)

            Else
                ' An unknown index gives the placeholder "???" instead of a zone name.
                Return "???"
            End If
            ' The name is chosen for the current server time (Now), not for any date the caller
            ' supplies.
            TimeZoneName = oTimeZone.GetNameLocalTime(Now)

        End Function

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            ' With view state off, public fields such as DisplayStatus return to their initial
            ' values on each request unless they are assigned again.
            EnableViewState = False
        End Sub

    End Class
End Namespace
