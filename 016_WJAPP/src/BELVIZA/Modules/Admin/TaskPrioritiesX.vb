' Maintains the company's task priority list. It loads the list, saves edited lines through
' updateDM with one routine for both handler slots, deletes lines, and reorders entries by drag.
' The update and reorder methods require the adminsetup_globaloptionslists right once initRequest
' succeeds, while the list load checks only initRequest. The class does not implement IValidation,
' so it does no import validation.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Public Class TaskPrioritiesX
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Function loadPriorities(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Me.addTable(d.ExecuteDataTable("sptTaskPriorityGetList"), "list")

        Return Me.setResponse()
    End Function

    Function update(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then
            Return response
        End If
        If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

        Dim uReports As New DataManager(parms.Item("lines"))

        ' The lines are wrapped in a DataManager before updateDM, and the returned key map goes
        ' back under keyMap.
        response.Item("keyMap") = updateDM(uReports, "lines", "TaskPriorityKey", AddressOf updatePriorityLine, AddressOf updatePriorityLine, AddressOf deletePriorityLine, True)

        Return Me.setResponse()
    End Function

    Private Function updatePriorityLine(ByVal item As ASObject) As Long
        Dim itemKey As Long = OverrideBlank(item.Item("TaskPriorityKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@TaskPriorityKey", itemKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@PriorityName", DBValue(item.Item("PriorityName")))
        d.AddParameter("@Active", OverrideBlank(item.Item("Active"), 0))
        d.AddParameter("@DisplayOrder", OverrideBlank(item.Item("DisplayOrder"), 0))
        d.AddParameter("@IsDefault", OverrideBlank(item.Item("IsDefault"), 0))
        d.ExecNonQuery("sptTaskPriorityUpdate")

        ' A failure keeps and returns the incoming key, with error -1 tagged adminTaskPriorities.
        ' A success replaces the key with the procedure's value; for example, key 0 in and 8 back
        ' returns 8. The key is also copied into response and data.
        If d.ReturnValue < 0 Then
            appendError("-1", "row", OverrideBlank(item.Item("TaskPriorityKey"), 0), "adminTaskPriorities")
        Else
            itemKey = d.ReturnValue
        End If

        response.Item("TaskPriorityKey") = itemKey
        data.Item("TaskPriorityKey") = itemKey
        Return itemKey
    End Function

    Public Sub deletePriorityLine(ByVal item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@TaskPriorityKey", item.Item("TaskPriorityKey"))
        d.ExecNonQuery("sptTaskPriorityDelete")

        ' Any negative result is reported as the fixed code -2 for that row.
        If d.ReturnValue < 0 Then
            appendError("-2", "row", OverrideBlank(item.Item("TaskPriorityKey"), 0), "adminTaskPriorities")
        End If
    End Sub

    Function updateDisplayOrder(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then
            Return response
        End If
        If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@InsertedKey", parms.Item("dragKey"))
        ' The raw drag values are sent, and the procedure's result table is returned under list,
        ' the same name loadPriorities uses.
        d.AddParameter("@InsertedDisplayOrder", parms.Item("displayOrder"))
        Me.addTable(d.ExecuteDataTable("sptTaskPriorityUpdateDisplayOrder"), "list")

        Return Me.setResponse()
    End Function

End Class
End Namespace
