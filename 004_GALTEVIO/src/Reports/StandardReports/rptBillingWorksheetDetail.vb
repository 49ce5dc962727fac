' Formats each detail row of a billing worksheet report. For every row, it shows the editor's
' uppercase initials. If the row's billing action is "Transfer", it adds a line naming the target
' project and task, which it reads from the database. One DAL instance, held in a field, is reused
' for every row's query. Setting mbToBillOnly before the report starts hides the group header.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

''' <summary>
''' Summary description for rptBillingWorksheetDetail.
''' </summary>
Partial Public Class rptBillingWorksheetDetail
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Dim d As GALTEVIO.Framework.DAL = New GALTEVIO.Framework.DAL
    ''' <summary>
    ''' This is read only in ReportStart, so it must be set before the report runs.
    ''' </summary>
    Public mbToBillOnly As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtComments':{},'txtGross':{},'txtItem':{},'txtDate':{},'TextBox1':{},'txtTask':{},'txtTranType':{},'txtDescription':{},'txtQty':{},'txtTotalGross':{},'txtTotalNet':{},'txtNet':{},'TextBox2':{},'txtEdited':{}}")
    End Sub

#Region "Event Handlers"
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sFirstName As String
        Dim sMiddleName As String
        Dim sLastName As String
        Dim sInitials As String

        ' Null names become empty strings, so a missing part simply drops out of the initials.
        sFirstName = m.OverrideNull(Me.Fields("FirstName").Value, "")
        sMiddleName = m.OverrideNull(Me.Fields("MiddleName").Value, "")
        sLastName = m.OverrideNull(Me.Fields("LastName").Value, "")

        If sFirstName.Length > 0 Then sFirstName = sFirstName.Substring(0, 1)
        If sMiddleName.Length > 0 Then sMiddleName = sMiddleName.Substring(0, 1)
        If sLastName.Length > 0 Then sLastName = sLastName.Substring(0, 1)

        ' For example, "john", no middle name and "smith" give "JS".
        sInitials = UCase(sFirstName + sMiddleName + sLastName)
        txtEdited.Text = sInitials

        'if the transaction is a transfer, populate the comments field with transfer project/task, if the comments field is blank
        If m.OverrideNull(Me.Fields("BillingActionDesc").Value, "") = "Transfer" Then
            ' If the comments are blank, they get only the transfer text; otherwise the transfer
            ' text is appended on a new line.
            If m.OverrideNull(txtComments.Value, "") = "" Then
                txtComments.Text = GetTransferString()
            Else
                txtComments.Text = txtComments.Value + vbCrLf + GetTransferString()
            End If
        End If


    End Sub

    Private Function GetTransferString() As String
        Dim sSql As String
        Dim lngBillingDetailKey As Long
        Dim sProjectNumber As String = ""
        Dim sProjectName As String = ""
        Dim sTaskID As String = ""
        Dim sTaskName As String = ""
        Dim drTransfer As DataRow
        Dim sTransferString As String = ""

        ' A null key becomes 0.
        lngBillingDetailKey = m.OverrideNull(Me.Fields("BillingDetailKey").Value, 0L)

        sSql = "SELECT p.ProjectNumber, p.ProjectName "
        sSql += " ,t.TaskID, t.TaskName "
        sSql += " FROM tBillingDetail bd (NOLOCK) "
        ' The outer joins keep the billing row even when it has no transfer project or task. The
        ' missing columns then become empty strings in the text.
        sSql += " LEFT OUTER JOIN tProject p (NOLOCK) ON bd.TransferProjectKey = p.ProjectKey "
        sSql += " LEFT OUTER JOIN tTask t (NOLOCK) ON bd.TransferTaskKey = t.TaskKey "
        sSql += " WHERE bd.BillingDetailKey = " & lngBillingDetailKey
        ' The same DAL object is reused for each row's query.
        d.RemoveParameters(False)
        drTransfer = d.ExecuteDataRow(CommandType.Text, sSql)

        ' When no row comes back, an empty string is returned.
        If Not (drTransfer Is Nothing) Then
            sProjectNumber = m.OverrideNull(drTransfer.Item("ProjectNumber"), "")
            sProjectName = m.OverrideNull(drTransfer.Item("ProjectName"), "")
            sTaskID = m.OverrideNull(drTransfer.Item("TaskID"), "")
            sTaskName = m.OverrideNull(drTransfer.Item("TaskName"), "")
            ' For example: "Transferred to project 100 Alpha, task 2 Design".
            sTransferString = "Transferred to project " & sProjectNumber & " " & sProjectName & ", task " & sTaskID & " " & sTaskName
        End If

        Return sTransferString

    End Function

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

    End Sub
#End Region

#Region "Event Handlers"
    Private Sub rptBillingWorksheetDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' When this is set, the group header is hidden for the whole run.
        If mbToBillOnly Then
            Me.GroupHeader1.Visible = False
        End If
    End Sub

#End Region

End Class

End Namespace
