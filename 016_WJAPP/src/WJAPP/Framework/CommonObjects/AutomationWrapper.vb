' Passes automation events on to Automation.handleEvent, creating a new Automation object for each
' event. fireAutomationEvent builds its event data from original, new and extra data using
' createAutomationEventData. The list form instead expects each ASObject to already carry scope,
' trigger, triggeringEntityKey and eventData.
Imports MELVOTRO.framework.commonObjects
Namespace WJAPP.Framework.CommonObjects
Public Class AutomationWrapper

    Public Sub fireAutomationEventsFromList(ByVal automationList As ArrayList)
        ' A Nothing list fires nothing, and list items are handled in order.
        If automationList IsNot Nothing Then
            For Each automationEvent As com.TheSilentGroup.Fluorine.ASObject In automationList
                Me.fireAutomation(automationEvent("scope"), automationEvent("trigger"), automationEvent("triggeringEntityKey"), automationEvent("eventData"))
            Next
        End If
    End Sub

    Public Sub fireAutomationEvent(ByVal scope As String, ByVal trigger As String, ByVal triggeringEntityKey As Long, Optional ByVal originalData As String = "", Optional ByVal newData As String = "", Optional ByVal otherData As com.TheSilentGroup.Fluorine.ASObject = Nothing)
        Dim U As New GALTEVIO.Framework.Utilities
        Me.fireAutomation(scope, trigger, triggeringEntityKey, U.createAutomationEventData(originalData, newData, otherData))
    End Sub

    Private Sub fireAutomation(ByVal scope As String, ByVal trigger As String, ByVal triggeringEntityKey As Long, ByVal eventData As com.TheSilentGroup.Fluorine.ASObject)
        Dim Automation As New Automation
        Automation.handleEvent(scope, trigger, triggeringEntityKey, eventData)
    End Sub
End Class
End Namespace
