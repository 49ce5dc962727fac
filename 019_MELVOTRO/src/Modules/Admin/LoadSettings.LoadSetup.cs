/*
 * Imports a company's setup data from `tables`, a Hashtable of row arrays keyed by table name,
 * where each row is an ASObject read as a Hashtable. Most methods follow one pattern: fetch one
 * array, call a matching Insert method per row, and append an HTML status line, or the exception
 * message, to msbStatus. Some loaders translate source keys to new keys through shared maps.
 * LoadProjects fills mhProjects and mhTasks, which LoadTaskPredecessors and RescheduleProjects
 * read. LoadFieldDef fills mhFieldDefs, which LoadFieldSet reads, so each pair must run in that
 * order. LoadMenu and LoadCalendarDefault pass named commands to d rather than using an Insert
 * method.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin
{
	public partial class LoadSettings : GALTEVIO.Framework.RemoteObjectHandler
	{
		/// <summary>
		/// Inserts one invoice layout per InvoiceTemplate row. Flag and option fields are read
		/// through GetField with a 0L fallback and cast to int. TemplateName is read straight from
		/// the row rather than through GetField, and QtyDescription goes through Convert.ToInt32
		/// instead of a cast.
		/// </summary>
		protected void LoadInvoiceTemplates()
		{
			// The table lookup and casts sit outside the try, so a `tables` object that isn't a
			// Hashtable throws to the caller. A missing key only yields null; the foreach then
			// throws inside the try, and that is reported as an error.
			Array arInv = (Array)((Hashtable)tables)["InvoiceTemplate"];
			// Any exception stops the loop at the failing row. Rows already inserted stay, and
			// only the message is appended, without naming the row.
			try
			{
				foreach (ASObject asFL in arInv)
				{
					InsertInvoiceTemplate(
						u.OverrideNull(((Hashtable)asFL)["TemplateName"]),
						(int)u.OverrideNull(GetField(asFL, "ShowAmountsAtSummary", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowDetailLines", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowTime", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "TimeSummaryLevel", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowComments", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowExpenses", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowProjectCustFields", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowProjectNumber", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowClientProjectNumber", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowProjectDescription", false), 0L),
						Convert.ToInt32(u.OverrideNull(GetField(asFL, "QtyDescription", true))),
						u.OverrideNull(GetField(asFL, "ClientProjectNumberLabel", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined1", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined2", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined3", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined4", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined5", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined6", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined7", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined8", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined9", true)),
						u.OverrideNull(GetField(asFL, "LabelUserDefined10", true)),
						u.OverrideNull(GetField(asFL, "FooterMessage", true)),
						(int)u.OverrideNull(GetField(asFL, "ShowAE", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowPM", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowClientUserDefined", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "RepeatHeader", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "HidePageNumbers", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "HideZeroReceipts", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowLaborHrs", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowLaborRate", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowTitle", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "GroupLaborDetailBy", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpDate", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpDescription", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpItemDesc", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpQty", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpRate", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpNet", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpMarkup", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "ShowExpGross", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "SortExpBy", false), 0L),
	(int)u.OverrideNull(GetField(asFL, "GroupExpByItem", false), 0L));
				}
				// Reached only when every row was inserted without throwing.
				msbStatus.Append("<br>Loaded Invoice Layouts");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br> Invoice Layouts Error: ");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Same pattern as the invoice loader, for the EstimateTemplate table. Here every field,
		/// including TemplateName, goes through GetField, and the two text fields FooterText and
		/// ContingencyText take no explicit fallback.
		/// </summary>
		protected void LoadEstimateTemplates()
		{
			Array arInv = (Array)((Hashtable)tables)["EstimateTemplate"];
			try
			{
				foreach (ASObject asFL in arInv)
				{
					InsertEstimateTemplate(
						u.OverrideNull(GetField(asFL, "TemplateName", true)),
						(int)u.OverrideNull(GetField(asFL, "EstDisplayMode", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowQuantity", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowSubTasks", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowZeroAmounts", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowDetail", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowQuantityText", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstBreakoutExpenses", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowRate", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowExpRate", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "EstShowExpQuantity", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowProjectDescription", true), 0L),
						(int)u.OverrideNull(GetField(asFL, "GroupByBillingItem", false), 0L),
						(int)u.OverrideNull(GetField(asFL, "ShowAmountOnSummary", false), 0L),
						u.OverrideNull(GetField(asFL, "FooterText", true)),
						u.OverrideNull(GetField(asFL, "ContingencyText", true)));
				}
				msbStatus.Append("<br>Loaded Estimate Layouts");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br> Estimate Layouts Error: ");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// DisplayOrder and StatusCategory use the string "0" as their fallback, which Convert
		/// turns into 0. A row without them therefore gets order 0 and category 0 instead of an
		/// exception.
		/// </summary>
		protected void LoadProjectStatus()
		{
			Array arPS = (Array)((Hashtable)tables)["ProjectStatusCode"];
			try
			{
				foreach (ASObject asPS in arPS)
				{
					InsertProjectStatusCode(
						u.OverrideNull(((Hashtable)asPS)["ProjectStatusID"], ""),
						u.OverrideNull(((Hashtable)asPS)["ProjectStatus"], ""),
						Convert.ToInt64(u.OverrideNull(((Hashtable)asPS)["DisplayOrder"], "0")),
						Convert.ToInt32(u.OverrideNull(((Hashtable)asPS)["StatusCategory"], "0")),
						(int)u.OverrideNull(((Hashtable)asPS)["IsActive"], 0L),
						(int)u.OverrideNull(((Hashtable)asPS)["TimeActive"], 0L),
						(int)u.OverrideNull(((Hashtable)asPS)["ExpenseActive"], 0L),
						(int)u.OverrideNull(((Hashtable)asPS)["IncludeInForecast"], 0L),
						(int)u.OverrideNull(((Hashtable)asPS)["Locked"], 0L),
						(int)u.OverrideNull(((Hashtable)asPS)["OnHold"], 0L));
				}
				msbStatus.Append("<br>Loaded Project Status");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Loaded Project Status Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// DueDays goes to Convert.ToInt32 with no fallback. Convert returns 0 for a null value,
		/// but a non-numeric string throws FormatException, which ends the loop and is reported
		/// through the catch.
		/// </summary>
		protected void LoadTerms()
		{
			Array arT = (Array)((Hashtable)tables)["Term"];
			try
			{
				foreach (ASObject asT in arT)
				{
					InsertTerm(u.OverrideNull(((Hashtable)asT)["TermName"], ""),
						Convert.ToInt32(((Hashtable)asT)["DueDays"]));
				}
				msbStatus.Append("<br>Loaded Terms");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Terms Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Each CheckMethod row yields a single name; the status text calls these payment methods.
		/// </summary>
		protected void LoadCheckMethods()
		{
			Array arPM = (Array)((Hashtable)tables)["CheckMethod"];
			try
			{
				foreach (ASObject asPM in arPM)
				{
					InsertCheckMethod(u.OverrideNull(((Hashtable)asPM)["CheckMethod"], ""));
				}
				msbStatus.Append("<br>Loaded Payment Methods");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br> Payment Methods Error:");
				msbStatus.Append(e.Message);
			}
		}

		protected void LoadCompanyTypes()
		{
			Array arTypes = (Array)((Hashtable)tables)["CompanyType"];
			try
			{
				foreach (ASObject asType in arTypes)
				{
					InsertCompanyType(u.OverrideNull(((Hashtable)asType)["CompanyTypeName"], ""));
				}
				msbStatus.Append("<br>Loaded Company Types");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Company Types Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// DisplayOrder uses a 0L fallback and is cast to int, while the name and color fall back
		/// to empty strings.
		/// </summary>
		protected void LoadCalendarTypes()
		{
			Array arTypes = (Array)((Hashtable)tables)["CalendarType"];
			try
			{
				foreach (ASObject asType in arTypes)
				{
					InsertCalendarType(
						u.OverrideNull(((Hashtable)asType)["TypeName"], ""),
						u.OverrideNull(((Hashtable)asType)["TypeColor"], ""),
						(int)u.OverrideNull(((Hashtable)asType)["DisplayOrder"], 0L));
				}
				msbStatus.Append("<br>Loaded Calendar Types");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Calendar Types Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Runs spLoadStandardCalendar for the current companyKey instead of reading a table. There
		/// is no try/catch here, so an exception from the calls on d reaches the caller, and no
		/// status line is written.
		/// </summary>
		protected void LoadCalendarDefault()
		{
			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", this.companyKey, (short)0, (short)0);
			d.ExecNonQuery("spLoadStandardCalendar");
		}

		protected void LoadCalendarResources()
		{
			Array arTypes = (Array)((Hashtable)tables)["CalendarResource"];
			try
			{
				foreach (ASObject asType in arTypes)
				{
					InsertCalendarResource(u.OverrideNull(((Hashtable)asType)["ResourceName"], ""));
				}
				msbStatus.Append("<br>Loaded Calendar Resources");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Calendar Resources Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// PositiveOutcome is cast to int after a 0L fallback; Name falls back to an empty string.
		/// </summary>
		protected void LoadLeadOutCome()
		{
			Array arT = (Array)((Hashtable)tables)["LeadOutCome"];
			try
			{
				foreach (ASObject asT in arT)
				{
					InsertLeadOutcome(u.OverrideNull(((Hashtable)asT)["Name"], ""),
						(int)u.OverrideNull(((Hashtable)asT)["PositiveOutcome"], 0L));
				}
				msbStatus.Append("<br>Loaded Lead Outcome");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Lead Outcome Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Unlike most loaders, DisplayOrder and Active are passed without a cast, so
		/// InsertLeadStatus receives whatever OverrideNull returns with its 0L fallback.
		/// </summary>
		protected void LoadLeadStatus()
		{
			Array arT = (Array)((Hashtable)tables)["LeadStatus"];
			try
			{
				foreach (ASObject asT in arT)
				{
					InsertLeadStatus(u.OverrideNull(((Hashtable)asT)["Name"], ""),
						u.OverrideNull(((Hashtable)asT)["DisplayOrder"], 0L),
						u.OverrideNull(((Hashtable)asT)["Active"], 0L));
				}
				msbStatus.Append("<br>Loaded Lead Status");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Lead Status Error:");
				msbStatus.Append(e.Message);
			}
		}

		protected void LoadLeadStage()
		{
			Array arT = (Array)((Hashtable)tables)["LeadStage"];
			try
			{
				foreach (ASObject asT in arT)
				{
					InsertLeadStage(u.OverrideNull(((Hashtable)asT)["Name"], ""),
						u.OverrideNull(((Hashtable)asT)["DisplayOrder"], 0L));
				}
				msbStatus.Append("<br>Loaded Lead Stage");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Lead Stage Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Writes each Menus row straight through sptAppMenuUpdateByName rather than an Insert
		/// helper, with one call per row.
		/// </summary>
		protected void LoadMenu()
		{
			Array arMenu = (Array)((Hashtable)tables)["Menus"];
			try
			{
				foreach (ASObject asMenu in arMenu)
				{
					d.RemoveParameters(false);
					// The three key parameters get d.ZeroValue and Entity is fixed to
					// SecurityGroup. Every row is therefore written against the same entity
					// settings, and only the label, order, folder, icon, action and color fields
					// vary by row.
					d.AddParameter("@AppMenuKey", d.ZeroValue, (short)0, (short)0);
					d.AddParameter("@CompanyKey", companyKey, (short)0, (short)0);
					d.AddParameter("@Label", u.OverrideBlank(((Hashtable)asMenu)["AltLabel"]), (short)0, (short)0);
					// DisplayOrder uses 1L as its fallback and Icon uses i-projects. The remaining
					// optional fields go through u.DBValue instead of OverrideBlank.
					d.AddParameter("@DisplayOrder", u.OverrideBlank(((Hashtable)asMenu)["DisplayOrder"], 1L, ""), (short)0, (short)0);
					d.AddParameter("@FolderKey", u.OverrideBlank(((Hashtable)asMenu)["FolderKey"]), (short)0, (short)0);
					d.AddParameter("@Entity", "SecurityGroup", (short)0, (short)0);
					d.AddParameter("@EntityKey", d.ZeroValue, (short)0, (short)0);
					d.AddParameter("@CopyAppMenuKey", d.ZeroValue, (short)0, (short)0);
					d.AddParameter("@Icon", u.OverrideBlank(((Hashtable)asMenu)["Icon"], "i-projects"), (short)0, (short)0);
					d.AddParameter("@ActionID", u.DBValue(((Hashtable)asMenu)["ActionID"]), (short)0, (short)0);
					d.AddParameter("@ActionOptions", u.DBValue(((Hashtable)asMenu)["ActionOptions"]), (short)0, (short)0);
					d.AddParameter("@Url", u.DBValue(((Hashtable)asMenu)["Url"]), (short)0, (short)0);
					d.AddParameter("@IconBGColor", u.DBValue(((Hashtable)asMenu)["IconBGColor"]), (short)0, (short)0);
					d.AddParameter("@IconColor", u.DBValue(((Hashtable)asMenu)["IconColor"]), (short)0, (short)0);
					d.AddParameter("@GroupName", u.DBValue(((Hashtable)asMenu)["GroupName"]), (short)0, (short)0);
					d.ExecNonQuery("sptAppMenuUpdateByName");
				}
				msbStatus.Append("<br>Loaded Menus");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Menu Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// ReportGroupKey is carried over from the source row with a 0L fallback, not replaced by a
		/// new key.
		/// </summary>
		protected void LoadReportGroups()
		{
			Array arRG = (Array)((Hashtable)tables)["ReportGroup"];
			try
			{
				foreach (ASObject asRG in arRG)
				{
					InsertReportGroups(u.OverrideNull(((Hashtable)asRG)["ReportGroupKey"], 0L),
						u.OverrideNull(((Hashtable)asRG)["Name"], ""),
						u.OverrideNull(((Hashtable)asRG)["DisplayOrder"], 0L));
				}
				msbStatus.Append("<br>Loaded Report Groups");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Report Groups Error:");
				msbStatus.Append(e.Message);
			}
		}

		protected void LoadGLAccounts()
		{
			Array arGL = (Array)((Hashtable)tables)["GLAccount"];
			try
			{
				foreach (ASObject asGL in arGL)
				{
					// ParentAccountNumber is passed as text, so a parent account is referenced by
					// its account number rather than by a key.
					InsertGLAccount(
						u.OverrideNull(((Hashtable)asGL)["AccountNumber"], ""),
						u.OverrideNull(((Hashtable)asGL)["AccountName"], ""),
						Convert.ToInt64(u.OverrideNull(((Hashtable)asGL)["AccountType"], "")),
						(int)u.OverrideNull(((Hashtable)asGL)["Rollup"], 0L),
						u.OverrideNull(((Hashtable)asGL)["ParentAccountNumber"], ""));
				}
				msbStatus.Append("<br>Loaded GL Accounts");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Gl Accounts Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Each TimeRateSheet row creates one sheet from its name. InsertTimeRateSheetDetail
		/// receives only the new key, not row data, and runs only when that key is positive, so a
		/// failed sheet insert silently skips its details.
		/// </summary>
		protected void LoadServiceRateSheet()
		{
			Array arRS = (Array)((Hashtable)tables)["TimeRateSheet"];
			try
			{
				long lRateSheetKey = 0;
				foreach (ASObject asRS in arRS)
				{
					lRateSheetKey =
						InsertTimeRateSheet(u.OverrideNull(((Hashtable)asRS)["RateSheetName"], ""));

					if (lRateSheetKey > 0)
					{
						InsertTimeRateSheetDetail(lRateSheetKey);
					}
				}
				msbStatus.Append("<br>Loaded Service rate Sheet");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Loaded service rate Sheet Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Inserts each Project row and then its tasks, recording old-to-new keys so later loaders
		/// can remap references. For every project the whole Task array is scanned, and rows whose
		/// ProjectKey matches are inserted. Work therefore grows with projects times tasks, and
		/// tasks whose project is missing or failed are never inserted.
		/// </summary>
		protected void LoadProjects()
		{
			Array arProj = (Array)((Hashtable)tables)["Project"];
			Array arTasks = (Array)((Hashtable)tables)["Task"];
			long lProjID1;
			long lProjID2;
			long lTaskID1;
			long lTaskID2;
			// sName holds the name of the most recent project row, and only that last name appears
			// in the final status line.
			string sName = "";
			try
			{
				foreach (ASObject asProj in arProj)
				{
					// The source key is read before the insert so it can be paired with the new
					// key. Convert.ToInt64 of a missing value yields 0.
					lProjID1 = Convert.ToInt64(((Hashtable)asProj)["ProjectKey"]);
					sName = u.OverrideNull(GetField(asProj, "ProjectName", true), "");
					// The insert result doubles as a status. A positive value is the new project
					// key; zero or a negative value is a code handled in the switch below.
					lProjID2 =
						Convert.ToInt64(InsertProject(
							u.OverrideNull(GetField(asProj, "ProjectName", true), ""),
							u.OverrideNull(GetField(asProj, "ProjectNumber", true), ""),
							u.OverrideNull(GetField(asProj, "ProjectTypeName", true), ""),
							(int)u.OverrideNull(GetField(asProj, "GetRateFrom", false), 0L),
							(Decimal)u.OverrideNull(GetField(asProj, "HourlyRate", true), 0d, 2),
							(int)u.OverrideNull(GetField(asProj, "OverrideRate", true), 0L),
							(int)u.OverrideNull(GetField(asProj, "NonBillable", false), 0L),
							u.OverrideNull(GetField(asProj, "StartDate", true), ""),
							"",
							(int)u.OverrideNull(GetField(asProj, "WorkMon", false), 0L),
							(int)u.OverrideNull(GetField(asProj, "WorkTue", false), 0L),
							(int)u.OverrideNull(GetField(asProj, "WorkWed", false), 0L),
							(int)u.OverrideNull(GetField(asProj, "WorkThur", false), 0L),
							(int)u.OverrideNull(GetField(asProj, "WorkFri", false), 0L),
							(int)u.OverrideNull(GetField(asProj, "WorkSat", false), 0L),
							(int)u.OverrideNull(GetField(asProj, "WorkSun", false), 0L)
					));
					// Only a successful project adds a mapping to mhProjects, which
					// RescheduleProjects later walks.
					if (lProjID2 > 0)
					{
						mhProjects.Add(lProjID1, lProjID2);

						foreach (ASObject asTask in arTasks)
						{
							if (Convert.ToInt64(((Hashtable)asTask)["ProjectKey"]) == lProjID1)
							{
								lTaskID1 =
									Convert.ToInt64(((Hashtable)asTask)["TaskKey"]);

								// Tasks are tied to their project by the parent row's
								// ProjectNumber, not by the new project key. Summary and budget
								// tasks are referenced by their text IDs.
								lTaskID2 =
									InsertTask(
										u.OverrideNull(GetField(asProj, "ProjectNumber", true), ""),
										u.OverrideNull(GetField(asTask, "TaskID", true), ""),
										u.OverrideNull(GetField(asTask, "TaskName", true), ""),
										"",
										(int)u.OverrideNull(GetField(asTask, "TaskType", false), 0L),
										u.OverrideNull(GetField(asTask, "SummaryTaskID", true), ""),
										(Decimal)u.OverrideNull(GetField(asTask, "HourlyRate", true), 0L),
										(Decimal)u.OverrideNull(GetField(asTask, "Markup", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "ShowDescOnEst", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "Taxable", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "Taxable2", false), 0L),
										u.OverrideNull(GetField(asTask, "WorkTypeID", true), ""),
										u.OverrideNull(GetField(asTask, "BaseStart", true), ""),
										u.OverrideNull(GetField(asTask, "BaseComplete", true), ""),
										u.OverrideNull(GetField(asTask, "PlanStart", true), ""),
										u.OverrideNull(GetField(asTask, "PlanComplete", true), ""),
										u.OverrideNull(GetField(asTask, "PlanDuration", true), 0L),
										u.OverrideNull(GetField(asTask, "ActStart", true), ""),
										u.OverrideNull(GetField(asTask, "ActComplete", true), ""),
										(int)u.OverrideNull(GetField(asTask, "PercComp", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "TaskConstraint", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "ScheduleTask", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "MoneyTask", false), 0L),
										u.OverrideNull(GetField(asTask, "BudgetTaskID", true), ""),
										(int)u.OverrideNull(GetField(asTask, "TrackBudget", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "HideFromClient", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "AllowAnyone", false), 0L),
										u.OverrideNull(GetField(asTask, "ConstraintDate", false), ""),
										(int)u.OverrideNull(GetField(asTask, "WorkAnyDay", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "ProjectOrder", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "DisplayOrder", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "TaskLevel", false), 0L),
										u.OverrideNull(GetField(asTask, "TaskPriorityKey", false), 0L),
										(int)u.OverrideNull(GetField(asTask, "PercCompSeparate", false), 0L)
									);

								// mhTasks maps each source TaskKey to its new task key for
								// LoadTaskPredecessors. A task that fails to insert gets no entry,
								// so its predecessor links are skipped there.
								if (lTaskID2 > 0)
								{
									mhTasks.Add(lTaskID1, lTaskID2);
								}
							}
						}
					}
					else
					{
						// Example: a return of -1 appends the existing project number message. An
						// unlisted code such as -3 falls to the default, which prints the number
						// itself, and the loop then moves on to the next project.
						switch (lProjID2)
						{
							case -7:
								msbStatus.Append("<br>A project could not be imported because the project billing status could not be found");
								break;
							case -8:
								msbStatus.Append("<br>A project could not be imported because the project type could not be found");
								break;
							case -2:
								msbStatus.Append("<br>A project could not be imported because the project status could not be found");
								break;
							case -1:
								msbStatus.Append("<br>A project could not be imported because the project number already exists");
								break;
							default:
								msbStatus.Append("<br>A project could not be imported, error: " + lProjID2.ToString());
								break;
						}
					}
				}
				// Printed after the loop even if some projects failed, and it names only the last
				// row processed.
				msbStatus.Append("<br>Loaded Project " + sName);
			}
			catch (Exception e)
			{
				// An exception here also stops task insertion for the current project and every
				// later one.
				msbStatus.Append("<br>Projects Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Must run after LoadProjects, since both ends of each link are translated through
		/// mhTasks; a key with no mapping stays 0.
		/// </summary>
		protected void LoadTaskPredecessors()
		{
			Array arPred = (Array)((Hashtable)tables)["TaskPredecessor"];
			try
			{
				long lTaskKey;
				long lPredKey;
				long lNewTaskKey1;
				long lNewTaskKey2;

				foreach (ASObject asPred in arPred)
				{
					lTaskKey = Convert.ToInt64(((Hashtable)asPred)["TaskKey"]);
					lPredKey = Convert.ToInt64(((Hashtable)asPred)["PredecessorKey"]);

					lNewTaskKey1 = 0;
					lNewTaskKey2 = 0;

					if (mhTasks.ContainsKey(lTaskKey))
						lNewTaskKey1 = Convert.ToInt64(mhTasks[lTaskKey]);

					if (mhTasks.ContainsKey(lPredKey))
						lNewTaskKey2 = Convert.ToInt64(mhTasks[lPredKey]);

					// Example: TaskKey 10 mapped to 501 with PredecessorKey 12 never mapped gives
					// 501 and 0, so the link is dropped without any status message. The
					// non-short-circuit & evaluates both comparisons, which here only read locals.
					if ((lNewTaskKey1 > 0) & (lNewTaskKey2 > 0))
					{
						InsertTaskPredecessor(
							lNewTaskKey1,
							lNewTaskKey2,
							u.OverrideNull(((Hashtable)asPred)["Type"], ""),
							u.OverrideNull(((Hashtable)asPred)["Lag"], 0L));
					}
				}
				msbStatus.Append("<br>Loaded Task Predecessors");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Task Predecessors Error:");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Walks the new project keys stored as values in mhProjects and passes each, with
		/// automationList, to f.RescheduleProject. There is no try/catch, so a failure propagates
		/// and the remaining projects are not processed.
		/// </summary>
		protected void RescheduleProjects()
		{
			IDictionaryEnumerator ie = mhProjects.GetEnumerator();

			// With no mapped projects it returns before any call.
			if (mhProjects.Count == 0)
			{
				return;
			}

			while (ie.MoveNext())
			{
				long lProjectKey = Convert.ToInt64(ie.Value);
				f.RescheduleProject(lProjectKey, 0, automationList, false);
			}
		}

		/// <summary>
		/// Skill rows are expected to be grouped by SkillName. A new skill is inserted only when
		/// the name differs from the previous row's, and each row's specialty is attached to the
		/// current skill key. Example: rows (Design, Logo), (Design, Web), (Dev, API) give two
		/// skill inserts and three specialty inserts. If Design appeared again after Dev, it would
		/// be inserted a second time.
		/// </summary>
		protected void LoadSkills()
		{
			Array arSkills = (Array)((Hashtable)tables)["Skill"];
			string sOldSkillName;
			long lSkillKey = 0;

			// Because the previous name starts empty, leading rows with an empty SkillName trigger
			// no insert, and with lSkillKey still 0 their specialties are skipped.
			sOldSkillName = "";
			try
			{
				foreach (ASObject asSkills in arSkills)
				{
					if (sOldSkillName != u.OverrideNull(((Hashtable)asSkills)["SkillName"], ""))
					{
						sOldSkillName = u.OverrideNull(((Hashtable)asSkills)["SkillName"], "");
						lSkillKey = InsertSkill(sOldSkillName);
					}

					// A skill insert that returns 0 or less skips every specialty in that run of
					// rows.
					if (lSkillKey > 0)
					{
						InsertSpecialty(lSkillKey, u.OverrideNull(((Hashtable)asSkills)["SpecialtyName"], ""));
					}
				}
				msbStatus.Append("<br>Loaded Skills");
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Skills Error: ");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Reads the table named FieldDef followed by the entity name and inserts each definition
		/// under companyKey. It records each source FieldDefKey against its new key in mhFieldDefs,
		/// which LoadFieldSet needs.
		/// </summary>
		protected void LoadFieldDef(string sAssociatedEntity)
		{
			Array arr = (Array)((Hashtable)tables)["FieldDef" + sAssociatedEntity];

			try
			{
				long lID1, lID2;
				foreach (ASObject fieldDef in arr)
				{
					lID2 = InsertFieldDef(
							companyKey,
							sAssociatedEntity,
							u.OverrideNull(((Hashtable)fieldDef)["FieldName"], ""),
							u.OverrideNull(((Hashtable)fieldDef)["Description"], ""),
							(int)u.OverrideNull(((Hashtable)fieldDef)["DisplayType"], 0L),
							u.OverrideNull(((Hashtable)fieldDef)["Caption"], ""),
							u.OverrideNull(((Hashtable)fieldDef)["Hint"], ""),
							u.OverrideNull(((Hashtable)fieldDef)["Size"], 0L),
							u.OverrideNull(((Hashtable)fieldDef)["MinSize"], 0L),
							u.OverrideNull(((Hashtable)fieldDef)["MaxSize"], 0L),
							u.OverrideNull(((Hashtable)fieldDef)["TextRows"], 0L),
							u.OverrideNull(((Hashtable)fieldDef)["ValueList"], ""),
							(int)u.OverrideNull(((Hashtable)fieldDef)["Required"], 0L),
							(int)u.OverrideNull(((Hashtable)fieldDef)["Active"], 0L),
							(int)u.OverrideNull(((Hashtable)fieldDef)["OnlyAuthorEdit"], 0L)
						);

					// The source key is read after the insert, so a row is inserted even when its
					// key repeats an earlier one. Only the first mapping for a key is kept, and a
					// failed insert adds none.
					lID1 = u.OverrideNull(((Hashtable)fieldDef)["FieldDefKey"], 0L);
					if (!mhFieldDefs.ContainsKey(lID1) & (lID2 > 0))
					{
						mhFieldDefs.Add(lID1, lID2);
					}
				}
				msbStatus.Append("<br>Loaded Field Definitions for " + sAssociatedEntity);
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Field Definitions for " + sAssociatedEntity + " Error: ");
				msbStatus.Append(e.Message);
			}
		}

		/// <summary>
		/// Field set rows are expected to be grouped by FieldSetKey, with one row per member field.
		/// A new set is inserted whenever the key changes from the previous row, and each row adds
		/// its translated field definition to the current set. Run this after LoadFieldDef so that
		/// mhFieldDefs holds the keys.
		/// </summary>
		protected void LoadFieldSet(string sAssociatedEntity)
		{
			Array arr = (Array)((Hashtable)tables)["FieldSet" + sAssociatedEntity];
			// Starting at -1 makes the first row start a set, unless its key is itself -1.
			long lFieldSetKeyold = -1;

			long lFieldSetKeyNew = 0;
			try
			{
				long lID1, lID2;
				foreach (ASObject fieldSet in arr)
				{
					if (lFieldSetKeyold != u.OverrideNull(((Hashtable)fieldSet)["FieldSetKey"], 0L))
					{
						lFieldSetKeyold = u.OverrideNull(((Hashtable)fieldSet)["FieldSetKey"], 0L);
						lFieldSetKeyNew = InsertFieldSet(
								companyKey,
								sAssociatedEntity,
								u.OverrideNull(((Hashtable)fieldSet)["FieldSetName"], "")
							);

						if (!mhFieldSets.ContainsKey(lFieldSetKeyold) & (lFieldSetKeyNew > 0))
						{
							mhFieldSets.Add(lFieldSetKeyold, lFieldSetKeyNew);
						}
					}

					lID1 = u.OverrideNull(((Hashtable)fieldSet)["FieldDefKey"], 0L);
					// The source definition key is translated through mhFieldDefs, which
					// LoadFieldDef fills.
					lID2 = Convert.ToInt64(mhFieldDefs[lID1]);

					// Example: set 5 mapped to 90 with FieldDefKey 7 mapped to 300 adds field 300
					// to set 90. If the set insert failed, lFieldSetKeyNew stays at 0 or below,
					// and every row of that set is skipped.
					if ((lFieldSetKeyNew > 0) & (lID2 > 0))
					{
						InsertFieldSetField(lFieldSetKeyNew, lID2, u.OverrideNull(((Hashtable)fieldSet)["DisplayOrder"], 0L));
					}
				}
				msbStatus.Append("<br>Loaded Field Sets for " + sAssociatedEntity);
			}
			catch (Exception e)
			{
				msbStatus.Append("<br>Field Sets for " + sAssociatedEntity + " Error: ");
				msbStatus.Append(e.Message);
			}
		}
	}
}
