Namespace Global.GALTEVIO.Framework.Controls
''' <summary>
''' The row of form buttons at the top (ctlFormButtons) and bottom (ctlFormButtons2) of an edit page.
''' Each button posts its value as CommandButton, which Page.GetButton reads back; a button with a
''' script runs it instead. StatusMsg is shown beside the buttons.
''' </summary>
Public Class FormButtons
    Inherits System.Web.UI.Control

    Public Class ButtonSettings
        Public Value As String
        Public Name As String = "CommandButton"
        Public Type As String = "Submit"
        Public OnClick As String = ""
    End Class

    Private moButtons As New ArrayList
    Private msStatusMsg As String = ""

    Public Property Buttons() As ArrayList
        Get
            Return moButtons
        End Get
        Set(ByVal Value As ArrayList)
            moButtons = Value
        End Set
    End Property

    Public Property StatusMsg() As String
        Get
            Return msStatusMsg
        End Get
        Set(ByVal Value As String)
            msStatusMsg = Value
        End Set
    End Property

    Public Sub AddButton(ByVal Value As String)
        AddButton(Value, "CommandButton", "Submit", "")
    End Sub

    Public Sub AddButton(ByVal Value As String, ByVal OnClick As String)
        AddButton(Value, "CommandButton", "Button", OnClick)
    End Sub

    Public Sub AddButton(ByVal Value As String, ByVal Name As String, ByVal Type As String, ByVal OnClick As String)
        Dim bs As New ButtonSettings
        bs.Value = Value
        bs.Name = Name
        bs.Type = Type
        bs.OnClick = OnClick
        moButtons.Add(bs)
    End Sub

    ''' <summary>Save, and for a saved record Delete; New unless ShowNew is False.</summary>
    Public Sub AddStandardButtons(ByVal AddMode As Boolean, Optional ByVal ShowNew As Boolean = True)
        AddButton("Save")
        If Not AddMode Then AddButton("Delete", "CommandButton", "Button", "SubmitDelete();")
        If ShowNew Then AddButton("New")
    End Sub

    ''' <summary>A locked record can't be saved or deleted: only New is offered.</summary>
    Public Sub AddLockedButtons()
        AddButton("New")
    End Sub

    Public Sub Added()
        msStatusMsg = "Record added."
    End Sub

    Public Sub Updated()
        msStatusMsg = "Record updated."
    End Sub

    Protected Overrides Sub Render(ByVal oTextWriter As System.Web.UI.HtmlTextWriter)
        With oTextWriter
            .Write("<table border=0 cellpadding=2 cellspacing=0><tr>")
            For Each bs As ButtonSettings In moButtons
                .Write("<td><input type=""" & bs.Type.ToLower() & """ class=""button"" name=""" & bs.Name & """ value=""" & System.Web.HttpUtility.HtmlAttributeEncode(bs.Value) & """")
                If bs.OnClick.Length > 0 Then .Write(" onclick=""" & System.Web.HttpUtility.HtmlAttributeEncode(bs.OnClick) & """")
                .Write("></td>")
            Next
            If msStatusMsg.Length > 0 Then .Write("<td class=""StatusMsg"">" & msStatusMsg & "</td>")
            .Write("</tr></table>")
        End With
    End Sub

End Class
End Namespace
