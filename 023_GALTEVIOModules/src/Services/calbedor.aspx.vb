' Handles XML service requests that create or update a client or a project for the caller's
' company. Page_Load loads the request, checks the Authentication value and dispatches on Action.
' Each handler reads its fields, queues every validation error with AppendError, and runs one
' stored procedure inside a transaction only when ErrorsExist is false; it commits when the
' procedure returns a positive value. Each handler appends a return value of 1 or 0, and
' SendResponse always runs last so errors and return values reach the caller. Adding a project can
' also copy the spec sheets of an existing project, and it then logs and reschedules the project.
Option Strict On
Option Explicit On

Imports System.Web

Namespace Services
    Partial Public Class calbedor
        Inherits GALTEVIO.Framework.ServicePage

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            LoadRequest()

            ' Authentication and Action may arrive as an attribute or as a child node of the
            ' request, and both reads are handed to OverrideBlank to pick one. A failed check
            ' skips all work but still sends a response.
            If ValidateTicket(u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Authentication"), u.XMLGetNodeValue(xRequest, "Authentication", Nothing))) Then
                Try
                    ' Action is compared in lower case, so "UpdateClient" matches. An unknown
                    ' action does nothing, and the response carries no return value.
                    Select Case u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Action"), u.XMLGetNodeValue(xRequest, "Action", Nothing)).ToLower
                        Case "updateclient"
                            UpdateClient()

                        Case "updateproject"
                            UpdateProject()
                    End Select
                Catch ex As Exception
                    ' An exception becomes an ordinary error holding its message and stack trace,
                    ' so SendResponse below still runs.
                    AppendError(ex.Message & vbCrLf & ex.StackTrace, "", "", -1)
                End Try
            Else
                AppendError("Could Not Authenticate", "", "", -1)
            End If

            SendResponse()

        End Sub

        Private Sub UpdateClient()
            Dim sCompanyName As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "CompanyName", Nothing))
            ' GetActiveValue returns 0 and queues an error for any text it does not recognise,
            ' which also blocks the save.
            Dim iActive As Int16 = GetActiveValue(u.OverrideBlank(u.XMLGetNodeValue(xRequest, "Active", Nothing)))
            Dim sAddress1 As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "Address1", Nothing))
            Dim sAddress2 As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "Address2", Nothing))
            Dim sCity As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "City", Nothing))
            Dim sState As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "State", Nothing))
            Dim sPostalCode As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "PostalCode", Nothing))
            Dim sCustomerID As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ClientID", Nothing))

            If sCompanyName.Length = 0 Then AppendError("Company Name is required", "", "", -1)

            ' All checks run before this test, so the caller receives every error at once along
            ' with return value 0.
            If ErrorsExist() Then
                AppendReturnValue(CStr(0))
            Else
                moData.BeginTransaction()
                moData.RemoveParameters(False)
                moData.AddParameter("@OwnerCompanyKey", mlCompanyKey, 0, 0)
                moData.AddParameter("@CompanyName", sCompanyName, 0, 0)
                moData.AddParameter("@Active", iActive, 0, 0)
                moData.AddParameter("@Address1", sAddress1, 0, 0)
                moData.AddParameter("@Address2", sAddress2, 0, 0)
                moData.AddParameter("@City", sCity, 0, 0)
                moData.AddParameter("@State", sState, 0, 0)
                moData.AddParameter("@PostalCode", sPostalCode, 0, 0)
                moData.AddParameter("@CustomerID", sCustomerID, 0, 0)
                moData.ExecNonQuery("spCalbeDorAPIUpdateClient")

                ' Only a positive return value from the procedure counts as success; any other
                ' value rolls back.
                If moData.ReturnValue > 0 Then
                    moData.CommitTransaction()
                    AppendReturnValue(CStr(1))
                Else
                    moData.RollbackTransaction()
                    AppendError("Error adding Client", "", "", -1)
                    AppendReturnValue(CStr(0))
                End If

            End If

        End Sub

        Private Sub UpdateProject()
            Dim sProjectToCopy As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectToCopy", Nothing))
            ' CopyEstimate reuses the Active parser, so it must be 1/0, yes/no or true/false. A
            ' blank value queues "Invalid Active value" and stops the save.
            Dim iCopyEstimate As Int16 = GetActiveValue(u.OverrideBlank(u.XMLGetNodeValue(xRequest, "CopyEstimate", Nothing)))
            Dim sProjectName As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectName", Nothing))
            Dim sProjectNumber As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectNumber", Nothing))
            Dim sProjectStatus As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ProjectStatus", Nothing))
            Dim sStartDate As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "StartDate", Nothing))
            Dim sClientID As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "ClientID", Nothing))

            Dim lCopyProjectKey As Long
            Dim lClientKey As Long
            Dim lProjectKey As Long
            Dim sColor As String = ""

            If sProjectName.Length = 0 Then AppendError("Project Name is required", "", "", -1)
            If sProjectStatus.Length = 0 Then AppendError("Project Status is required", "", "", -1)
            If sStartDate.Length > 0 Then
                If IsDate(sStartDate) Then
                    ' With Sunday as the first day, Weekday gives 1 for Sunday and 7 for Saturday.
                    ' A date that falls on a Saturday returns 7 and is rejected.
                    If Weekday(CType(sStartDate, Date), FirstDayOfWeek.Sunday) = 1 Or Weekday(CType(sStartDate, Date), FirstDayOfWeek.Sunday) = 7 Then
                        AppendError("Start Date must be Monday through Friday", "", "", -1)
                    End If
                Else
                    AppendError("Start Date is not in a valid format", "", "", -1)
                End If
            Else
                AppendError("Start Date required", "", "", -1)
            End If
            If f.HasSpecialCharacters(sProjectNumber) Then AppendError("You can not use any special characters in a project number (&?,""'+)", "", "", -1)

            If Len(sProjectToCopy) > 0 Then
                ' The project to copy is first looked up among active projects. If that fails, it
                ' is looked up again with ProjectActiveStatus.All and different options, and it is
                ' an error only when both lookups return 0. A blank value leaves lCopyProjectKey
                ' at 0, which means no copy.
                lCopyProjectKey = f.ValidProject(mlCompanyKey, sProjectToCopy, mlUserKey, GALTEVIO.Framework.ProjectActiveStatus.Active, 0, 0, 0)
                If lCopyProjectKey = 0 Then
                    lCopyProjectKey = f.ValidProject(mlCompanyKey, sProjectToCopy, mlUserKey, GALTEVIO.Framework.ProjectActiveStatus.All, -1, 1, 0)
                    If lCopyProjectKey = 0 Then
                        AppendError("The project number to copy is invalid", "", "", -1)
                    End If
                End If
            End If

            ' Without a project number the client ID becomes mandatory, as the message explains.
            If sProjectNumber.Length = 0 And sClientID.Length = 0 Then
                AppendError("Client ID is required because this is the chosen project numbering style for the company.", "", "", -1)
            End If

            If sClientID.Length > 0 Then
                ' A client ID, when given, must resolve to a key; a result of 0 means it was not
                ' found.
                lClientKey = f.ValidClient(mlCompanyKey, sClientID, 1, -1)
                If lClientKey = 0 Then AppendError("Invalid Client ID", "", "", -1)
            End If

            ' sColor starts empty, and a random web color is drawn again until IsValidColor
            ' accepts it for this company.
            While Not f.IsValidColor(mlCompanyKey, sColor)
                sColor = u.RandomWebColor()
            End While

            If ErrorsExist() Then
                AppendReturnValue(CStr(0))
            Else
                moData.BeginTransaction()
                moData.RemoveParameters(False)
                moData.AddParameter("@UserKey", mlUserKey, 0, 0)
                moData.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
                moData.AddParameter("@CopyProjectKey", lCopyProjectKey, 0, 0)
                moData.AddParameter("@CopyEstimate", iCopyEstimate, 0, 0)
                moData.AddParameter("@ProjectName", sProjectName, 0, 0)
                moData.AddParameter("@ProjectNumber", DBValue(sProjectNumber), 0, 0)
                moData.AddParameter("@ProjectStatus", sProjectStatus, 0, 0)
                moData.AddParameter("@StartDate", sStartDate, 0, 0)
                moData.AddParameter("@ClientKey", lClientKey, 0, 0)
                moData.AddParameter("@ProjectColor", sColor, 0, 0)
                ' The new project key comes back through this output parameter.
                moData.AddIdentity("@ProjectKey")
                moData.ExecNonQuery("spCalbeDorAPIUpdateProject")

                If moData.ReturnValue > 0 Then
                    ' The identity is read before the commit, while this call's parameters are
                    ' still in place.
                    lProjectKey = moData.GetIdentity("@ProjectKey")
                    moData.CommitTransaction()
                    AppendReturnValue(CStr(1))
                Else
                    moData.RollbackTransaction()
                    ' Negative return codes map to messages. A code outside -1 to -3 adds no
                    ' message, leaving only return value 0.
                    Select Case moData.ReturnValue
                        Case -1
                            AppendError("Invalid Project Status", "", "", -1)
                        Case -2
                            AppendError("Error Adding Project", "", "", -1)
                        Case -3
                            AppendError("Error Updating Project", "", "", -1)
                    End Select
                    AppendReturnValue(CStr(0))
                End If

            End If

            ' These steps run after the commit and outside the transaction, so a failure in them
            ' does not undo the saved project.
            If Not ErrorsExist() Then

                ' A return value of 1 marks a newly added project, as the "Project Added" log
                ' event shows. Spec sheets are copied only in that case, and only when a source
                ' project was resolved.
                If lCopyProjectKey > 0 And moData.ReturnValue = 1 Then
                    CopySpecs("Project", lCopyProjectKey, lProjectKey)
                End If

                If moData.ReturnValue >= 0 Then
                    If moData.ReturnValue = 1 Then
                        f.LogEvent(Me.moSession, "Project", lProjectKey, "Project Added", lProjectKey, "", sProjectNumber, "", 0)
                    End If

                    ' Any non-negative result reschedules the project, whether it was added or
                    ' updated.
                    f.RescheduleProject(lProjectKey, moSession, False, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps yes/no text to 1 or 0, ignoring case: "YES" becomes "yes" and returns 1, and
        ''' "False" returns 0. Blank or other text queues "Invalid Active value" and returns 0, the
        ''' default of the unassigned function value.
        ''' </summary>
        Private Function GetActiveValue(ByVal Value As String) As Int16
            If Value.Length > 0 Then
                Value = Value.ToLower

                If Value = "1" Or Value = "yes" Or Value = "true" Then
                    GetActiveValue = 1
                ElseIf Value = "0" Or Value = "no" Or Value = "false" Then
                    GetActiveValue = 0
                Else
                    AppendError("Invalid Active value", "", "", -1)
                End If
            Else
                AppendError("Invalid Active value", "", "", -1)
            End If

        End Function

        ''' <summary>
        ''' Copies every spec sheet of the source entity to the project. The list comes from
        ''' sptSpecSheetGetList; for each sheet the custom field set is copied first, then a new
        ''' Project sheet is inserted that points at the copied set. The DataView is an in-memory
        ''' view, so reusing moData for the inserts inside the loop does not disturb the iteration.
        ''' </summary>
        Private Sub CopySpecs(ByVal Entity As String, ByVal EntityKey As Long, ByVal ProjectKey As Long)
            Dim dv As DataView
            Dim drv As DataRowView
            Dim lCustomFieldKey As Long
            Dim lNewCustomFieldKey As Long

            moData.RemoveParameters(False)
            moData.AddParameter("@Entity", SqlDbType.VarChar, 50, Entity, 0, 0)
            moData.AddParameter("@EntityKey", SqlDbType.Int, EntityKey)
            dv = moData.ExecuteDataView("sptSpecSheetGetList")

            If moData.Populated Then
                For Each drv In dv
                    lCustomFieldKey = CLng(drv("CustomFieldKey"))
                    lNewCustomFieldKey = CopyCustomFields(lCustomFieldKey, Entity)

                    ' The test checks the source key, so a sheet whose field copy failed is still
                    ' inserted, with a new custom field key of 0.
                    If lCustomFieldKey > 0 Then
                        moData.RemoveParameters(False)
                        moData.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project", 0, 0)
                        moData.AddParameter("@EntityKey", SqlDbType.Int, ProjectKey)
                        moData.AddParameter("@FieldSetKey", SqlDbType.Int, drv("FieldSetKey"))
                        moData.AddParameter("@CustomFieldKey", SqlDbType.Int, lNewCustomFieldKey)
                        moData.AddParameter("@Subject", SqlDbType.VarChar, 200, drv("Subject"), 0, 0)
                        ' Description is sent as Text, with its own length as the parameter size.
                        moData.AddParameter("@Description", SqlDbType.Text, Len(drv("Description")), drv("Description"), 0, 0)
                        moData.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
                        moData.AddIdentity("@oIdentity")
                        moData.ExecNonQuery("sptSpecSheetInsert")

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Copies one custom field set and returns the new key. It returns 0 for a non-positive key
        ''' or when the copy throws. Error HTML from the copy is kept in the session under
        ''' "CopySpecsError" plus the entity, e.g. "CopySpecsErrorProject", and saved at once; the
        ''' copy's key is still returned.
        ''' </summary>
        Private Function CopyCustomFields(ByVal lCustomFieldKey As Long, ByVal sEntity As String) As Long
            Dim oCopyCF As New GALTEVIO.Framework.Controls.CustomFields
            Dim sErrors As String
            Dim sErrKey As String

            If lCustomFieldKey > 0 Then
                Try
                    oCopyCF.Session = Me.moSession
                    CopyCustomFields = oCopyCF.Copy(lCustomFieldKey)
                    sErrors = oCopyCF.ErrorGetHTML
                    If Len(sErrors) > 0 Then
                        sErrKey = "CopySpecsError" & sEntity
                        moSession.SetValue(sErrKey, sErrors, False)
                        moSession.Save()
                    End If

                Catch ex As Exception
                    CopyCustomFields = 0
                End Try

            Else
                CopyCustomFields = 0
            End If
        End Function


    End Class
End Namespace
