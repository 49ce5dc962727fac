' Records a revision to one purchase order line from a form in its own browser window. Each
' request loads the line's order key, unit cost and markup, then the parent order's flight dates
' and interval. A Save postback reads the posted values over them and requires spots and, for
' flight intervals below 3, a date. It then calls sptPurchaseOrderDetailAdjust before running
' LoadAdjustmentOnParent; any other button closes the window. GetDateDD and ReasonDD are protected
' so the markup can build the date and reason dropdowns.
Imports System.Data.SqlClient

Namespace Media
Public Class line_adjustment_pu
	Inherits Framework.Page

	#Region "Web Form Designer Generated Code"

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	#End Region

	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' Set before the first QS call reads the line key.
		DualModeQS = True

		mlPurchaseOrderDetailKey = OverrideBlank(QS("PurchaseOrderDetailKey"), 0)
		msAdjustmentLabel = "Revision"
		
		miShowAdjustmentsAsSingleLine = OverrideBlank(QS("ShowAdjustmentsAsSingleLine"),1)

		InitPage	

		' Order matters: GetData fills mlPurchaseOrderKey, which GetPOData needs to load the
		' flight dates and interval.
		GetData
		GetPOData
			
		If IsPostBack Then

			' Runs after GetData, so the posted UnitCost and Markup replace the values loaded from
			' the line.
			ReadForm
								
			Select case msCommandButton				
				Case "Save" 					
					If ValidateForm Then
						Adjust
					End If
					
					' Evaluated after Adjust, so a failed validation or a negative return code
					' keeps the form open with its messages.
					If ErrorCount = 0 Then AddScript("RefreshParent", "LoadAdjustmentOnParent();")
				Case Else
					AddScript("WindowClose", "window.close();")
			End Select

		End If

		With ctlFormButtons
			.AddButton(" Save ")
			.AddButton(" Cancel ")
		End With

		AddSecondButton

		' After a successful save the key already holds the @oIdentity value from Adjust, so the
		' next post targets that line.
		AddField("PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
		AddField("ShowAdjustmentsAsSingleLine", miShowAdjustmentsAsSingleLine)


	End Sub 'Page_Load

	Protected mlPurchaseOrderDetailKey As Long
	Protected mlPurchaseOrderKey As Long
	Protected mlMediaRevisionReasonKey As Long
	Protected msAdjustmentLabel As String
	Protected mdQuantity As Double = 0
	Protected mcUnitCost As Double = 0
	Protected mdMarkup As Double = 0
	Protected mcTotalCost As Double = 0
	Protected mcBillableCost As Double = 0
	''' <summary>
	''' Picks the date list in GetDateDD: 1 lists each flight day, 2 lists each seventh day from the
	''' flight start, and any other value gives only the blank option; GetPOData falls back to 3.
	''' </summary>
	Protected mlFlightInterval As Int16
	
	Protected msFlightStartDate As String
	Protected msFlightEndDate As String
	Protected msDateDD as String
	Protected msSpotDate As String = ""
	Protected miShowAdjustmentsAsSingleLine As Short = 1
	
	Private Sub GetData()

		d.RemoveParameters
		d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
		row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")	
		
		If d.Populated Then
			
			mlPurchaseOrderKey = OverrideNull(row("PurchaseOrderKey"), 0)
			mcUnitCost = OverrideNull(row("UnitCost"), 0, 4)
			mdMarkup = OverrideNull(row("Markup"), 0, 4)

		End If
		
	End Sub
	
	Private Sub GetPOData()
		
		d.RemoveParameters
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
		row = d.ExecuteDataRow("sptPurchaseOrderGet")	
	
		If d.Populated Then	
			msFlightStartDate = OverrideNull(row("FlightStartDate"), "")
			msFlightEndDate = OverrideNull(row("FlightEndDate"), "")
			mlFlightInterval = OverrideNull(row("FlightInterval"), 3)			
		End If
		
	End Sub
	
	Protected Function GetDateDD() as string
	  Dim sHtml As String = ""
		sHtml = "<option value=''></option>"
		Dim dtStartDate As Date
		Dim usDay As integer
		Dim startWeekDay As integer

		If mlFlightInterval = 2 Then
			dtStartDate = Cdate(msFlightStartDate)

			'Startdate weekday - This should be Monday
			startWeekDay = Weekday(dtStartDate)
            Do While dtStartDate <= Cdate(msFlightEndDate)
                    
                    'Current weekday
                    usDay = weekday(dtStartDate)

                    ' Keeps days that fall on the start date's weekday, so a 15-day flight yields
                    ' its 1st, 8th and 15th days; the start-date test adds nothing the weekday
                    ' test lacks.
                    If usDay = startWeekDay Or dtStartDate = Cdate(msFlightStartDate) Then
                    	
                        ' Option values use the server's short date format; the text shown goes
                        ' through ToLocalDate with the session culture.
                        sHtml = sHtml & "<option value='" & dtStartDate.ToShortDateString() & "'>" & ToLocalDate(dtStartDate.ToShortDateString, s.Culture) & "</option>"       		
                    End If
									
                dtStartDate = dtStartDate.AddDays(1)

            Loop
		ElseIf mlFlightInterval = 1 Then

			dtStartDate = Cdate(msFlightStartDate)

			Do While dtStartDate <= Cdate(msFlightEndDate)
                         	
                sHtml = sHtml & "<option value='" & dtStartDate.ToShortDateString() & "'>" & ToLocalDate(dtStartDate.ToShortDateString, s.Culture) & "</option>"
                                	
                dtStartDate = dtStartDate.AddDays(1)

            Loop
							
		End If
		
	 	' Marks the posted spot date as selected, so a failed save redisplays the user's choice.
	 	sHtml = DDSetSelected(sHtml, msSpotDate)
	 	Return sHtml 
	    
	End Function
	
	Private Sub ReadForm()
	
		GetButton("Save", "CommandButton")
		
		mbAddMode = OverrideBlank(Request.Form("AddMode"), False)
			
		mdQuantity = OverrideBlank(Request.Form("Quantity"), 0, "Spots is not a valid number", 3)
		mcUnitCost = OverrideBlank(Request.Form("UnitCost"), 0, "The Unit Rate is not a valid number", 4)
		mcTotalCost = OverrideBlank(Request.Form("TotalCost"), 0, "Net is not a valid number", 2)
		mcBillableCost = OverrideBlank(Request.Form("BillableCost"), 0, "Gross is not a valid number", 2)
		mdMarkup = OverrideBlank(Request.Form("Markup"), 0, "The Commission is not a valid number", 4)
		
		msSpotDate = OverrideBlank(Request.Form("SpotDate"), "")
	
		mlMediaRevisionReasonKey = OverrideBlank(Request.Form("MediaRevisionReasonKey"), 0)
		
	End Sub 'ReadForm
	
	Private Function ValidateForm() as boolean

		' Spots must be non-zero. A date is required only when mlFlightInterval is below 3,
		' covering the 1 and 2 intervals for which GetDateDD offers dates, so the fallback 3 needs
		' none.
		If mdQuantity = 0 Then ErrorAdd("Spots is required")
		If msSpotDate.Length = 0 And mlFlightInterval < 3 Then ErrorAdd("Date is required")

		' Errors counted earlier, such as those from ReadForm, also block the save.
		If ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If
		
	End Function
	
	Private Sub Adjust()
		
		d.RemoveParameters
		d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, DBValue(mlPurchaseOrderDetailKey))
		d.AddParameter("@MediaRevisionReasonKey", SqlDbType.Int, 16, mlMediaRevisionReasonKey)
		d.AddParameter("@Quantity", SqlDbType.Decimal, 16, DBValue(mdQuantity))
		d.AddParameter("@UnitCost", SqlDbType.Money, 16, DBValue(mcUnitCost))
		d.AddParameter("@Markup", SqlDbType.Decimal, 16, DBValue(mdMarkup))
		d.AddParameter("@TotalCost", SqlDbType.Money, 16, DBValue(mcTotalCost))
		d.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(mcBillableCost))
		' @GrossAmount is sent the same value as @BillableCost.
		d.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(mcBillableCost))
		d.AddParameter("@SpotDate", SqlDbType.SmallDateTime, 16, DBValue(msSpotDate))

		d.AddIdentity("@oIdentity")
		d.AddParameter("oIdentityReversal", SqlDbType.Int, ParameterDirection.Output)
	
		d.ExecNonQuery("sptPurchaseOrderDetailAdjust")

		If d.ErrorCount = 0 Then		
			' Any negative code is a failure: -1, -2 and -3 add messages, other negative codes add
			' none, and every failure leaves mbAddMode True.
			If d.ReturnValue < 0 Then				
				Select Case d.ReturnValue
					Case -1 : ErrorAdd("This value could not be updated")
					Case -2 : ErrorAdd("The Purchase Order has been closed and can not be updated")
					Case -3
						ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")

				End Select
				
				mbAddMode = True
			Else
				mlPurchaseOrderDetailKey = d.GetIdentity("@oIdentity")			
				mbAddMode = False
			End If
		End If
	
	End Sub
	
	''' <summary>
	''' Lists active revision reasons for the session company, also passing the current key, and
	''' marks that key selected.
	''' </summary>
	Protected Function ReasonDD() as string

		d.RemoveParameters
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@Active", SqlDbType.TinyInt, 1)
		d.AddParameter("@MediaRevisionReasonKey", mlMediaRevisionReasonKey)
	  
		Dim oData As DataView
		Dim sHtml as string
		
		oData = d.ExecuteDataView("sptMediaRevisionReasonGetList")
		sHtml= DDBuildDropDown(oData, "Description", "MediaRevisionReasonKey")
		sHtml = DDSetSelected(sHtml, mlMediaRevisionReasonKey)
		Return(sHtml)

	End Function
		
End Class
End Namespace
