' Serves a popup that lists, views, adds, edits and deletes addresses belonging to a company and
' an entity with its key. On first load, the query-string AddressKey decides between a blank add
' form and loading one record through GetData. On postback, ReadForm restores every field from the
' posted form, and msCommandButton then routes to Insert, Update, Delete, a cleared form or
' closing the window. Successful saves and deletes ask the opener window to refresh. Every request
' then writes the keys back as fields and rebinds the address list grid.
Namespace Admin
Public Class address_pu
  Inherits Framework.Page
  Protected mlCompanyKey As Long
  Protected mlDefaultAddressKey As Long
  Protected msEntity As String
  Protected mlEntityKey As Long
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  Protected miShowViewIcon As Short = 0
  ''' <summary>
  ''' ClearForm resets this to 1, but ReadForm falls back to 0 when no Active value is posted, so
  ''' the two paths give different defaults.
  ''' </summary>
  Protected miActive As Integer = 1
  Protected mlAddressKey As Int64 = 0
  Protected msAddress1 As String
  Protected msAddress2 As String
  Protected msAddress3 As String
  Protected msCity As String
  Protected msState As String
  Protected msPostalCode As String
  Protected msCountry As String
  Protected bShowHeader As Boolean
  Protected msAddressName As String
  Protected mlOwnerCompanyKey As Int64

#Region " Web Form Designer Generated Code "

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    InitializeComponent()
  End Sub

#End Region

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    DualModeQS = True

    InitPage("adminsetup_acctinfo|cm_editcontacts") '''Adding permission "cm_editcontacts" to page
    ' Read on every request, but on postback ReadForm overwrites it with the posted CompanyKey,
    ' and GetData may replace it with the record's own CompanyKey.
    mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)

    If Not (IsPostBack) Then
      mlAddressKey = u.OverrideBlank(QS("AddressKey"), 0)
      msEntity = u.OverrideBlank(QS("Entity"), "")
      mlEntityKey = u.OverrideBlank(QS("EntityKey"), 0)

      ' A missing, blank, zero or negative AddressKey all end up here and open an empty form in
      ' add mode.
      If mlAddressKey <= 0 Then
        ''not in view mode
        Me.ClearForm()
        mbAddMode = True
      Else
        ''in view mode (an address is selected)
        Me.GetData()
        mbAddMode = False

      End If

    Else
      ' Must run before the command dispatch, because Insert, Update and Delete work only from the
      ' fields it fills.
      ReadForm()

      Select Case msCommandButton
        Case "Save"
          If mbAddMode Then
            Insert()
          Else
            Update()
          End If
          ' The form is cleared only when the save raised no errors, so a failed save keeps the
          ' user's typed values; a successful one discards what Insert or Update just reloaded and
          ' returns to add mode.
          If u.ErrorCount = 0 Then
            Me.ClearForm()
            'refresh parent page
            AddScript("refresh", "window.opener.Submit('RefreshParent');")
          End If
        Case "New"
          Me.ClearForm()
          mbAddMode = True
        Case "Cancel"
          Me.AddScript("CloseWindow", "window.close();")
        Case "Delete"
          ' Both rights are required; without them nothing is deleted and the opener is not
          ' refreshed.
          If Me.s.Right("cm_editcontacts") AndAlso Me.s.Right("cm_allowdelete") Then
            Me.Delete()
            'refresh parent page
            AddScript("refresh", "window.opener.Submit('RefreshParent');")
          End If
        ' Any other command value, including none, runs Update whatever mbAddMode is, and the
        ' opener is refreshed only when no errors were recorded.
        Case Else
          Me.Update()
          'refresh parent page
          If u.ErrorCount = 0 Then AddScript("refresh", "window.opener.Submit('RefreshParent');")

      End Select

    End If

    '****** Add Standard Save/Delete Confirm Scripting ******'

    With ctlFormButtons
      ' Users without cm_editcontacts get no standard buttons; the delete right reaches the
      ' control inverted.
      If Me.s.Right("cm_editcontacts") Then
        .AddStandardButtons(mbAddMode, Not (Me.s.Right("cm_allowdelete")))
      End If
    End With

    AddSecondButton()

    ' ReadForm reads these field names back on the next postback, so names here and there must
    ' stay in step.
    AddField("Entity", msEntity)
    AddField("EntityKey", mlEntityKey)
    AddField("CompanyKey", mlCompanyKey)
    ' Written out, but ReadForm ignores it and takes the owner from s.CompanyKey again.
    AddField("OwnerCompanyKey", s.CompanyKey)
    AddField("AddressKey", mlAddressKey)

    '' Get Address List
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity))
    d.AddParameter("@EntityKey", SqlDbType.Int, u.DBValue(mlEntityKey))
    ' DBNull is sent instead of miActive, so the list query does not depend on the form's Active
    ' value.
    d.AddParameter("@Active", SqlDbType.TinyInt, System.DBNull.Value)
    d.AddParameter("@AddressKey", SqlDbType.Int, u.DBValue(mlDefaultAddressKey, 0))
    PageList.DataSource = d.ExecuteDataView("sptAddressGetList")
    PageList.SelectedField = "AddressKey"
    ' Marks the current address in the grid; after ClearForm this is 0.
    PageList.SelectedValue = mlAddressKey
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()
  End Sub

  Private Sub ReadForm()
    Me.GetButton("Save", "CommandButton")

    ' Add mode travels with the posted form and defaults to False when absent.
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)

    mlCompanyKey = u.OverrideBlank(Request.Form("CompanyKey"), 0)
    msEntity = u.OverrideBlank(Request.Form("Entity"), "")
    mlEntityKey = u.OverrideBlank(Request.Form("EntityKey"), 0)
    mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0)
    msAddressName = u.OverrideBlank(Request.Form("AddressName"), "")
    msAddress1 = u.OverrideBlank(Request.Form("Address1"), "")
    msAddress2 = u.OverrideBlank(Request.Form("Address2"), "")
    msAddress3 = u.OverrideBlank(Request.Form("Address3"), "")
    msCity = u.OverrideBlank(Request.Form("City"), "")
    msState = u.OverrideBlank(Request.Form("State"), "")
    msCountry = u.OverrideBlank(Request.Form("Country"), "")
    miActive = CInt(u.OverrideBlank(Request.Form("Active"), 0))
    msPostalCode = u.OverrideBlank(Request.Form("PostalCode"), "")
    ' The owner company always comes from the session, never from posted data.
    mlOwnerCompanyKey = s.CompanyKey
  End Sub

  Private Function ValidateForm() As Boolean
    ' Only AddressName is checked.
    u.Required(msAddressName, "An Address Name is required")


    ' This uses the shared error count, so any error already recorded earlier in the request also
    ' makes validation fail.
    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If
  End Function

  Private Sub Cancel()
    ClearForm()
  End Sub

  Private Sub ClearForm()
    mlAddressKey = 0
    msAddressName = Nothing
    msAddress1 = Nothing
    msAddress2 = Nothing
    msAddress3 = Nothing
    msCity = Nothing
    msState = Nothing
    msCountry = Nothing
    miActive = 1
    msPostalCode = Nothing

    mbAddMode = True
  End Sub

  ''' <summary>
  ''' Reloads every field from sptAddressGet; this normalises stored values and brings in Entity,
  ''' EntityKey and CompanyKey from the record itself.
  ''' </summary>
  Private Sub GetData()
    d.RemoveParameters(False)
    d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlAddressKey)
    row = d.ExecuteDataRow("sptAddressGet")

    If d.Populated Then
      msEntity = u.OverrideNull(row("Entity"), "")
      mlEntityKey = u.OverrideNull(row("EntityKey"), 0)
      msAddressName = u.OverrideNull(row("AddressName"), "")
      msAddress1 = u.OverrideNull(row("Address1"), "")
      msAddress2 = u.OverrideNull(row("Address2"), "")
      msAddress3 = u.OverrideNull(row("Address3"), "")
      msCity = u.OverrideNull(row("City"), "")
      msState = u.OverrideNull(row("State"), "")
      msCountry = u.OverrideNull(row("Country"), "")
      miActive = CInt(u.OverrideNull(row("Active"), 0))
      mlAddressKey = u.OverrideNull(row("AddressKey"), "")
      msPostalCode = u.OverrideNull(row("PostalCode"), "")
      mlOwnerCompanyKey = s.CompanyKey
      mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
    Else
      ClearForm()
      msErrors = d.ErrorsHTML
    End If
  End Sub

  ''' <summary>
  ''' On failed validation nothing is sent; the messages are already recorded by ValidateForm.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() = False Then

    Else
      d.RemoveParameters(False)
      d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey))
      d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, u.DBValue(mlOwnerCompanyKey))
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity))
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlEntityKey))
      d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.DBValue(msAddressName))
      d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1))
      d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2))
      d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3))
      d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity))
      d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState))
      d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode))
      d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry))
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))

      d.ExecNonQuery("sptAddressUpdate")

      ' Only -1 produces a message; other negative return values fail silently and leave the form
      ' as posted. Unlike Insert, d.ErrorCount is not checked first.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This value could not be updated")
        End If
      Else
        ' On success the record is re-read so the form shows what was stored.
        mbAddMode = False
        msStatus = "(Updated)"
        GetData()
      End If
    End If
  End Sub

  Private Sub Insert()
    If ValidateForm() = False Then

    Else
      d.RemoveParameters(False)
      d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, u.DBValue(mlOwnerCompanyKey))
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity))
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlEntityKey))
      d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.DBValue(msAddressName))
      d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1))
      d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2))
      d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3))
      d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity))
      d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState))
      d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode))
      d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry))
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive))
      ' Output parameter through which the procedure hands back the new AddressKey.
      d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

      d.ExecNonQuery("sptAddressInsert")

      ' The return value is only examined when the data layer reported no errors.
      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          If d.ReturnValue = -1 Then
            u.ErrorAdd("This value could not be added")
          End If
          ' Staying in add mode means the next Save retries an insert rather than an update.
          mbAddMode = True
        Else
          mlAddressKey = d.GetParameterValue("@oIdentity")
          ' The new key is also kept in ViewState, while ReadForm still reads AddressKey from the
          ' posted form.
          ViewState("AddressKey") = mlAddressKey
          mbAddMode = False
          msStatus = "(Added)"

          GetData()
        End If
      End If

    End If

  End Sub

  Private Sub Delete()
    d.RemoveParameters(False)
    ' No validation or rights check happens here; Page_Load checks the rights before calling.
    d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlAddressKey)
    d.ExecNonQuery("sptAddressDelete")
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This value could not be deleted")
        End If
        ' On failure the form stays in edit mode for the same address; on success ClearForm
        ' empties it and switches to add mode.
        mbAddMode = False
      Else
        msStatus = "(Deleted)"
        Me.ClearForm()
      End If
    End If
  End Sub

End Class
End Namespace
