' Copies DFA advertisers, campaigns, placement groups, placements and their pricing into local
' client, estimate and purchase order tables, using the DFA services of the Google.Api.Ads.Dfa
' library and stored procedures run through a DAL. Each remote request function calls initRequest
' first and returns through setResponse, and every one that touches DFA data logs in before
' getting any service, because LoginToDFA swaps mDFAUser for the authenticated user. A campaign
' sync runs in a fixed order: estimate, then an order header per placement group, then an order
' for each placement outside those groups, then detail lines from each pricing schedule, where
' SplitPlacement cuts single-period schedules into calendar-month lines. The DAL d, the DFA user,
' the preference flags and the malErrors list are instance state shared by all these steps.
' Negative procedure return codes become numbered messages in malErrors, while exceptions go
' through appendError.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Imports Google.Api.Ads.Dfa
Imports Google.Api.Ads.Dfa.v1_19

Namespace Media

	Public Class DFA
		Inherits RemoteObjectHandler


		''' <summary>
		''' One data-access object serves every query and procedure call here: each call clears its
		''' parameters with RemoveParameters, adds new ones, runs ExecNonQuery and then reads
		''' ReturnValue, so a ReturnValue must be used before the next call on d.
		''' </summary>
		Dim d As New DAL
		''' <summary>
		''' Only the campaign with this ID is written by SyncCampaigns; it stays 0 unless the
		''' SyncCampaigns request sets it.
		''' </summary>
		Dim mlCampaignID As Long
		''' <summary>
		''' Both flags come from tPreference through SetSystemPreferences and are read only by
		''' CanModifyInvoicedLine; they are 0 until that runs.
		''' </summary>
		Dim miGeneratePrebilledRevisions As Integer
		Dim miAllowChangesAfterClientInvoice As Integer
		''' <summary>
		''' Loaded from tPreference by the parameterless LoginToDFA.
		''' </summary>
		Dim msDFAUserID As String
		Dim msDFAPassword As String
		''' <summary>
		''' Holds ASObject entries with ErrorNumber and ErrorMessage added by AddErrorMessage; the
		''' sync request handlers return it under "errors" only when it is non-empty, and nothing
		''' here clears it.
		''' </summary>
		Dim malErrors As New ArrayList
		''' <summary>
		''' Starts unauthenticated and is used only to reach the login service; LoginToDFA replaces
		''' it with a user built from the auth token, and every later GetService call depends on
		''' that replacement.
		''' </summary>
		Dim mDFAUser As New [Lib].DfaUser

		''' <summary>
		''' Tests the credentials given in the request, not the stored ones, and returns the Boolean
		''' login result under "Login"; a successful test also replaces mDFAUser for this instance.
		''' </summary>
		Function TestConnectionSettings(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return setResponse()
			End If

			Call data.Add("Login", LoginToDFA(OverrideBlank(parms.Item("DFAUserID")), OverrideBlank(parms.Item("DFAPassword"))))

			Return setResponse()

		End Function

		''' <summary>
		''' Returns the IDs of active campaigns under "Campaigns"; any exception is recorded through
		''' appendError, and the response then goes back without the list.
		''' </summary>
		Function GetData(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return setResponse()
			End If

			Dim oCampaigns As New ArrayList

			Try

				' Must run before GetService so that the campaign service comes from the
				' authenticated user; a failed login is recorded inside LoginToDFA, not here.
				Call LoginToDFA()

				Dim oCampaignService As New CampaignRemoteService
				Dim bIncludeArchiveCampaigns As Boolean = False
				oCampaignService = DirectCast(mDFAUser.GetService([Lib].DfaService.v1_19.CampaignRemoteService), CampaignRemoteService)

				Dim sc As New CampaignSearchCriteria()
				Dim f As New ActiveFilter()
				' bIncludeArchiveCampaigns is fixed at False, so activeOnly is True and archived
				' campaigns are left out.
				f.activeOnly = Not bIncludeArchiveCampaigns
				sc.archiveFilter = f

				Dim rs As New CampaignRecordSet()
				rs = oCampaignService.getCampaignsByCriteria(sc)
				' With zero records the list stays empty and is still added to the response.
				If rs.records.Length > 0 Then
					For Each oCa As Campaign In rs.records

						oCampaigns.Add(DBValue(oCa.id))

					Next
				End If

				response.Add("Campaigns", oCampaigns)

			Catch ex As Exception
				appendError(ex.Message)
			End Try


			Return setResponse()

		End Function

		''' <summary>
		''' Syncs the single campaign whose ID arrives as campaignID, returning the errors collected
		''' along the way.
		''' </summary>
		Function SyncCampaigns(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return setResponse()
			End If

			Dim sTask As String = ""

			Try

				' A non-numeric campaignID makes CLng throw, and the Catch below records it before
				' any login is attempted.
				mlCampaignID = CLng(parms.Item("campaignID"))
				Call LoginToDFA()

				Dim bIncludeArchiveCampaigns As Boolean = False
				Call SyncCampaigns(bIncludeArchiveCampaigns)


			Catch ex As Exception
				appendError(ex.Message)
			End Try

			' Messages mapped from procedure return codes go back under "errors", apart from
			' anything appendError recorded.
			If malErrors.Count > 0 Then
				response.Add("errors", malErrors)
			End If


			Return setResponse()

		End Function

		''' <summary>
		''' Sends every DFA advertiser to the client table through SyncClients, logging in with the
		''' credentials stored in tPreference.
		''' </summary>
		Function SyncClients(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return setResponse()
			End If

			' parms must contain a login object: these reads run outside the Try, so a missing one
			' raises an exception from the handler itself.
			Dim oLogin As ASObject = CType(parms.Item("login"), ASObject)
			Dim sUserName As String = OverrideNull(oLogin.Item("UserName"))
			Dim sPassword As String = OverrideNull(oLogin.Item("Password"))
			Dim sTask As String = ""

			Try

				Call LoginToDFA()
				Call SyncClients()

			Catch ex As Exception
				appendError(ex.Message)
			End Try

			If malErrors.Count > 0 Then
				response.Add("errors", malErrors)
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Writes the campaign matching mlCampaignID as an estimate, then its orders and lines. The
		''' order matters: the header procedure reports -2 when the estimate link is not found, and
		''' SyncPlacements needs the placement IDs that SyncPackages returns.
		''' </summary>
		Sub SyncCampaigns(Optional ByRef bIncludeArchiveCampaigns As Boolean = False)


			Dim oCampaignService As New CampaignRemoteService
			Dim ALOrders As New ArrayList
			Dim sClientID As String = ""
			Dim sEstimateID As String = ""
			Dim sEstimateName As String = ""
			Dim sProjectNumber As String = ""
			Dim sTaskID As String = ""
			Dim sClassID As String = ""
			Dim sClientCompanyID As String = ""
			Dim sDefaultOffice As String = ""

			' Loaded before any lines are built, because SplitPlacement asks CanModifyInvoicedLine
			' about existing invoiced lines.
			SetSystemPreferences()

			Try

				oCampaignService = DirectCast(mDFAUser.GetService([Lib].DfaService.v1_19.CampaignRemoteService), CampaignRemoteService)

				Dim sc As New CampaignSearchCriteria()
				Dim f As New ActiveFilter()
				f.activeOnly = Not bIncludeArchiveCampaigns
				sc.archiveFilter = f

				Dim rs As New CampaignRecordSet()
				rs = oCampaignService.getCampaignsByCriteria(sc)
				If rs.records.Length > 0 Then
					' Every active campaign is fetched and the loop filters here; for campaign 123
					' the estimate is written with LinkID and EstimateID "DFA-123" and the
					' advertiser ID as ClientID.
					For Each oCa As Campaign In rs.records

						sClientID = DBValue(oCa.advertiserId)
						sEstimateID = DBValue(oCa.id)

						' If mlCampaignID matches no active campaign, nothing is written and no
						' error is added.
						If mlCampaignID = DBValue(oCa.id) Then

							d.RemoveParameters()
							d.AddParameter("@OwnerCompanyKey", companyKey)
							d.AddParameter("@MediaEstimateKey", DBValue(""))
							d.AddParameter("@LinkID", "DFA-" & sEstimateID)
							d.AddParameter("@ClientID", sClientID)
							d.AddParameter("@EstimateID", "DFA-" & sEstimateID)
							d.AddParameter("@EstimateName", DBValue(oCa.name))
							d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, DBValue(oCa.startDate))
							d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, DBValue(oCa.endDate))
							d.AddParameter("@EstimateType", DBValue(""))
							d.AddParameter("@ProjectNumber", DBValue(""))
							d.AddParameter("@TaskID", DBValue(""))
							d.AddParameter("@ClassID", DBValue(""))
							d.AddParameter("@ClientProductLinkID", DBValue(""))
							d.AddParameter("@ClientProductName", DBValue(""))
							d.AddParameter("@ClientDivisionLinkID", DBValue(""))
							d.AddParameter("@ClientDivisionName", DBValue(""))
							d.AddParameter("@GLCompanyID", DBValue(""))
							d.AddParameter("@OfficeID", DBValue(""))

							Try
								d.ExecNonQuery("sptStrataMediaEstimateUpdate")
								' Negative values are failures mapped to fixed error numbers, and
								' unlisted negatives add nothing; orders are synced only when the
								' value is zero or positive.
								If d.ReturnValue < 0 Then
									Select Case d.ReturnValue
										Case -1
											Call AddErrorMessage(43, "The Client '" & sClientID & "' for estimate '" & sEstimateID & "' could not be found.")
										Case -2
											Call AddErrorMessage(44, "Estimate '" & sEstimateID & "' could not be updated because the specified project number '" & sProjectNumber & "' was not found or the current status does not allow purchasing activity")
										Case -3
											Call AddErrorMessage(45, "Estimate '" & sEstimateID & "' could not be updated because an estimate with this ID already exists")
										Case -4
											Call AddErrorMessage(46, "Estimate '" & sEstimateID & "' could not be updated because Task ID '" & sTaskID & "' was not found for the specified project.")
										Case -5
											Call AddErrorMessage(116, "Estimate '" & sEstimateID & "' could not be updated because the Class ID '" & sClassID & "' was not valid.")
										Case -6
											Call AddErrorMessage(117, "Estimate '" & sEstimateID & "' could not be updated because a Class ID is required.")
										Case -7
											Call AddErrorMessage(120, "Estimate '" & sEstimateID & "' could not be updated because the Company ID '" & sClientCompanyID & "' was not valid.")
										Case -8
											Call AddErrorMessage(121, "Estimate '" & sEstimateID & "' could not be updated because a Company ID is required.")
										Case -9
											Call AddErrorMessage(122, "Estimate '" & sEstimateID & "' could not be updated because the Office ID '" & sClassID & "' was not valid.")
										Case -10
											Call AddErrorMessage(123, "Estimate '" & sEstimateID & "' could not be updated because a Office ID is required.")
										Case -11
											Call AddErrorMessage(124, "The Company ID for estimate '" & sEstimateID & "' cannot be changed once it has transactions entered against it.")
										Case -12
											Call AddErrorMessage(125, "The Company ID for estimate '" & sEstimateID & "' does not match the Company ID '" & sClientCompanyID & "' on the Project.")
										Case -13
											Call AddErrorMessage(126, "The Office ID for estimate '" & sEstimateID & "' does not match the Office ID '" & sDefaultOffice & "' on the Project.")
										Case Else
									End Select
								Else

									' Placement groups become orders first, and their member
									' placement IDs come back so that SyncPlacements does not make
									' a second order for the same placement.
									ALOrders = SyncPackages(DBValue(oCa.id), sEstimateID)

									Call SyncPlacements(DBValue(oCa.id), ALOrders, sEstimateID)

								End If

							Catch ex As Exception
								appendError(ex.Message)
								' An exception here is recorded and ends the sync, skipping the
								' remaining campaigns and the outer Catch.
								Exit Sub
							End Try

						End If

					Next
				End If

			Catch ex As Exception
				appendError(ex.Message)
			End Try


		End Sub
		''' <summary>
		''' Creates one purchase order header per placement group of the campaign and writes the
		''' group's pricing schedule as detail lines. It returns the placement IDs of groups whose
		''' header succeeded only, so placements of a failed group are missing from the list and
		''' SyncPlacements makes their orders one by one.
		''' </summary>
		Function SyncPackages(ByRef campaignID As Long, ByRef sEstimateID As String) As ArrayList


			Dim ALPlacementLines As New ArrayList
			Dim sOrderNumber As String = ""
			Dim sBatchID As String = ""

			Dim PackageService As New PlacementRemoteService

			PackageService = DirectCast(mDFAUser.GetService([Lib].DfaService.v1_19.PlacementRemoteService), PlacementRemoteService)

			Dim sc As New PlacementGroupSearchCriteria()
			sc.searchString = ""
			Dim allCampaigns(0) As Long
			allCampaigns(0) = campaignID
			sc.campaignIds = allCampaigns

			Dim rs As New PlacementGroupRecordSet()
			rs = PackageService.getPlacementGroupsByCriteria(sc)

			If rs.records.Length > 0 Then
				For Each oPl As PlacementGroup In rs.records

					sBatchID = DBValue(oPl.id)
					' sBatchID is the bare group ID, used in messages and passed to
					' ProcessPricingSchedule, which adds its own "DFA-" prefix to detail link IDs;
					' sOrderNumber is the header number and link ID.
					sOrderNumber = "DFA-" & DBValue(oPl.id)

					d.RemoveParameters()
					d.AddParameter("@OwnerCompanyKey", companyKey)
					d.AddParameter("@UserKey", userKey)
					d.AddParameter("@PurchaseOrderNumber", sOrderNumber)
					d.AddParameter("@RevisionNumber", DBValue(""))
					d.AddParameter("@LinkID", sOrderNumber)
					d.AddParameter("@VendorID", DBValue(""))
					d.AddParameter("@PublicationID", oPl.dfaSiteId)
					d.AddParameter("@EstimateLinkID", "DFA-" & sEstimateID)
					d.AddParameter("@ItemLinkID", DBValue(""))
					d.AddParameter("@SpecialInstructions", DBValue(oPl.name))
					d.AddParameter("@PODate", SqlDbType.SmallDateTime, DBValue(oPl.pricingSchedule.startDate))
					d.AddParameter("@Address1", DBValue(""))
					d.AddParameter("@Address2", DBValue(""))
					d.AddParameter("@City", DBValue(""))
					d.AddParameter("@State", DBValue(""))
					d.AddParameter("@PostalCode", DBValue(""))
					d.AddParameter("@Contact", DBValue(""))
					d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, DBValue(oPl.pricingSchedule.startDate))
					d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, DBValue(oPl.pricingSchedule.endDate))
					d.AddParameter("@FlightInterval", 1)
					d.AddParameter("@StrataVersion", 0)


					Try
						d.ExecNonQuery("sptStrataPrintOrderHeader")
						' A non-negative ReturnValue serves as the purchase order key for the
						' detail lines; negative values map to error numbers 86 to 93, and any
						' other negative adds nothing.
						If d.ReturnValue < 0 Then
							Select Case d.ReturnValue
								Case -101
									Call AddErrorMessage(93, "The DFA order, '" & sBatchID & "', has been approved and can not be modified for Estimate '" & sEstimateID & "'.")
								Case -1
									Call AddErrorMessage(86, "The vendor could not be found on estimate '" & sEstimateID & "'.")
								Case -2
									Call AddErrorMessage(87, "The estimate '" & sEstimateID & "' could not be found.")
								Case -3
									Call AddErrorMessage(88, "A project is required for DFA Order Number '" & sBatchID & "' and could not be found for Estimate '" & sEstimateID & "'.")
								Case -4
									Call AddErrorMessage(89, "A Task is required for DFA Order Number '" & sBatchID & "' and could not be found for Estimate '" & sEstimateID & "'.")
								Case -5
									Call AddErrorMessage(90, "An Item is required for DFA Order Number '" & sBatchID & "' and could not be found  for Site ID '" & CType(oPl.dfaSiteId, String) & "' on Estimate '" & sEstimateID & "'.")
								Case -6
									Call AddErrorMessage(91, "The specified project for DFA Order Number '" & sBatchID & "' is set to a status that is closed to purchases for Estimate '" & sEstimateID & "'.")
								Case -7
									Call AddErrorMessage(92, "The client for DFA Order Number '" & sBatchID & "' could not be found for Estimate '" & sEstimateID & "'.")
								Case Else
							End Select
						Else

							' Added only after a successful header, so only these placements are
							' skipped by SyncPlacements.
							For Each lID As Long In oPl.placementIds
								ALPlacementLines.Add(lID)
							Next

							' d.ReturnValue is read as the argument when the call is made, before
							' ProcessPricingSchedule reuses d for its own procedure calls.
							ProcessPricingSchedule(oPl.name, oPl.pricingSchedule, sEstimateID, sBatchID, d.ReturnValue)

						End If

					Catch ex As Exception
						' Unlike the estimate step, an exception here is recorded and the loop
						' moves on to the next group.
						appendError(ex.Message)
					End Try


				Next
			End If

			Return ALPlacementLines

		End Function

		''' <summary>
		''' Creates an order for each placement of the campaign that is not in the list from
		''' SyncPackages, with the same header procedure and error numbers but keyed by placement
		''' ID.
		''' </summary>
		Sub SyncPlacements(ByRef campaignID As Long, ByRef alPlacementLines As ArrayList, ByRef sEstimateID As String)

			Dim lPurchaseOrderKey As Long = 0
			Dim sOrderNumber As String = ""
			Dim sBatchID As String = ""
			Dim placementService As New PlacementRemoteService

			placementService = DirectCast(mDFAUser.GetService([Lib].DfaService.v1_19.PlacementRemoteService), PlacementRemoteService)

			Dim sc As New PlacementSearchCriteria()
			sc.searchString = ""
			Dim allCampaigns(0) As Long
			allCampaigns(0) = campaignID
			sc.campaignIds = allCampaigns

			Dim rs As New PlacementRecordSet()
			Dim oPlacement As Placement

			Dim iPlacementCount As Integer = 0

			rs = placementService.getPlacementsByCriteria(sc)

			If rs.records.Length > 0 Then
				For Each oPlacement In rs.records

					iPlacementCount += 1

					'if the line item is in the placement group that is used to make the po then don't add it.
					If Not alPlacementLines.Contains(oPlacement.id) Then

						sBatchID = DBValue(oPlacement.id)
						sOrderNumber = "DFA-" & sBatchID

						d.RemoveParameters()
						d.AddParameter("@OwnerCompanyKey", companyKey)
						d.AddParameter("@UserKey", userKey)
						d.AddParameter("@PurchaseOrderNumber", sOrderNumber)
						d.AddParameter("@RevisionNumber", DBValue(""))
						d.AddParameter("@LinkID", sOrderNumber)
						d.AddParameter("@VendorID", DBValue(""))
						d.AddParameter("@PublicationID", oPlacement.dfaSiteId)
						d.AddParameter("@EstimateLinkID", "DFA-" & sEstimateID)
						d.AddParameter("@ItemLinkID", DBValue(""))
						d.AddParameter("@SpecialInstructions", DBValue(oPlacement.name))
						d.AddParameter("@PODate", SqlDbType.SmallDateTime, DBValue(oPlacement.pricingSchedule.startDate))
						d.AddParameter("@Address1", DBValue(""))
						d.AddParameter("@Address2", DBValue(""))
						d.AddParameter("@City", DBValue(""))
						d.AddParameter("@State", DBValue(""))
						d.AddParameter("@PostalCode", DBValue(""))
						d.AddParameter("@Contact", DBValue(""))
						d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, DBValue(oPlacement.pricingSchedule.startDate))
						d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, DBValue(oPlacement.pricingSchedule.endDate))
						d.AddParameter("@FlightInterval", 1)
						d.AddParameter("@StrataVersion", 0)


						Try
							d.ExecNonQuery("sptStrataPrintOrderHeader")
							' Captured before ProcessPricingSchedule runs, so its later calls on d
							' cannot change the key passed down.
							lPurchaseOrderKey = d.ReturnValue
							If d.ReturnValue < 0 Then
								Select Case d.ReturnValue
									Case -101
										Call AddErrorMessage(93, "The DFA order, '" & sBatchID & "', has been approved and can not be modified for Estimate '" & sEstimateID & "'.")
									Case -1
										Call AddErrorMessage(86, "The vendor could not be found on estimate '" & sEstimateID & "'.")
									Case -2
										Call AddErrorMessage(87, "The estimate '" & sEstimateID & "' could not be found.")
									Case -3
										Call AddErrorMessage(88, "A project is required for DFA Order Number '" & sBatchID & "' and could not be found for Estimate '" & sEstimateID & "'.")
									Case -4
										Call AddErrorMessage(89, "A Task is required for DFA Order Number '" & sBatchID & "' and could not be found for Estimate '" & sEstimateID & "'.")
									Case -5
										Call AddErrorMessage(90, "An Item is required for DFA Order Number '" & sBatchID & "' and could not be found  for Site ID '" & CType(oPlacement.dfaSiteId, String) & "' on Estimate '" & sEstimateID & "'.")
									Case -6
										Call AddErrorMessage(91, "The specified project for DFA Order Number '" & sBatchID & "' is set to a status that is closed to purchases for Estimate '" & sEstimateID & "'.")
									Case -7
										Call AddErrorMessage(92, "The client for DFA Order Number '" & sBatchID & "' could not be found for Estimate '" & sEstimateID & "'.")
									Case Else
								End Select
							Else

								ProcessPricingSchedule(oPlacement.name, oPlacement.pricingSchedule, sEstimateID, sBatchID, lPurchaseOrderKey)

							End If

						Catch ex As Exception
							' Recorded, and the loop continues with the next placement.
							appendError(ex.Message)
						End Try

					End If

				Next
			End If

		End Sub

		''' <summary>
		''' Sends each DFA advertiser to sptStrataClientUpdate with CompanyKey 0, LinkID "DFA-" plus
		''' the advertiser ID, and the bare advertiser ID as CustomerID; all address fields go in
		''' blank.
		''' </summary>
		Sub SyncClients()

			Dim oAdvertiserService As New AdvertiserRemoteService
			Dim sClienName As String = ""

			Try

				oAdvertiserService = DirectCast(mDFAUser.GetService([Lib].DfaService.v1_19.AdvertiserRemoteService), AdvertiserRemoteService)

				Dim s As New AdvertiserSearchCriteria()
				s.searchString = ""

				Dim rs As New AdvertiserRecordSet()

				rs = oAdvertiserService.getAdvertisers(s)

				If rs.records.Length > 0 Then

					For Each oAdv As Advertiser In rs.records

						sClienName = DBValue(oAdv.name)

						d.RemoveParameters()
						d.AddParameter("@OwnerCompanyKey", companyKey)
						d.AddParameter("@CompanyKey", 0)
						d.AddParameter("@LinkID", "DFA-" & DBValue(oAdv.id))
						d.AddParameter("@CompanyName", sClienName)
						d.AddParameter("@CustomerID", DBValue(oAdv.id))
						d.AddParameter("@Address1", DBValue(""))
						d.AddParameter("@Address2", DBValue(""))
						d.AddParameter("@City", DBValue(""))
						d.AddParameter("@State", DBValue(""))
						d.AddParameter("@PostalCode", DBValue(""))
						d.AddParameter("@BAddress1", DBValue(""))
						d.AddParameter("@BAddress2", DBValue(""))
						d.AddParameter("@BCity", DBValue(""))
						d.AddParameter("@BState", DBValue(""))
						d.AddParameter("@BPostalCode", DBValue(""))

						Try
							d.ExecNonQuery("sptStrataClientUpdate")
							' Return -1 maps to error 18 and -2 to error 19; other negative values
							' add nothing.
							If d.ReturnValue < 0 Then
								Select Case d.ReturnValue
									Case -1
										Call AddErrorMessage(18, "The Client " & sClienName & " could not be added because a client with this Client ID already exists")
									Case -2
										Call AddErrorMessage(19, "The Client " & sClienName & " could not be updated because the client cannot be found")
									Case Else
								End Select
							End If

						Catch ex As Exception
							appendError(ex.Message)
							' The first exception stops processing of the remaining advertisers.
							Exit Sub
						End Try

					Next
				End If

			Catch ex As Exception
				appendError(ex.Message)
			End Try


		End Sub


		''' <summary>
		''' Writes the detail lines of one order. A schedule with several pricing periods gets one
		''' line per period as DFA gives it, while a single period is split into calendar-month
		''' lines by SplitPlacement. Every line goes to sptStrataPrintOrderDetail under
		''' lPurchaseOrderKey, with error numbers 94, 95, 127, 139, 83 and 91 for return values -1
		''' to -6.
		''' </summary>
		Sub ProcessPricingSchedule(ByRef sName As String, ByRef ps As PricingSchedule, ByRef sEstimateID As String, ByRef sDFAOrderNumber As String, ByRef lPurchaseOrderKey As Long)

			Dim iWeek As Integer
			Dim iQty As Long
			Dim iVendorcost As Double
			Dim sLinkID As String
			Dim alSplitPlacementLine As ArrayList
			Dim ph As Hashtable
			Dim oPricingPeriod As PricingPeriod
			Dim lparentperiod As Long = 0

			' Stored as each line's IlStatus.
			Dim sLineUnits As String = UnitDescription(ps.pricingType)


			' Exactly one period takes the split path; an empty pricingPeriods array makes the
			' index below throw, and the caller's Try records that.
			If ps.pricingPeriods.Length > 1 Then
				For Each oPricingPeriod In ps.pricingPeriods
					iQty = oPricingPeriod.units
					iVendorcost = oPricingPeriod.rateOrCost
					' The inner loop runs once, so every link ID ends in -0, while lparentperiod
					' numbers the periods: order 55 gives "DFA-55-0-0", "DFA-55-1-0" and so on.
					For iWeek = 0 To 0
						sLinkID = "DFA-" & sDFAOrderNumber & "-" & lparentperiod & "-" & iWeek

						d.RemoveParameters()
						d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
						d.AddParameter("@UserKey", userKey)
						d.AddParameter("@LinkID", sLinkID)
						d.AddParameter("@Date1", SqlDbType.SmallDateTime, DBValue(oPricingPeriod.startDate))
						d.AddParameter("@Date2", SqlDbType.SmallDateTime, DBValue(oPricingPeriod.endDate))
						d.AddParameter("@Program", sName)
						d.AddParameter("@Comments", DBValue(oPricingPeriod.comments))
						d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBValue(oPricingPeriod.startDate))
						d.AddParameterDec("@Quantity", iQty)
						' Gross and net are equal. Flat rate (5) uses the period amount as is, CPM
						' (1) prices per thousand so 200,000 units at 4 gives 800, and any other
						' type multiplies units by rate.
						d.AddParameter("@TotalGross", If(ps.pricingType = 5, iVendorcost, If(ps.pricingType = 1, iQty * iVendorcost / 1000, iQty * iVendorcost)))
						d.AddParameter("@TotalNet", If(ps.pricingType = 5, iVendorcost, If(ps.pricingType = 1, iQty * iVendorcost / 1000, iQty * iVendorcost)))
						d.AddParameter("@IlStatus", sLineUnits)
						d.AddParameter("@IlCost", iVendorcost)
						d.AddParameter("@IlNetPercent", 0)
						d.AddParameter("@CalCltNetType", 99)
						d.AddParameter("@IlCltNetPercent", 0)
						d.AddParameter("@IlCltGrossPercent", 0)

						Try
							d.ExecNonQuery("sptStrataPrintOrderDetail")
							If d.ReturnValue < 0 Then
								Select Case d.ReturnValue
									Case -1
										Call AddErrorMessage(94, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated because it has been billed.")
									Case -2
										Call AddErrorMessage(95, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated because it is currently on an open billing worksheet")
									Case -3
										Call AddErrorMessage(127, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated because department is required and has not been set on the item.")
									Case -4
										Call AddErrorMessage(139, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.")
									Case -5
										Call AddErrorMessage(83, "The estimate '" & sEstimateID & "' could not be updated because the specified project number was not found or the current status does not allow purchasing activity")
									Case -6
										Call AddErrorMessage(91, "The specified project for DFA Order Number '" & sDFAOrderNumber & "' is set to a status that is closed to purchases.")
									Case Else
								End Select
							End If

						Catch ex As Exception
							appendError(ex.Message)
							' An exception abandons the remaining lines of this order, and the
							' caller goes on with its next order.
							Exit Sub
						End Try

					Next
					lparentperiod = lparentperiod + 1
				Next
			Else
				' Also used below for the comments of every split line.
				oPricingPeriod = ps.pricingPeriods(0)
				alSplitPlacementLine = SplitPlacement(oPricingPeriod, sDFAOrderNumber, ps.pricingType)

				For Each ph In alSplitPlacementLine

					d.RemoveParameters()
					d.AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
					d.AddParameter("@UserKey", userKey)
					' Split lines carry link IDs "DFA-<order>-0-<n>", one per month, so a later
					' sync of the same dates produces the same IDs.
					d.AddParameter("@LinkID", ph("PODLinkID"))
					d.AddParameter("@Program", sName)
					d.AddParameter("@Comments", DBValue(oPricingPeriod.comments))
					d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBValue(ph("StartDate")))
					d.AddParameter("@Date1", SqlDbType.SmallDateTime, DBValue(ph("Date1")))
					d.AddParameter("@Date2", SqlDbType.SmallDateTime, DBValue(ph("Date2")))
					d.AddParameterDec("@Quantity", DBValue(ph("Quantity")))
					d.AddParameterDec("@TotalGross", DBValue(ph("TotalGross")))
					d.AddParameterDec("@TotalNet", DBValue(ph("TotalNet")))
					d.AddParameter("@IlStatus", sLineUnits)
					d.AddParameterDec("@IlCost", DBValue(ph("Cost")))
					d.AddParameterDec("@IlNetPercent", 0)
					d.AddParameterDec("@CalCltNetType", 99)
					d.AddParameterDec("@IlCltNetPercent", 0)
					d.AddParameter("@IlCltGrossPercent", 0)


					Try
						d.ExecNonQuery("sptStrataPrintOrderDetail")
						If d.ReturnValue < 0 Then
							Select Case d.ReturnValue
								Case -1
									Call AddErrorMessage(94, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated because it has been billed.")
								Case -2
									Call AddErrorMessage(95, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated because it is currently on an open billing worksheet")
								Case -3
									Call AddErrorMessage(127, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated because department is required and has not been set on the item.")
								Case -4
									Call AddErrorMessage(139, "The line item for DFA Order Number '" & sDFAOrderNumber & "' could not be updated. You do not have the appropriate security access to update the line item because the associated task is complete.")
								Case -5
									Call AddErrorMessage(83, "The estimate '" & sEstimateID & "' could not be updated because the specified project number was not found or the current status does not allow purchasing activity")
								Case -6
									Call AddErrorMessage(91, "The specified project for DFA Order Number '" & sDFAOrderNumber & "' is set to a status that is closed to purchases.")
								Case Else
							End Select
						End If

					Catch ex As Exception
						appendError(ex.Message)
						Exit Sub
					End Try

				Next
			End If

		End Sub

		''' <summary>
		''' Wraps the number and text in an ASObject so that the sync handlers can return the list
		''' under "errors".
		''' </summary>
		Sub AddErrorMessage(ByRef SyncErrorNumber As Integer, ByRef SyncErrorMessage As String)

			Dim ASError As New ASObject

			ASError.Add("ErrorNumber", SyncErrorNumber)
			ASError.Add("ErrorMessage", SyncErrorMessage)

			malErrors.Add(ASError)

		End Sub

		''' <summary>
		''' Loads the two invoice-change preferences for companyKey, with ISNULL turning missing
		''' values into 0. Any exception is recorded through appendError and leaves both flags at
		''' their current values, 0 on a fresh instance, which CanModifyInvoicedLine treats as no
		''' changes allowed.
		''' </summary>
		Sub SetSystemPreferences()

			Dim sSQLSelect As String = ""

			Try

				sSQLSelect = " Select ISNULL(IOAllowChangesAfterClientInvoice, 0) AS AllowChangesAfterClientInvoice, "
				sSQLSelect &= "       ISNULL(IOGeneratePrebilledRevisions, 0) AS GeneratePrebilledRevisions "
				sSQLSelect &= " from tPreference (nolock) "
				sSQLSelect &= " Where CompanyKey = " & companyKey

				Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sSQLSelect)

				miAllowChangesAfterClientInvoice = dr.Item("AllowChangesAfterClientInvoice")
				miGeneratePrebilledRevisions = dr.Item("GeneratePrebilledRevisions")

			Catch ex As Exception
				appendError(ex.Message)
			End Try


		End Sub

		''' <summary>
		''' Splits a single pricing period into one line per calendar month it touches, each a
		''' Hashtable with link ID, dates, quantity, cost and totals. Unit and cost shares follow
		''' each line's share of the inclusive day count, and the final line takes whatever remains,
		''' so the lines add up exactly to the period's units and total. Lines that already exist
		''' and are billed or locked by invoicing are then marked with CanUpdate False.
		''' </summary>
		Function SplitPlacement(ByRef pp As PricingPeriod, ByRef sDFAOrderNumber As String,
													ByRef pricingType As Integer) As ArrayList

			Dim OriginalStartDate As Date
			Dim OriginalEndDate As Date
			Dim iTotalUnits As Long
			Dim dCost As Double
			Dim lPurchaseOrderDetailKey As Long


			OriginalStartDate = pp.startDate.Value
			OriginalEndDate = pp.endDate.Value
			iTotalUnits = pp.units
			dCost = pp.rateOrCost

			Dim alLines As New ArrayList
			Dim ph As Hashtable
			Dim iIncrement As Long
			Dim dtWeekStartDate As Date

			Dim iCurrentLineWeek As Integer
			Dim dTotalBasisWeeks As Decimal
			Dim iUnitsPerCurrentLineWeek As Long
			Dim dTotalCostPerPOD As Decimal = Nothing

			' The end day is counted here: 20 Jan to 9 Feb gives 21.
			Dim iTotalBasisDays As Long = DateDiff(DateInterval.Day, OriginalStartDate, OriginalEndDate) + 1

			' DateDiff by month counts month boundaries crossed, not elapsed months: 31 Jan to 1
			' Feb gives 1 and 1 Jan to 31 Jan gives 0, so the loop below makes one line per
			' calendar month.
			Dim iTotalLineMonths As Long = DateDiff(DateInterval.Month, OriginalStartDate, OriginalEndDate)

			' A period inside one month becomes a single line. iIncrement is still 0 and
			' dTotalCostPerPOD is Nothing, which is 0, so CPM gross is units times cost over 1000;
			' this path returns without the existing-line checks below.
			If iTotalLineMonths < 1 Then

				ph = New Hashtable
				ph.Add("PODLinkID", "DFA-" & sDFAOrderNumber & "-0-" & CType(iIncrement, String))
				ph.Add("StartDate", OriginalStartDate)
				ph.Add("Date1", OriginalStartDate)
				ph.Add("Date2", OriginalEndDate)


				Select Case pricingType

					Case 1
						ph.Add("Cost", dCost)
						' Decimal.Round to whole units sends halves to the nearest even number, so
						' 12.5 becomes 12 and 13.5 becomes 14.
						ph.Add("TotalGross", System.Decimal.Round((iTotalUnits * dCost) / 1000 - Convert.ToDouble(dTotalCostPerPOD)))
						ph.Add("TotalNet", System.Decimal.Round((iTotalUnits * dCost) / 1000 - Convert.ToDouble(dTotalCostPerPOD)))
					Case 5
						ph.Add("Cost", dCost)
						ph.Add("TotalGross", dCost)
						ph.Add("TotalNet", dCost)
				End Select
				ph.Add("Quantity", iTotalUnits)
				ph.Add("CanUpdate", True)

				alLines.Add(ph)

				Return alLines

			End If


			Dim bIsFinalChunk As Boolean = False

			' Worked example for CPM, 100,000 units at 5, from 20 Jan to 9 Feb. The basis is 21
			' days with one month boundary, so there are two lines. The first line is 20 to 31
			' Jan: 12 days, fraction 12/21, 57,143 units, gross 286. The final line is 1 to 9 Feb:
			' 42,857 units, gross 500 - 286 = 214.
			For iIncrement = 0 To iTotalLineMonths
				ph = New Hashtable
				ph.Add("PODLinkID", "DFA-" & sDFAOrderNumber & "-0-" & CType(iIncrement, String))

				' Past the early return iTotalLineMonths is at least 1, so the first line always
				' runs from the original start to the end of that month.
				If iIncrement = 0 Then
					If iTotalLineMonths > 0 Then
						ph.Add("StartDate", OriginalStartDate)
						ph.Add("Date1", OriginalStartDate)
						ph.Add("Date2", LastDayOfTheMonth(OriginalStartDate))
					End If
				Else
					' Middle lines span whole months; 15 Jan to 10 Mar in a non-leap year gives
					' 15-31 Jan, 1-28 Feb and 1-10 Mar over a 55-day basis.
					If iIncrement = iTotalLineMonths Then
						bIsFinalChunk = True
						dtWeekStartDate = FirstDayOfNextMonth(OriginalStartDate, iIncrement)
						ph.Add("StartDate", dtWeekStartDate)
						ph.Add("Date1", dtWeekStartDate)
						ph.Add("Date2", OriginalEndDate)
					Else
						dtWeekStartDate = FirstDayOfNextMonth(OriginalStartDate, iIncrement)
						ph.Add("StartDate", dtWeekStartDate)
						ph.Add("Date1", dtWeekStartDate)
						ph.Add("Date2", LastDayOfTheMonth(dtWeekStartDate))
					End If
				End If

				' Inclusive day count of this line; divided by the basis it gives the line's
				' share, such as 28/55 for the February line above.
				iCurrentLineWeek = CInt(DateDiff(DateInterval.Day, CDate(ph("Date1")), CDate(ph("Date2"))) + 1)
				dTotalBasisWeeks = iCurrentLineWeek / iTotalBasisDays

				' Types other than 1 and 5 add no cost, total or quantity keys to the line.
				Select Case pricingType

					Case 1

						If bIsFinalChunk Then

							' The final line sums the quantity and gross of the lines already
							' built and takes the remainder, which absorbs all earlier rounding.
							iUnitsPerCurrentLineWeek = 0
							dTotalCostPerPOD = 0

							For Each oLine As Object In alLines
								iUnitsPerCurrentLineWeek += oLine("Quantity")
								dTotalCostPerPOD += oLine("TotalGross")
							Next

							ph.Add("Cost", dCost)
							ph.Add("TotalGross", System.Decimal.Round((iTotalUnits * dCost / 1000) - Convert.ToDouble(dTotalCostPerPOD)))
							ph.Add("TotalNet", System.Decimal.Round((iTotalUnits * dCost / 1000) - Convert.ToDouble(dTotalCostPerPOD)))
							ph.Add("Quantity", iTotalUnits - iUnitsPerCurrentLineWeek)
							ph.Add("NetPercent", 1)

						Else

							' Assigning the Decimal product to a Long rounds it to a whole unit,
							' with halves going to the nearest even number.
							iUnitsPerCurrentLineWeek = iTotalUnits * dTotalBasisWeeks
							ph.Add("Cost", dCost)
							ph.Add("TotalGross", System.Decimal.Round((iUnitsPerCurrentLineWeek * dCost / 1000)))
							ph.Add("TotalNet", System.Decimal.Round((iUnitsPerCurrentLineWeek * dCost / 1000)))
							ph.Add("Quantity", iUnitsPerCurrentLineWeek)
							ph.Add("NetPercent", 1)

						End If

					Case 5

						If bIsFinalChunk Then

							iUnitsPerCurrentLineWeek = 0
							dTotalCostPerPOD = 0

							For Each oLine As Object In alLines
								iUnitsPerCurrentLineWeek += oLine("Quantity")
								dTotalCostPerPOD += oLine("TotalGross")
							Next

							' For flat rate the stored Cost is the effective rate per thousand
							' units, so 900 over 100,000 units gives 9; with zero units the Double
							' division gives infinity or NaN instead of throwing.
							ph.Add("Cost", dCost / iTotalUnits * 1000)
							ph.Add("TotalGross", System.Decimal.Round(dCost - Convert.ToDouble(dTotalCostPerPOD)))
							ph.Add("TotalNet", System.Decimal.Round(dCost - Convert.ToDouble(dTotalCostPerPOD)))
							ph.Add("Quantity", iTotalUnits - iUnitsPerCurrentLineWeek)
							ph.Add("NetPercent", 1)

						Else

							iUnitsPerCurrentLineWeek = iTotalUnits * dTotalBasisWeeks
							ph.Add("Cost", dCost / iTotalUnits * 1000)
							' Non-final flat-rate lines get the day share of the flat amount: 900
							' with 12/21 of the days gives 514, leaving 386 for the final line.
							ph.Add("TotalGross", System.Decimal.Round(dTotalBasisWeeks * dCost))
							ph.Add("TotalNet", System.Decimal.Round(dTotalBasisWeeks * dCost))
							ph.Add("Quantity", iUnitsPerCurrentLineWeek)
							ph.Add("NetPercent", 1)

						End If

				End Select

				alLines.Add(ph)
			Next

			Dim sSQLSelect As String = ""

			' Fetches existing detail rows whose link ID contains this order's prefix. The LIKE
			' also matches longer numbers such as DFA-1234 for order 123, but the exact RowFilter
			' below keeps only the matching line.
			sSQLSelect = " Select pod.* From tPurchaseOrderDetail pod (nolock)"
			sSQLSelect &= " Join tPurchaseOrder po (nolock) on po.PurchaseOrderKey = pod.PurchaseOrderKey "
			sSQLSelect &= " Where pod.LinkID LIKE '%DFA-" & Replace(sDFAOrderNumber, "'", "''") & "%' AND po.CompanyKey = " & companyKey

			Dim dvTest As DataView = d.ExecuteDataView(CommandType.Text, sSQLSelect)

			For Each ph In alLines
				' Lines with no existing row get no CanUpdate key at all.
				dvTest.RowFilter = "LinkID = '" & ph("PODLinkID") & "'"
				If dvTest.Count > 0 Then
					lPurchaseOrderDetailKey = dvTest(0).Row.Item("PurchaseOrderDetailKey")
					' Or evaluates both sides, so both queries run for every existing line. A line
					' on an open worksheet is never updatable, and an invoiced line stays
					' updatable when either preference flag is set.
					If OnABillingWorksheet(lPurchaseOrderDetailKey) Or (HasLineBeenInvoiced(lPurchaseOrderDetailKey) And CanModifyInvoicedLine() = False) Then
						ph.Add("CanUpdate", False)
					Else
						ph.Add("CanUpdate", True)
					End If

				End If
			Next

			Return alLines

		End Function


		''' <summary>
		''' True when the detail line appears on a billing whose Status is below 5; a Nothing row is
		''' taken to mean no such billing.
		''' </summary>
		Function OnABillingWorksheet(ByRef lPurchaseOrderDetailKey As Long) As Boolean

			Dim sSQLSelect As String = ""
			sSQLSelect = " Select 1 from tBillingDetail bd (nolock) inner join tBilling b (nolock) on bd.BillingKey = b.BillingKey "
			sSQLSelect &= " Where bd.EntityKey = " & lPurchaseOrderDetailKey & " and bd.Entity = 'tPurchaseOrderDetail' and b.Status < 5 "

			Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sSQLSelect)

			If dr Is Nothing Then
				Return False
			Else
				Return True
			End If

		End Function

		''' <summary>
		''' True when the detail line has an InvoiceLineKey; a detail key with no row also gives
		''' False.
		''' </summary>
		Function HasLineBeenInvoiced(ByRef lPurchaseOrderDetailKey As Long) As Boolean

			Dim sSQLSelect As String = ""

			sSQLSelect = " select 1 from tPurchaseOrderDetail (nolock) Where PurchaseOrderDetailKey = " & lPurchaseOrderDetailKey & " and InvoiceLineKey is not null "

			Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sSQLSelect)

			If dr Is Nothing Then
				Return False
			Else
				Return True
			End If

		End Function

		''' <summary>
		''' Invoiced lines may change if either preference flag is non-zero; both are 0 until
		''' SetSystemPreferences runs.
		''' </summary>
		Function CanModifyInvoicedLine() As Boolean

			If miGeneratePrebilledRevisions = 0 And miAllowChangesAfterClientInvoice = 0 Then
				Return False
			Else
				Return True
			End If

		End Function

		''' <summary>
		''' Days from the given date to the first of the next month, counting the given day: 20 Jan
		''' gives 12. The date string is built month first, so Date.Parse needs a culture that reads
		''' month before day, and the two helpers below rely on the same.
		''' </summary>
		Public Overloads Shared Function RemainingDaysInMonth(ByVal dtStartDate As Date) As Long

			Dim dtFirstOfNextMonth As Date = Date.Parse(dtStartDate.AddMonths(1).Month & "/01/" & dtStartDate.AddMonths(1).Year)

			Return DateDiff(DateInterval.Day, dtStartDate, dtFirstOfNextMonth)

		End Function

		''' <summary>
		''' First day of the month n months after the start's month: 20 Jan with n = 2 gives 1 Mar,
		''' and AddMonths carries the year, so 20 Nov with n = 2 gives 1 Jan.
		''' </summary>
		Public Overloads Shared Function FirstDayOfNextMonth(ByVal dtStartDate As Date, ByVal n As Integer) As Date

			Return Date.Parse(dtStartDate.AddMonths(n).Month & "/01/" & dtStartDate.AddMonths(n).Year)

		End Function

		''' <summary>
		''' One day before the first of the next month, so month length and leap years come from the
		''' calendar: any February date gives 28 or 29.
		''' </summary>
		Public Overloads Shared Function LastDayOfTheMonth(ByVal dtStartDate As Date) As Date

			Dim dtFirstOfNextMonth As Date = Date.Parse(dtStartDate.AddMonths(1).Month & "/01/" & dtStartDate.AddMonths(1).Year)

			Return dtFirstOfNextMonth.AddDays(-1)

		End Function

		''' <summary>
		''' Maps pricing type 1 to "CPM" and 5 to "Flat Rate"; any other type gives an empty label.
		''' </summary>
		Function UnitDescription(ByVal PricingType As Integer) As String

			Dim sUnit As String = ""

			Select Case PricingType
				Case 1
					sUnit = "CPM"
				Case 5
					sUnit = "Flat Rate"
				Case Else
			End Select

			Return sUnit

		End Function

		''' <summary>
		''' Reads the stored DFA credentials for companyKey and logs in with them; any exception is
		''' recorded through appendError and returns False.
		''' </summary>
		Private Overloads Function LoginToDFA() As Boolean

			Dim sSQLSelect As String = String.Empty

			Try

				sSQLSelect = "Select DFAUserID, DFAPassword from tPreference (nolock) Where CompanyKey = " & companyKey

				Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sSQLSelect)

				msDFAUserID = dr.Item("DFAUserID")
				msDFAPassword = dr.Item("DFAPassword")

				Return LoginToDFA(msDFAUserID, msDFAPassword)

			Catch ex As Exception
				appendError(ex.Message)
				Return False
			End Try

		End Function

		''' <summary>
		''' Authenticates through the login service of the current mDFAUser and, on success,
		''' replaces mDFAUser with a user holding the name and token, so all later services act
		''' under that login. On failure the old mDFAUser stays in place, the error is recorded
		''' through appendError, and False is returned.
		''' </summary>
		Private Overloads Function LoginToDFA(ByVal DFAUserID As String, ByVal DFAPassword As String) As Boolean

			Dim ls As New LoginRemoteService
			Dim config As New Dictionary(Of String, String)
			Dim up As UserProfile
			Dim bLogin As Boolean = True

			Try

				ls = DirectCast(mDFAUser.GetService([Lib].DfaService.v1_19.LoginRemoteService), LoginRemoteService)
				up = ls.authenticate(DFAUserID, DFAPassword)
				config.Add("userName", DFAUserID)
				config.Add("authToken", up.token)

				mDFAUser = New [Lib].DfaUser(config)

			Catch ex As Exception
				appendError(ex.Message, "row")
				bLogin = False
			End Try

			Return bLogin

		End Function

	End Class

End Namespace
