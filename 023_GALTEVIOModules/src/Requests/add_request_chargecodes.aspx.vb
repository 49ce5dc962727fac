' Lets the user split a request's charge-back allocation across charge codes, each code taking a
' percentage. Every load reads the request key and an optional allocation key from the query
' string and loads the request's details. A first view then shows a blank entry or a stored one,
' and a postback acts on the pressed button. Save validates the code and percentage and inserts or
' updates; Next moves on only when the allocations total exactly 100. The allocation list is
' rebound after any action, and hidden fields carry the mode and keys into the next postback.
Namespace Requests
Public Class add_request_chargecodes
    Inherits GALTEVIO.Framework.Page
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected mlCBCodePercentKey As Long
    Protected mlCBCodeKey As Long
    Protected msEntity As String
    Protected mlEntityKey As Long
    Protected mdPercentage As Double
    Protected msCBCode As String
    Protected mlRequestKey As Long
    Protected msRequestID As String
    Protected msRequestName As String

    ''' <summary>
    ''' Step count of the request, read in GetRequestInfo; Next sends the user to the spec step only
    ''' when it is above 1.
    ''' </summary>
    Protected mlStepCount As Long

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClientVendorAllowed = True
        DualModeQS = True
        InitPage("client_pradd|pr_addrequests")

        mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0)
        msListingPage = u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey)
        mlCBCodePercentKey = u.OverrideBlank(QS("CBCodePercentKey"), 0)

        ' Runs before any button handling so that mlStepCount is set by the time Next needs it.
        GetRequestInfo()

        If Not IsPostBack Then
            ' A CBCodePercentKey of 0 in the query string means no allocation was picked, so the
            ' page opens a new entry.
            If mlCBCodePercentKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If
        Else
            ' ReadForm restores mbAddMode from the hidden AddMode field, so Save chooses Insert or
            ' Update by the mode the last render wrote out.
            ReadForm()
            Select Case msCommandButton
                Case "Save"
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
                    ' After a successful save the form returns to a blank add entry for the next
                    ' code; on errors the posted values stay on screen.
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

                Case "Next"
                    d.RemoveParameters()
                    d.AddParameter("@Entity", "tRequest")
                    d.AddParameter("@EntityKey", mlRequestKey)
                    ' Reads the sum of every allocation stored against this request.
                    row = d.ExecuteDataRow("sptCBCodePercentGetTotal")

                    If row Is Nothing Then
                        Response.Redirect(u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
                    Else
                        ' The total must be exactly 100: allocations of 60 and 40 pass, while
                        ' three of 33.33 add to 99.99 and are rejected.
                        If u.OverrideNull(row("Allocated"), 0.0, 2) <> 100 Then
                            u.ErrorAdd("The total percentage allocated to charge codes must equal 100%")
                        End If
                    End If

                    If u.ErrorCount = 0 Then
                        ' Requests with more than one step continue at the first spec page
                        ' (DisplayOrder=1); others go straight to the finish page.
                        If mlStepCount > 1 Then
                            Response.Redirect(u.BuildLink("add_request_spec.aspx", "RequestKey=" & mlRequestKey & "&DisplayOrder=1"))
                        Else
                            Response.Redirect(u.BuildLink("add_request_finish.aspx", "RequestKey=" & mlRequestKey))
                        End If
                    End If

                Case "Back"
                    Response.Redirect(u.BuildLink("add_request_detail.aspx", "RequestKey=" & mlRequestKey & "&PRData=1"))
            End Select
        End If

        ' Bound after the button handling so an insert, update or delete in this postback already
        ' shows in the list.
        GetList()

        With ctlFormTabs
            .Theme = mlTheme
            If s.ClientVendorLogin Then
                .CCSection = Framework.Controls.CCSection.Client
            Else
                .CCSection = Framework.Controls.CCSection.Project
            End If
            .AddCrumb("Edit Request", msListingPage)
        End With

        With ctlFormButtons
            ' Uses the final mbAddMode, so the buttons match the state the handlers left.
            .AddStandardButtons(mbAddMode)
            .AddButton(" Back ")
            .AddButton(" Next ")
        End With

        AddSecondButton()

        ' These hidden fields are what ReadForm and Page_Load read back on the next postback.
        AddField("AddMode", mbAddMode)
        AddField("CBCodePercentKey", mlCBCodePercentKey)
        AddField("RequestKey", mlRequestKey)

    End Sub

    Private Sub GetList()

        d.RemoveParameters()
        d.AddParameter("@Entity", "tRequest")
        d.AddParameter("@EntityKey", mlRequestKey)
        PageList.DataSource = d.ExecuteDataView("sptCBCodePercentGetList")

        PageList.Theme = mlTheme
        PageList.DataBind()

    End Sub

    Private Sub ClearForm()

        mlCBCodePercentKey = 0
        msCBCode = ""
        ' Allocations on this page always belong to the tRequest entity.
        msEntity = "tRequest"
        mlEntityKey = 0
        mdPercentage = 0

    End Sub

    Private Sub ReadForm()

        GetButton("Save")

        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
        mlCBCodeKey = u.OverrideBlank(Request.Form("CBCodeKey"), 0)
        msEntity = "tRequest"
        ' The entity key always comes from the query-string request key, not from the posted form.
        mlEntityKey = mlRequestKey
        ' A badly formatted percentage registers its own error here, and that error count also
        ' makes ValidateForm fail.
        mdPercentage = u.OverrideBlank(Request.Form("Percentage"), 0.0, "The percentage is not a valid number format", 2)
        msCBCode = Trim(u.OverrideBlank(Request.Form("CBCode")))

    End Sub

    ''' <summary>
    ''' Collects every problem instead of stopping at the first one, then fails if any error is
    ''' recorded, including errors added earlier in the same request.
    ''' </summary>
    Private Function ValidateForm() As Boolean

        If mdPercentage <= 0 Then
            u.ErrorAdd("The Percentage allocated to the charge code must be greater than 0")
        End If

        If Len(msCBCode) > 0 Then
            ' Turns the typed code into a key and replaces any key posted in the form; a result of
            ' 0 means the code was not accepted.
            mlCBCodeKey = f.ValidateChargeBack(s.CompanyKey, "PRIVEBEX", msCBCode, True)
            If mlCBCodeKey = 0 Then
                u.ErrorAdd("The Chargeback Code you have entered is not valid")
            End If
        Else
            u.ErrorAdd("A Charge Back Code is Required")
        End If

        If u.ErrorCount > 0 Then
            Return False
        End If

        Return True

    End Function

    Private Sub Cancel()

        Response.Redirect(msListingPage)

    End Sub

    Private Sub GetData()

        d.RemoveParameters()
        d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey)
        row = d.ExecuteDataRow("sptCBCodePercentGet")

        ' If no row is found the fields are cleared, which also sets the key back to 0.
        If d.Populated Then

            mlCBCodePercentKey = u.OverrideNull(row("CBCodePercentKey"), 0)
            msCBCode = u.OverrideNull(row("CBCode"))
            msEntity = u.OverrideNull(row("Entity"))
            mlEntityKey = u.OverrideNull(row("EntityKey"), 0)
            mdPercentage = u.OverrideNull(row("Percentage"), 0.0, 2)

        Else

            ClearForm()

        End If

    End Sub

    Private Sub Update()

        If ValidateForm() Then
            d.RemoveParameters()
            d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, u.DBValue(mlCBCodePercentKey))
            d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey)
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity)
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlEntityKey)
            d.AddParameterDec("@Percentage", mdPercentage)
            d.ExecNonQuery("sptCBCodePercentUpdate")

            ' A negative return means the database rejected the change; only -1, an over-100%
            ' total, gets a message.
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("This amount will cause the total allocated to be greater than 100%")
                End If
            Else
                mbAddMode = False
                ctlFormButtons.Updated()
                ' Reloads the stored values, although Page_Load clears the form afterwards when
                ' there are no errors.
                GetData()
            End If
        End If

    End Sub

    Private Sub Insert()

        If ValidateForm() Then
            d.RemoveParameters()
            d.AddParameter("@CBCodeKey", SqlDbType.Int, 16, mlCBCodeKey)
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, msEntity)
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlEntityKey)
            d.AddParameterDec("@Percentage", mdPercentage)
            ' Asks for the new identity so that the key of the inserted row can be read back after
            ' the call.
            d.AddIdentity()
            d.ExecNonQuery("sptCBCodePercentInsert")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This amount will cause the total allocated to be greater than 100%")
                    End If
                    ' Stays in add mode so that the corrected entry is inserted again and not
                    ' treated as an update.
                    mbAddMode = True
                Else
                    ' The new key puts the page in edit mode for the new row, until Page_Load
                    ' clears the form after a clean save.
                    mlCBCodePercentKey = d.GetIdentity
                    mbAddMode = False
                    ctlFormButtons.Added()
                    GetData()
                End If
            End If
        End If

    End Sub

    Private Sub Delete()

        d.RemoveParameters()
        d.AddParameter("@CBCodePercentKey", SqlDbType.Int, 16, mlCBCodePercentKey)
        d.ExecNonQuery("sptCBCodePercentDelete")
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("This value could not be deleted")
                End If
                ' A rejected delete keeps the page editing the same allocation.
                mbAddMode = False
            Else
                ' The listing link carries no CBCodePercentKey, so the page reopens with a blank
                ' add entry.
                Response.Redirect(msListingPage)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the request's ID, name and step count; a missing request leaves y as Nothing before
    ''' the field reads.
    ''' </summary>
    Private Sub GetRequestInfo()

        Dim y As DataRow
        d.RemoveParameters()
        d.AddParameter("@RequestKey", mlRequestKey)
        y = d.ExecuteDataRow("sptRequestGet")
        msRequestID = u.OverrideNull(y("RequestID"))
        mlStepCount = u.OverrideNull(y("StepCount"), 0)
        msRequestName = u.OverrideNull(y("RequestName"))

    End Sub

End Class

End Namespace
