Imports System.Web.UI

Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Themes.DEFAULT
Imports GALTEVIO.Modules.Common
Imports WJLib
Imports GALTEVIO.Framework
Imports GALTEVIO.GlobalData
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.DataCatalog
Imports GALTEVIO.Tasks

Namespace Project
Partial Class setup_chargecodes
    Inherits GALTEVIO.Framework.Page

    '-------------------------------------------------------
    ' Modification history:
    '
    ' Date		Reason
    ' 12/04/07  Created
    ' 08/09/12  Project Task External Validation
    ' 11/20/14  Added CB Code Validation
    '-------------------------------------------------------
    Protected mlCBCodePercentKey As Long
    Protected mlCBCodeKey As Long
    Protected msEntity As String
    Protected mlEntityKey As Long
    Protected mdPercentage As Double
    Protected msCBCode As String
    Protected msProjectNumber As String
    Protected msTaskNumber As String

    Protected msValidateProjectTaskURL As String = ""
    Protected msExpenditureType As String = ""
    Protected msPersonNumber As String = ""
    Protected msNonLaborResource As String = ""
    ''' <summary>
    ''' This is held as a string so a missing form date can fall back to today, for example
    ''' "3/5/2024".
    ''' </summary>
    Protected mdteEIDate As String = Now.ToShortDateString

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '----------------------------------------------------------
        ' Purpose: Runs when the page is initialized
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        '----------------------------------------------------------
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '----------------------------------------------------------
        ' Purpose: Runs when the page loads
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        '----------------------------------------------------------

        UsingCalendar = True

        InitPage("prjInfo")

        ' Get the custom labels for the Project Level
        LoadProject()
        With ctlFormTabs
            .CCSection = CCSection.Project
            .Theme = mlTheme
            .ShowProjectLookup = True
        End With

        ' This must run before the postback handling below, because ValidateForm passes these
        ' fields to the external service.
        GetValidateProjectTaskParms()


        ' When sorting columns etc. we store off the query string parameters here
        msListingPage = u.BuildLink("setup_chargecodes.aspx", "ProjectKey=" & glProjectKey, False)

        ' Update and Delete use this query-string key, because ReadForm does not read back the
        ' hidden CBCodePercentKey field. A missing or blank key gives 0, which means add mode.
        mlCBCodePercentKey = u.OverrideBlank(QS("CBCodePercentKey", False), 0L, "")
        If mlCBCodePercentKey <> 0 AndAlso Not IsProjectRecord() Then mlCBCodePercentKey = 0

        If IsPostBack = False Then
            '-----------------------------------------------------------------------------------
            'INITIAL PAGE LOAD ROUTINES (NOT A POSTBACK)
            '-----------------------------------------------------------------------------------

            ' If no key is present, or the record cannot be found, go in to add mode
            If mlCBCodePercentKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If

        Else
            '-----------------------------------------------------------------------------------
            'POSTBACK ROUTINES (Add, Cancel, or Delete)
            '-----------------------------------------------------------------------------------
            If glProjectKey = 0 Then
                ' With no resolved project, the rest of the load is skipped: no command handling,
                ' no grid, no buttons and no hidden fields.
                Exit Sub
            End If

            ' Populate class vars from the form controls
            ReadForm()

            ' Determine which mode the page is in and respond appropriately
            Select Case msCommandButton

                Case "Save"
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
                    ' After a successful save the form is reset for the next entry. This
                    ' overwrites the values that Insert or Update just reloaded through GetData.
                    If u.ErrorCount = 0 Then
                        ClearForm()
                        mbAddMode = True
                    End If

                Case "New"
                    ClearForm()
                    mbAddMode = True

                Case "Cancel"
                    Cancel()

                Case "Delete"
                    Delete()

                ' An unrecognised button clears the inputs but keeps the add mode that ReadForm
                ' read.
                Case Else
                    ClearForm()

            End Select

        End If

        ' Populate the listing data grid
        GetList()


        With ctlFormButtons
            .AddStandardButtons(mbAddMode, False)
        End With

        AddSecondButton()

        ' These hidden fields are posted back and read by ReadForm. AddMode is how the page
        ' remembers insert versus update between requests.
        AddField("AddMode", CStr(mbAddMode))
        AddField("CBCodePercentKey", CStr(mlCBCodePercentKey))
        AddField("CBCode", msCBCode)

    End Sub

    Private Function IsProjectRecord() As Boolean
        With d
            .RemoveParameters(False)
            .AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey, 0, 0)
            row = .ExecuteDataRow("sptCBCodePercentGet")
            If Not d.Populated Then Return False
            Return CStr(u.OverrideNull(row("Entity"), "")) = "tProject" AndAlso CLng(u.OverrideNull(row("EntityKey"), 0L)) = glProjectKey
        End With
    End Function

    Private Sub GetList()
        '----------------------------------------------------------
        ' Purpose: Populates the listing data grid
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------
        With d
            ' d is shared by every call on the page, so earlier parameters are cleared first.
            .RemoveParameters(False)
            .AddParameter("@Entity", "tProject", 0, 0)
            .AddParameter("@EntityKey", glProjectKey, 0, 0)
            PageList.DataSource = .ExecuteDataView("sptCBCodePercentGetList")
            PageList.Theme = mlTheme
            PageList.DataBind()
        End With

    End Sub

    Private Sub ClearForm()
        '----------------------------------------------------------
        ' Purpose: Set default values for form input fields
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------

        mlCBCodePercentKey = 0
        msCBCode = ""
        ' The entity name matches the one GetList filters on, so saved rows appear in the grid.
        msEntity = "tProject"
        mlEntityKey = 0
        mdPercentage = 0
        msProjectNumber = ""
        msTaskNumber = ""

    End Sub

    Private Sub ReadForm()
        '----------------------------------------------------------
        ' Purpose: Populate class vars from http form controls
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------

        'Determine the command button from the name, NOTE: Required when multiple cmd buttons are used in a FORM
        GetButton("Save", "CommandButton")

        ' A blank AddMode field counts as edit mode.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        ' This value is replaced in ValidateForm by the key that sptCBCodeValidate returns, before
        ' Insert or Update use it.
        mlCBCodeKey = u.OverrideBlank(Request.Form("CBCodeKey"), 0L, "")
        msEntity = "tProject"
        ' The entity always comes from the page's current project, never from the form.
        mlEntityKey = glProjectKey
        ' A blank or unparsable percentage becomes 0.0, which ValidateForm then rejects because it
        ' is not greater than 0.
        mdPercentage = u.OverrideBlank(Request.Form("Percentage"), 0.0, "The percentage is not a valid number format", ReturnTypes.eNumber)
        msCBCode = Trim(u.OverrideBlank(Request.Form("CBCode"), ""))
        msProjectNumber = Trim(u.OverrideBlank(Request.Form("ProjectNumber"), ""))
        msTaskNumber = Trim(u.OverrideBlank(Request.Form("TaskNumber"), ""))

        ' A blank or unparsable date is replaced with today in ValidateForm, so CDate there never
        ' sees an invalid value.
        mdteEIDate = u.ToSystemDate(Request.Form("EIDate"), "", -1)

    End Sub

    ''' <summary>
    ''' Collects every error in u rather than stopping at the first one. The only exception is a
    ''' failed external check, which returns before the database lookup.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        '----------------------------------------------------------
        ' Purpose: Validates required form input controls
        ' Preconditions:	ReadForm has been run and MUST be called prior to this function
        '
        ' Inputs:	None
        ' Returns: 	True if data is valid, false otherwise
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------
        If mdPercentage <= 0 Then
            u.ErrorAdd("The Percentage allocated to the charge code must be greater than 0")
        End If


        u.Required(msProjectNumber, "A Project Number is required")
        u.Required(msTaskNumber, "A Task  Number is required")

        If Len(mdteEIDate) = 0 Then mdteEIDate = Now.ToShortDateString
        If Not IsDate(mdteEIDate) Then mdteEIDate = Now.ToShortDateString
        Dim dtEIDate As Date = CDate(mdteEIDate)

        ' The service is always called with task ID 0 and an empty WoNo. The expenditure type is
        ' the project-type prefix and the non-labor resource is the project-type name.
        If ValidateProjectTaskExternal(msValidateProjectTaskURL,
                    msProjectNumber,
                    msTaskNumber,
                    0,
                    "",
                    msExpenditureType,
                    dtEIDate,
                    msPersonNumber,
                    msNonLaborResource) Then
            ' This key comes from the stored procedure's return value and is 0 when the call
            ' records an error.
            mlCBCodeKey = ValidateProjectTask(msProjectNumber, msTaskNumber)
            If mlCBCodeKey = 0 Then
                u.ErrorAdd("The Project/Task numbers do not match an active charge code")
            End If
        Else
            ' Errors for percentage and required fields were already added, so the user sees them
            ' together with the service error.
            Return False
        End If


        ' Earlier percentage or required-field errors still fail validation even when both
        ' project/task checks pass.
        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub GetValidateProjectTaskParms()
        '----------------------------------------------------------
        ' Purpose: Get Parameters for validating Project/Task
        ' Preconditions:	None
        '
        ' Inputs:	None
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 08/09/12  Project Task External Validation
        '----------------------------------------------------------

        Dim rw As DataRow
        Dim sSQL As String

        ' Used when the app setting is blank.
        msValidateProjectTaskURL = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURL"), "http://validation-dev.example/services-public/ProjectValidation.ws")

        ' Get Project Type and Prefix
        sSQL = "Select pt.ProjectTypeName, pt.ProjectNumPrefix From tProject p (NOLOCK) "
        sSQL &= " Left Outer Join tProjectType pt (NOLOCK) ON p.ProjectTypeKey = pt.ProjectTypeKey "
        sSQL &= " Where p.ProjectKey = " & glProjectKey
        rw = d.ExecuteDataRow(CommandType.Text, sSQL)
        ' If the project row is missing, the expenditure type and non-labor resource stay empty
        ' strings.
        If d.Populated Then
            msExpenditureType = u.OverrideNull(rw("ProjectNumPrefix"), "")
            msNonLaborResource = u.OverrideNull(rw("ProjectTypeName"), "")
        End If

        ' Get PersonNumber (SystemID)
        sSQL = "Select SystemID From tUser (NOLOCK) Where UserKey = " & s.UserKey
        rw = d.ExecuteDataRow(CommandType.Text, sSQL)
        If d.Populated Then
            msPersonNumber = u.OverrideNull(rw("SystemID"), "")
        End If


    End Sub

    ''' <summary>
    ''' Returns True only when the service reports the pair valid. Every other outcome, including
    ''' exceptions, adds an error listing the inputs used.
    ''' </summary>
    Function ValidateProjectTaskExternal(sURL As String,
                                         sProjectNumber As String,
                                         sTaskNumber As String,
                                         lTaskID As Long,
                                         sWoNo As String,
                                         sExpenditureType As String,
                                         ExpenditureItemDate As DateTime,
                                         sPersonNumber As String,
                                         sNonLaborResource As String) As Boolean
        '----------------------------------------------------------
        ' Purpose: Make SOAP call to validate Peoplesoft project task
        ' Preconditions:	None
        '
        ' Returns: 	True if data is valid, false otherwise
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 08/09/12  Project Task External Validation
        '----------------------------------------------------------

        Dim service As ProjectValidationService
        Dim response As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        Dim sInputParms As String
        Dim dtExpenditureItemDate As DateTime = ExpenditureItemDate


        service = New ProjectValidationService(sURL)

        ' For Error-Message
        sInputParms = "<br><b>Input Parameters used are:</b><br>"
        ' The error text is rendered as HTML with <br> tags, so each user or service value is
        ' HTML-encoded before it is added.
        sInputParms &= "URL=" & Server.HtmlEncode(sURL) & "<br>"
        sInputParms &= "Project Number=" & Server.HtmlEncode(sProjectNumber) & "<br>"
        sInputParms &= "Task Number=" & Server.HtmlEncode(sTaskNumber) & "<br>"
        sInputParms &= "Task ID=" & lTaskID & "<br>"
        sInputParms &= "WoNo=" & Server.HtmlEncode(sWoNo) & "<br>"
        sInputParms &= "Expenditure Type=" & Server.HtmlEncode(sExpenditureType) & "<br>"
        sInputParms &= "Expenditure Item Date=" & ExpenditureItemDate.ToShortDateString & "<br>"
        sInputParms &= "Person Number=" & Server.HtmlEncode(sPersonNumber) & "<br>"
        sInputParms &= "NLR=" & Server.HtmlEncode(sNonLaborResource)

        Try
            ' Network or SOAP failures are caught below and reported as page errors instead of
            ' propagating.
            response = service.validateProjectTask(sProjectNumber, sTaskNumber, lTaskID, sWoNo, sExpenditureType, dtExpenditureItemDate, sPersonNumber, sNonLaborResource)
            If response.valid = True Then
                Return True
            Else
                Dim sErrorMessage As String = Server.HtmlEncode(response.errorMessage)
                Dim sErrorMessageCode As String = Server.HtmlEncode(response.errorMessageCode)
                u.ErrorAdd("The Project/Task numbers are not valid. <br>Error Code: " & sErrorMessageCode & "<br>Error: " & sErrorMessage & sInputParms)
                Return False
            End If
        Catch ex As Exception
            Dim sErrorMessage As String = Server.HtmlEncode(ex.Message)
            u.ErrorAdd("The Project/Task numbers could not be validated.<br>Error: " & sErrorMessage & sInputParms)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks only active charge codes for the company. Returns the stored procedure's return
    ''' value, or 0 when the data layer records an error.
    ''' </summary>
    Function ValidateProjectTask(sProjectNumber As String,
                                 sTaskNumber As String) As Long
        '----------------------------------------------------------
        ' Purpose: Validate the project task against the charge codes
        ' Preconditions:	None
        '
        ' Returns: 	The charge code key, 0 on error
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 11/20/14  Added CBCode Project Task External Validation
        '----------------------------------------------------------

        With d

            .RemoveParameters(False)
            .AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
            .AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, msProjectNumber, 0, 0)
            .AddParameter("@TaskNumber", SqlDbType.VarChar, 100, msTaskNumber, 0, 0)
            .AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)

            .ExecNonQuery("sptCBCodeValidate")

            If .ErrorCount = 0 Then
                Return d.ReturnValue
            Else
                Return 0
            End If

        End With

    End Function

    Private Sub Cancel()

        ' Response.Redirect ends the request, so the list and buttons are not built afterwards.
        Response.Redirect(msListingPage)

    End Sub

    Private Sub GetData()
        '----------------------------------------------------------
        ' Purpose: Gets record from database and stores field values in class variables 
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------

        With d

            .RemoveParameters(False)
            .AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey, 0, 0)

            row = .ExecuteDataRow("sptCBCodePercentGet")

            ' An unknown key clears the form instead of leaving stale values.
            If d.Populated Then
                mlCBCodePercentKey = u.OverrideNull(row("CBCodePercentKey"), 0L)
                msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
                msTaskNumber = u.OverrideNull(row("TaskNumber"), "")
                msCBCode = u.OverrideNull(row("CBCode"), "")

                msEntity = u.OverrideNull(row("Entity"), "")
                mlEntityKey = u.OverrideNull(row("EntityKey"), 0L)
                mdPercentage = u.OverrideNull(row("Percentage"), 0.0, ReturnTypes.eNumber)
            Else
                ClearForm()
            End If

        End With

    End Sub

    Private Sub Update()
        '----------------------------------------------------------
        ' Purpose: Update the record in the database
        ' Preconditions:	ReadForm has been run and MUST be called prior to this function
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------

        If ValidateForm() = True Then

            With d

                .RemoveParameters(False)
                .AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, u.DBValue(mlCBCodePercentKey), 0, 0)
                .AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey, 0, 0)
                .AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity, 0, 0)
                .AddParameter("@EntityKey", SqlDbType.Int, 16, mlEntityKey, 0, 0)
                .AddParameterDec("@Percentage", mdPercentage)

                .ExecNonQuery("sptCBCodePercentUpdate")

                ' sptCBCodePercentUpdate returns -1 when the total allocation would exceed 100%,
                ' and -2 when the code is already on this project. Any other negative value adds
                ' no message.
                If .ErrorCount > 0 Then
                    u.ErrorAdd("The charge code allocation could not be saved")
                ElseIf .ReturnValue < 0 Then
                    If .ReturnValue = -1 Then
                        u.ErrorAdd("This amount will cause the total allocated to be greater than 100%")
                    End If
                    If .ReturnValue = -2 Then
                        u.ErrorAdd("This code is already used for this project")
                    End If
                Else
                    ' set mode for USER CONTROL 
                    mbAddMode = False
                    ' Updated is only reached when the call succeeds with a non-negative return value.
                    ctlFormButtons.Updated()
                    ' Refill in case of store-procedure inserted data
                    GetData()
                End If

            End With

        End If

    End Sub

    Private Sub Insert()
        '----------------------------------------------------------
        ' Purpose: Inserts a new record into the database
        ' Preconditions:	ReadForm has been run and MUST be called prior to this function
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        ' 08/09/12  Project Task External Validation
        ' 11/20/14  Added CB Code Validation
        '----------------------------------------------------------

        If ValidateForm() = True Then

            With d

                ' Set the command parameters 
                .RemoveParameters(False)
                .AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey, 0, 0)
                .AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity, 0, 0)
                .AddParameter("@EntityKey", SqlDbType.Int, 16, mlEntityKey, 0, 0)
                .AddParameterDec("@Percentage", mdPercentage)
                .AddIdentity("@oIdentity")

                ' Execute the command
                .ExecNonQuery("sptCBCodePercentInsert")

                ' Get the newly created primary key from the command parameters, NOTE: All Insert SPs have this output parameter by convention
                If .ErrorCount = 0 Then
                    ' The same return codes as the update procedure. Add mode stays on so the next
                    ' save retries as an insert.
                    If .ReturnValue < 0 Then
                        If .ReturnValue = -1 Then
                            u.ErrorAdd("This amount will cause the total allocated to be greater than 100%")
                        End If
                        If .ReturnValue = -2 Then
                            u.ErrorAdd("This code is already used for this project")
                        End If
                        ' set mode for USER CONTROL 
                        mbAddMode = True
                    Else
                        ' The new key is taken before GetData, which reloads the row by this key.
                        mlCBCodePercentKey = .GetIdentity("@oIdentity")
                        mbAddMode = False
                        ctlFormButtons.Added()
                        ' Refill in case of store-procedure inserted data
                        GetData()
                    End If
                Else
                    u.ErrorAdd("The charge code allocation could not be saved")
                End If
            End With

        End If

    End Sub

    Private Sub Delete()
        '----------------------------------------------------------
        ' Purpose: Deletes a record from the database
        ' Preconditions:	ReadForm has been run and MUST be called prior to this function
        '
        ' Inputs:	None
        ' Returns: 	Nothing
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 12/04/07	Created
        '----------------------------------------------------------

        With d

            .RemoveParameters(False)
            .AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey, 0, 0)

            .ExecNonQuery("sptCBCodePercentDelete")

            If d.ErrorCount = 0 Then
                ' -1 means the row was not deleted, and the page stays in edit mode on the same
                ' record. Success leaves the page through the redirect.
                If .ReturnValue < 0 Then
                    If .ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                    mbAddMode = False
                Else
                    Response.Redirect(msListingPage)
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Resolves the current project by number. On first load the number comes from the ProjectKey
    ''' query string, otherwise from the session. On postback it comes from the PN form field. Any
    ''' lookup failure sets glProjectKey to 0.
    ''' </summary>
    Public Sub LoadProject()
        '--------------------------------------------------------
        ' Purpose: Load the project based on type of activity
        '
        ' Modification history:
        '
        ' Date		Reason
        ' 01/16/08	Created			
        '--------------------------------------------------------
        If Not IsPostBack Then
            'get the project number from the URL
            If u.OverrideBlank(QS("ProjectKey", False), 0L, "") > 0 Then
                ' The query-string key is only used to find the number. The lookup below sets the
                ' final key.
                glProjectKey = CLng(QS("ProjectKey", False))
                row = f.GetProjectRow(glProjectKey)
                gsProjectNumber = CStr(row("ProjectNumber"))
            Else
                'get the project number from the session
                gsProjectNumber = s.Session("ProjectNumber")
            End If
        Else
            'get the project number from the form
            gsProjectNumber = u.OverrideBlank(Request.Form("PN"))
        End If


        ' Look up the project using the project number
        If gsProjectNumber.Length > 0 Then
            With d
                .RemoveParameters(False)
                .AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
                .AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
                .AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, gsProjectNumber, 0, 0)
                row = .ExecuteDataRow("sptProjectGetByNumber")
                If d.Populated = True Then
                    ' The key is taken from the by-number lookup, which is scoped to the company
                    ' and user, so it can differ from the query-string key.
                    glProjectKey = CLng(row("ProjectKey"))
                    gsProjectName = u.OverrideNull(row("ProjectName"))
                    gsProjectNumber = CStr(row("ProjectNumber"))
                    With ctlFormTabs
                        .CCSection = CCSection.Project
                        .Theme = mlTheme
                        .ProjectNumber = gsProjectNumber
                        .ShowProjectLookup = True
                        .AddCrumb(gsProjectName, "") 'use this style for title
                    End With
                Else
                    glProjectKey = 0
                    gsProjectName = ""
                    gsProjectNumber = ""
                End If
            End With
        Else
            ' A blank project number leaves no project, and the postback handling in Page_Load
            ' then exits early.
            glProjectKey = 0
            gsProjectName = ""
            gsProjectNumber = ""
        End If
    End Sub

End Class
End Namespace
