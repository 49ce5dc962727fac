/*
 * Processes one incoming record and sends it to the entity module as an insert or update. The
 * steps run in order: build column maps from the row, optionally load the matching existing
 * record, validate the header fields, and validate up to three custom-field sets. In parent-child
 * mode it then validates each detail row and builds the inserted/updated/deleted "lines"
 * parameter, and finally calls the module method chosen by impType. Instance state carries data
 * between these steps: hasErrors, v, req, resp, CFH, CFD, newCustomFieldKey and entityModule. The
 * result is the response on success, or a row that carries an "errors" entry on failure.
 */
using System;
using System.Collections;

namespace MELVOTRO.Framework.CommonObjects
{
	public partial class EDI
	{

		/// <summary>
		/// Returns one of three things: the incoming row if the existing-record lookup set
		/// hasErrors, EditRow with errors if header, custom-field or detail validation fails, or
		/// otherwise the module response in resp (after response errors are copied onto EditRow).
		/// UpdateExisiting controls two things: whether a matching record is loaded, and which
		/// existing details the incoming details are matched against.
		/// </summary>
		public com.TheSilentGroup.Fluorine.ASObject ProcessDataStandard(object data, bool UpdateExisiting = true)
		{
			// rowData is the incoming record. EditRow is the record sent to the module.
			// EditRowDetail is the detail row being built on each pass of the details loop.
			com.TheSilentGroup.Fluorine.ASObject rowData,
				EditRow,
				EditRowDetail;
			// Keys of any existing custom-field records. Each stays 0 when the row names no key
			// field for that set, and is passed to getCF and validateCF.
			long CF1EntityKey = 0L,
				CF2EntityKey = 0L,
				CF3EntityKey = 0L;
			com.TheSilentGroup.Fluorine.ASObject returnData;
			ArrayList myDetailList = null;
			object[] details;
			// Recomputed before each validateCF call and passed as that call's last argument.
			var isImport = false;

			// The cast throws InvalidCastException if data is not an ASObject. Later code also
			// treats the row as a Hashtable, using a Hashtable indexer that returns null for
			// missing keys.
			rowData = (com.TheSilentGroup.Fluorine.ASObject)data;

			// The "as" cast gives null when the entry is absent or is not a Hashtable, and that
			// null is what createColumnMaps then receives.
			Hashtable columnmap = rowData["validationFieldMap"] as Hashtable;
			createColumnMaps(columnmap);

			// A missing "details" key reads as null, and casting null to object[] stays null, so
			// the check on the next line guards the Length access.
			object[] rowDetails = (object[])rowData["details"];
			if ((rowData["details"] != null))
			{
				if (rowDetails.Length != 0)
				{
					com.TheSilentGroup.Fluorine.ASObject tpstatus;
					// Only the first detail's validationFieldMapDetail is consulted, so the detail
					// column map taken from that one row is applied to every detail.
					tpstatus = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[0];
					if ((u.OverrideBlank(tpstatus["validationFieldMapDetail"]).Length > 0))
					{
						Hashtable detailcolumnmap = rowData["validationFieldMapDetail"] as Hashtable;
						appendDetailColumnMaps((Hashtable)tpstatus["validationFieldMapDetail"]);
					}
				}
			}

			// hasErrors is an instance field shared by successive calls, so it is reset here
			// before FindMatchingEntityRecord and the validations can set it for this row.
			hasErrors = false;
			// The company key set on this fresh row survives only when UpdateExisiting is false,
			// because the lookup below replaces EditRow entirely.
			EditRow = new com.TheSilentGroup.Fluorine.ASObject();

			//the default action right off the bat for everysingle import will be to UPDATE
			if ((impType == ImportType.Companies | impType == ImportType.Contacts))
			{
				// Companies and Contacts carry the company under OwnerCompanyKey; every other
				// import type uses CompanyKey.
				EditRow["OwnerCompanyKey"] = companyKey; //if a new company, only for contacts and companies.
			}
			else
			{
				EditRow["CompanyKey"] = companyKey; //if a new company, only for contacts and companies.
			}
			// FindMatchingEntityRecord receives rowData by ref, so it can change the incoming row
			// as well as produce the record to edit.
			if ((UpdateExisiting))
			{
				//is this new or existing
				EditRow = FindMatchingEntityRecord(impType, ref rowData);
			}

			// A failed lookup returns the incoming row rather than EditRow, and no validation or
			// module call runs.
			if (hasErrors)
			{
				returnData = rowData;
				return returnData;
			}


			// The value of CF1EntityKeyField names a column of EditRow that holds the existing
			// custom-field record key. If the row has no such column, OverrideNull turns the null
			// into 0L; a stored 42 would give CF1EntityKey = 42.
			if ( (rowData as Hashtable).ContainsKey("CF1EntityKeyField") )
				CF1EntityKey = u.OverrideNull( EditRow[ rowData["CF1EntityKeyField"] ], 0L);

			if ((rowData as Hashtable).ContainsKey("CF2EntityKeyField"))
				CF2EntityKey = u.OverrideNull( EditRow[rowData["CF2EntityKeyField"]], 0L);

			if ((rowData as Hashtable).ContainsKey("CF3EntityKeyField"))
				CF3EntityKey = u.OverrideNull( EditRow[rowData["CF3EntityKeyField"]], 0L);

			// The validate row is what the Validation object checks and what updateFields later
			// copies from. It is built from rowData, which is passed by ref.
			var validateRow = createValidateRow(ref rowData);
			// entityModule is cast so it can be passed by ref, and it is assigned back afterwards
			// because the Validation constructor may replace the handler it was given.
			var entityHandler = (GALTEVIO.Framework.RemoteObjectHandler)entityModule;
			// In parent-child mode only header fields are validated here, because detail columns
			// are validated per detail further down. The mode is Import when rowData's isImport is
			// true, and otherwise Api (the default when isImport is missing).
			v = new GALTEVIO.Framework.Validation(ref entityHandler, ref columnMapValidationHeader, ref validateRow, userKey, (parentChildMode ? GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly : GALTEVIO.Framework.Validation.ValidationFieldScope.AllFields), (u.OverrideBlank(rowData["isImport"], false) ? GALTEVIO.Framework.Validation.ValidationMode.Import : GALTEVIO.Framework.Validation.ValidationMode.Api));
			entityModule = entityHandler;
			// The later checks read this same "errors" column: EditRow.ContainsKey("errors") and
			// v.row["errors"].
			v.errorColumn = "errors";

			// updateFields translates the validated values into EditRow. It must run before
			// validateEntity, which checks EditRow.
			updateFields(ref EditRow, ref validateRow); //translate all fields

			// When this returns false, control jumps to the final else, which copies the
			// validator's errors onto EditRow.
			if (validateEntity(impType, ref EditRow, entityModule, (parentChildMode ? GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly : GALTEVIO.Framework.Validation.ValidationFieldScope.AllFields)))
			{ //which fields to validate
				// A true skip_cf_validation skips all three custom-field blocks. The record still
				// goes on to the module call.
				if (!u.OverrideBlank(rowData["skip_cf_validation"], false))
				{
					// CF1Key holds the name of another EditRow column, and that column holds the
					// custom-field values as an ASObject; hence the double lookup
					// EditRow[EditRow["CF1Key"]].
					if (EditRow.ContainsKey("CF1Key"))
					{
						// custom field validation
						com.TheSilentGroup.Fluorine.ASObject cf1Fields = (com.TheSilentGroup.Fluorine.ASObject)EditRow[EditRow["CF1Key"]];
						// getCF fills cf1Fields by ref and returns the handler kept in CFH, and
						// the filled object is written back on the next line. Only this first set
						// passes a FieldSetKey; the second and third pass 0L.
						CFH = getCF( System.Convert.ToString( EditRow["CF1Entity"] ), System.Convert.ToString( EditRow["CF1Prefix"] ), ref cf1Fields, CF1EntityKey, System.Convert.ToInt64( EditRow["FieldSetKey"] ) );
						EditRow[EditRow["CF1Key"]] = cf1Fields;

						// isImport is true only when UpdateExisiting is set and rowData's isImport
						// is false or missing. That value is what validateCF receives.
						if ((UpdateExisiting & !u.OverrideBlank(rowData["isImport"], false)))
						{
							isImport = true;
						}
						else
						{
							isImport = false;
						}

						// The non-short-circuit "|" means validateCF always runs. The row fails
						// either when validateCF returns false or when any "errors" entry is
						// present on EditRow, and then EditRow goes straight back to the caller.
						if (!validateCF(CFH, System.Convert.ToString( EditRow["CF1Key"]), ref EditRow, CF1EntityKey, isImport) | EditRow.ContainsKey("errors"))
						{
							returnData = EditRow; //pass back errors
							return returnData;
						}

						// newCustomFieldKey is an instance field. When it is positive, its key is
						// stored under the column named by EditRow's CF1EntityKeyField and the
						// UpdateCustomFieldKey flag is set.
						if ((newCustomFieldKey > 0))
						{
							EditRow["UpdateCustomFieldKey"] = 1;
							EditRow[EditRow["CF1EntityKeyField"]] = newCustomFieldKey;
						}

						// Reset so the next custom-field block does not pick up this block's key.
						newCustomFieldKey = 0L;
					}

					// Second custom-field set, handled the same way as the first, but with its own
					// key column and the UpdateCustomFieldKey2 flag.
					if (EditRow.ContainsKey("CF2Key"))
					{
						com.TheSilentGroup.Fluorine.ASObject cf2Fields = (com.TheSilentGroup.Fluorine.ASObject)EditRow[EditRow["CF2Key"]];
						CFH = getCF( System.Convert.ToString( EditRow["CF2Entity"] ), System.Convert.ToString( EditRow["CF2Prefix"] ), ref cf2Fields, CF2EntityKey, 0L);
						EditRow[EditRow["CF2Key"]] = cf2Fields;
						// custom field 2 validation
						if ((UpdateExisiting & !u.OverrideBlank(rowData["isImport"], false)))
						{
							isImport = true;
						}
						else
						{
							isImport = false;
						}

						if (!validateCF(CFH, System.Convert.ToString( EditRow["CF2Key"] ), ref EditRow, CF2EntityKey, isImport) | EditRow.ContainsKey("errors"))
						{
							returnData = EditRow; //pass back errors
							return returnData;
						}

						if (newCustomFieldKey > 0)
						{
							EditRow["UpdateCustomFieldKey2"] = 1;
							EditRow[EditRow["CF2EntityKeyField"]] = newCustomFieldKey;
						}

						newCustomFieldKey = 0L;
					}

					// Third custom-field set, handled the same way as the others and flagged with
					// UpdateCustomFieldKey3.
					if (EditRow.ContainsKey("CF3Key"))
					{
						com.TheSilentGroup.Fluorine.ASObject cf3Fields = (com.TheSilentGroup.Fluorine.ASObject)EditRow[EditRow["CF3Key"]];
						CFH = getCF( System.Convert.ToString( EditRow["CF3Entity"] ), System.Convert.ToString( EditRow["CF3Prefix"] ), ref cf3Fields, CF3EntityKey, 0L);
						EditRow[EditRow["CF3Key"]] = cf3Fields;
						// custom field 3 validation
						if ((UpdateExisiting & !u.OverrideBlank(rowData["isImport"], false)))
						{
							isImport = true;
						}
						else
						{
							isImport = false;
						}

						if (!validateCF(CFH, System.Convert.ToString( EditRow["CF3Key"] ), ref EditRow, CF3EntityKey, isImport) | EditRow.ContainsKey("errors"))
						{
							returnData = EditRow; //pass back errors
							return returnData;
						}

						if (newCustomFieldKey > 0)
						{
							EditRow["UpdateCustomFieldKey3"] = 1;
							EditRow[EditRow["CF3EntityKeyField"]] = newCustomFieldKey;
						}
					}
				}

				//begin calling business logic
				req.clearParams();
				// The header record is added under the entity name that GetEntity returns for
				// update usage.
				req.addParam(GetEntity(impType, EDI.EntityUsage.Update), EditRow); //updates

				// Details are only processed in parent-child mode, and only when nothing has
				// failed so far.
				if ((parentChildMode & !hasErrors))
				{
					// details validation & business logic
					details = (object[])validateRow["details"];
					// Collects every detail that passes entity validation. These rows are sorted
					// into insert, update and delete groups after the loop.
					myDetailList = new ArrayList();

					if ((details != null))
					{
						//validate the details
						for (int i = 0, loopTo = details.Length - 1; i <= loopTo; i++)
						{
							EditRowDetail = new com.TheSilentGroup.Fluorine.ASObject();
							if (impType == ImportType.Campaign)
							{
								// For campaigns, update and delete actions need the key of an
								// existing segment, which is resolved here by segment name.
								EditRowDetail = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];
								//find the segment that matched
								if ((u.OverrideBlank(EditRowDetail["Action"]).ToString().ToLower() == "u" | u.OverrideBlank(EditRowDetail["Action"]).ToString().ToLower() == "update" | u.OverrideBlank(EditRowDetail["Action"]).ToString().ToLower() == "d" | u.OverrideBlank(EditRowDetail["Action"]).ToString().ToLower() == "delete"))
								{
									// Get campaign segment key
									System.Data.DataTable dtSegments = (System.Data.DataTable)EditRow["segments"];
									var dvSegment = new System.Data.DataView(dtSegments);
									// Single quotes are doubled so that a name containing an
									// apostrophe stays inside the RowFilter string literal.
									dvSegment.RowFilter = "SegmentName = '" + EditRowDetail["SegmentName"].ToString().Replace("'", "''") + "'";
									long campaignSegmentKey = 0;
									// A key is only taken when exactly one segment matches the
									// name. No match or several matches leave it at 0.
									if (dvSegment.Count == 1)
									{
										campaignSegmentKey = long.Parse(dvSegment[0]["CampaignSegmentKey"].ToString());
									}
									
									// A CampaignSegmentKey already supplied on the detail is kept;
									// the looked-up key (possibly 0) only fills a missing one.
									if ((EditRowDetail["CampaignSegmentKey"] == null))
									{
										EditRowDetail["CampaignSegmentKey"] = campaignSegmentKey;
									}
								}
							}
							// BEFORE we attempt to compare and associate the details with what we have in the validation lists
							// like accounts, opportunities, campaigns, etc, we must take a look at the action given
							// this is on a case by case basis as some transactions do not have an insert
						    // such as time sheets and projects
							if ((UpdateExisiting & EditRow[DetailObjectName] != null))
							{
								// Project tasks match existing details by service and user rather
								// than by position.
								if ((impType == ImportType.ProjectTasks))
								{
									System.Collections.Generic.List<com.TheSilentGroup.Fluorine.ASObject> bb = (System.Collections.Generic.List<com.TheSilentGroup.Fluorine.ASObject>)EditRow[DetailObjectName];
									//look for the matching service code
									com.TheSilentGroup.Fluorine.ASObject outtemp = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];

									string myServiceCode,
									myUserID;
									// Both values are lower-cased so the comparison ignores case.
									// For example, ServiceKey "DES" with UserID "U1" matches an
									// existing task whose ServiceCode is "des" and UserID "u1".
									myServiceCode = u.OverrideBlank(outtemp["ServiceKey"]).ToString().ToLower();
									myUserID = u.OverrideBlank(outtemp["UserID"]).ToString().ToLower();
									// List.Find returns the first matching task, or null when none
									// matches.
									EditRowDetail = bb.Find(delegate (com.TheSilentGroup.Fluorine.ASObject t)
									{
										return (t["ServiceCode"].ToString().ToLower() ?? "") == (myServiceCode ?? "") & (t["UserID"].ToString().ToLower() ?? "") == (myUserID ?? "");
									});
									// With no existing task to update, the raw incoming detail is
									// used instead.
									if (EditRowDetail == null)
									{
										EditRowDetail = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];
									}
								}
								else
								{ // OK, all other details
									// Other types match by position. Incoming detail i pairs with
									// existing detail i.
									if (EditRow[DetailObjectName].ToString().Length > 0)
									{
										try
										{
											com.TheSilentGroup.Fluorine.ASObject[] tmpEditIO = (com.TheSilentGroup.Fluorine.ASObject[])EditRow[DetailObjectName];
											EditRowDetail = tmpEditIO[i];
										}
										catch (IndexOutOfRangeException)
										{
											// When there are fewer existing details than incoming
											// ones, the extra ones fall back to their raw rows.
											// For example, with 2 existing and 3 incoming details,
											// i = 2 raises IndexOutOfRangeException and uses
											// rowDetails[2].
											EditRowDetail = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];
										}
									}
									else
									{
										EditRowDetail = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];
									}
								}
							}
							else
							{
								EditRowDetail = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];
							}

							// A new validator is built for each detail, using the detail column
							// map and detail-only scope. It replaces the shared v, and
							// entityModule is written back after the ref call, as for the header.
							entityHandler = (GALTEVIO.Framework.RemoteObjectHandler)entityModule;
							com.TheSilentGroup.Fluorine.ASObject validateDetail = (com.TheSilentGroup.Fluorine.ASObject)details[i];
							v = new GALTEVIO.Framework.Validation(ref entityHandler, ref columnMapValidationDetail, ref validateDetail, userKey, GALTEVIO.Framework.Validation.ValidationFieldScope.DetailFieldsOnly, (System.Convert.ToBoolean(u.OverrideBlank(rowData["isImport"])) ? GALTEVIO.Framework.Validation.ValidationMode.Import : GALTEVIO.Framework.Validation.ValidationMode.Api));
							entityModule = entityHandler;
							v.errorColumn = "errors";

							com.TheSilentGroup.Fluorine.ASObject detailFields = (com.TheSilentGroup.Fluorine.ASObject)details[i];
							// Validated detail values are copied into EditRowDetail before the
							// entity validation that checks them.
							updateFields(ref EditRowDetail, ref detailFields);
							if (validateEntity(impType, ref EditRowDetail, entityModule))
							{ // validate for the entity row with the details column map, key, etc

								// Only details that pass validation are added. A failing detail is
								// recorded below, and the loop continues to the next one.
								myDetailList.Add(EditRowDetail);

								// custom fields for details - pass in the master custom field id since the CF API assumes the customer field list is the same for all details

								com.TheSilentGroup.Fluorine.ASObject tmpVR = (com.TheSilentGroup.Fluorine.ASObject)rowDetails[i];

								// Details use the header's CF1EntityKey, per the note above, and
								// the detail's own FieldSetKey, which defaults to 0. The raw
								// detail row is passed by ref for getCF to fill.
								CFD = getCF( GetEntity(impType, EDI.EntityUsage.CustomFieldsDetail), GetCFPrefix(impType, EDI.EntityUsage.CustomFieldsDetail), ref tmpVR, CF1EntityKey, u.OverrideBlank(EditRowDetail["FieldSetKey"], 0L));

								if ((UpdateExisiting & !u.OverrideBlank(rowData["isImport"], false)))
								{
									isImport = true;
								}
								else
								{
									isImport = false;
								}

								// Custom-field validation runs only for details that carry a
								// CF1Key.
								if (EditRowDetail["CF1Key"] != null)
								{
									// if we see a CF1Key in the detail column maps, validate for custom fields
									if (!validateCF(CFD, System.Convert.ToString( EditRowDetail["CF1Key"] ), ref EditRowDetail, CF1EntityKey, isImport) || (rowData["1"]).ToString() != "")
									{
										//failed cf validation
										com.TheSilentGroup.Fluorine.ASObject atmpEditRowDetail = (com.TheSilentGroup.Fluorine.ASObject)details[i];
										atmpEditRowDetail["errors"] = EditRowDetail["errors"];
										addRowError(ref EditRow, "One of the children rows has an error.");
										hasErrors = true;
										returnData = EditRow; //pass back errors
										return returnData;
									}
								}

								// Marks the detail so the module stores the custom-field key found
								// for it.
								if ((newCustomFieldKey > 0))
								{
									EditRowDetail["UpdateCustomFieldKey"] = 1;
									EditRowDetail["CustomFieldKey"] = newCustomFieldKey;
								}
								// A non-empty "1" entry on the incoming row marks the whole row as
								// failed, though the loop goes on checking the remaining details.
								if ((rowData["1"]) != null)
								{
									if ((rowData["1"]).ToString() != "")
										hasErrors = true;
								}
							} // end validate entity for details
							else
							{   
								// The entity-validation error is recorded on the validated detail
								// row. hasErrors then blocks the module call after the loop.
								com.TheSilentGroup.Fluorine.ASObject atmpEditIO = (com.TheSilentGroup.Fluorine.ASObject)details[i];
								addRowError(ref atmpEditIO, System.Convert.ToString(EditRowDetail["errors"]));
								hasErrors = true;
							}
						} // end for i loop
						// With every detail valid, the collected rows are split into the inserted,
						// updated and deleted groups that the module expects under "lines".
						if (!hasErrors)
						{
							//ok, to prevent out array counter issues, we need to create the detail lists manually with the .net List Type
							//apparently after the inital creation, it doesn't appear that we can simple add new rows.
							System.Collections.ArrayList aInsertedItems,
								aUpdatedItems,
								aDeletedItems;
							com.TheSilentGroup.Fluorine.ASObject oParams;
							aInsertedItems = new System.Collections.ArrayList();
							aUpdatedItems = new System.Collections.ArrayList();
							aDeletedItems = new System.Collections.ArrayList();
							oParams = new com.TheSilentGroup.Fluorine.ASObject();
							foreach (com.TheSilentGroup.Fluorine.ASObject objtmp in myDetailList)
							{
								// updateItem is checked first, so a row with both updateItem = 1
								// and deleteItem = 1 is treated as an update. A row with neither
								// flag set to 1 is an insert.
								if (u.OverrideBlank(objtmp["updateItem"], 0L) == 1L)
								{
									aUpdatedItems.Add(objtmp);
								}
								else if (u.OverrideBlank(objtmp["deleteItem"], 0L) == 1L)
								{
									aDeletedItems.Add(objtmp);
								}
								else
								{
									aInsertedItems.Add(objtmp);
								}
							}
							// Each group is sent as an array, so an empty group is a zero-length
							// array rather than a missing key.
							oParams["insertedItems"] = aInsertedItems.ToArray();
							oParams["updatedItems"] = aUpdatedItems.ToArray();
							oParams["deletedItems"] = aDeletedItems.ToArray();
							req.addParam("lines", oParams);
						}
						else
						{
							// end of if !hasErros
							if ( ! (EditRow as Hashtable).ContainsKey("errors") )
							{
								if ((parentChildMode))
								{
									addRowError(ref EditRow, "not imported.  Please click the Details column to see more information.");
								}
								else
								{
									addRowError(ref EditRow, "not imported");
								}
							}
							// Every detail that has no error of its own gets "not imported", so
							// valid details are also reported as not saved.
							for (int i = 0, loopTo1 = details.Length - 1; i <= loopTo1; i++)
							{
								com.TheSilentGroup.Fluorine.ASObject atmp = (com.TheSilentGroup.Fluorine.ASObject)details[i];
								if (System.Convert.ToBoolean(!((Hashtable)atmp).ContainsKey("errors")))
								{
									com.TheSilentGroup.Fluorine.ASObject tmp1 = atmp;
									addRowError(ref tmp1, "not imported");
								}
							}
						}
					} // end if details
				} // end of the Import specific transactions


				//for custom object lines
				switch (impType)
				{
					case ImportType.ActivityTypes:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["ActivityTypeKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.CalendarResources:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["CalendarResourceKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.CalendarTypes:
					{
						System.Collections.ArrayList insertedItems,
							updatedItems,
							deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();

						if (u.OverrideBlank(EditRow["CalendarTypeKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.CompanyTypes:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["CompanyTypeKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					// Conversations send only an empty emailTo array in addition to the header
					// record.
					case ImportType.Conversations:
					{
						System.Collections.ArrayList emailTo;
						emailTo = new System.Collections.ArrayList();
						req.addParam("emailTo", emailTo.ToArray());
						break;
					}
					case ImportType.CurrencyRates:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["CurrencyRateKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.CreditCardTransactions:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["CCEntryKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.Departments:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["DepartmentKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.GLClasses:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["ClassKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.MediaMarkets:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["MediaMarketKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.Offices:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["OfficeKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.OpportunityOutcome:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["OpportunityOutcomeKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.OpportunityStages:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["OpportunityStageKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.OpportunityStatus:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["OpportunityStatusKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.PaymentMethods:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["PaymentMethodKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.PaymentTerms:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["PaymentTermsKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.ProjectBillingStatus:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["ProjectBillingStatusKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.ProjectStatus:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["ProjectStatusKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					//Items, Shared with Expense Reports and P.O.'s.
					case ImportType.ExpenseReportItems:
					// These four item types all use ItemKey to decide between update and insert.
					case ImportType.PurchaseItems:
					case ImportType.BroadcastItems:
					case ImportType.PrintItems:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["ItemKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.ReportGroups:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["ReportGroupKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.RequestRejectReasons:
					{
						System.Collections.ArrayList insertedItems,
							updatedItems,
							deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["RequestRejectReasonKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.Sources:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["SourceKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.Titles:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["TitleKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.BillingItems:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						// Billing items decide between update and insert by WorkTypeKey.
						if (u.OverrideBlank(EditRow["WorkTypeKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					case ImportType.WriteOffReasons:
					{
						System.Collections.ArrayList insertedItems,
						updatedItems,
						deletedItems;
						com.TheSilentGroup.Fluorine.ASObject objParams;
						insertedItems = new System.Collections.ArrayList();
						updatedItems = new System.Collections.ArrayList();
						deletedItems = new System.Collections.ArrayList();
						objParams = new com.TheSilentGroup.Fluorine.ASObject();
						if (u.OverrideBlank(EditRow["WriteOffReasonKey"],0L) > 0L)
						{
							updatedItems.Add(EditRow);
						}
						else
						{
							insertedItems.Add(EditRow);
						}
						objParams["insertedItems"] = insertedItems.ToArray();
						objParams["updatedItems"] = updatedItems.ToArray();
						objParams["deletedItems"] = deletedItems.ToArray();
						req.addParam("lines", objParams);
						break;
					}
					//Custom Objects End - However there are still some that process within a different transaction
					case ImportType.GLAccounts:
						break;
					case ImportType.SalesTax:
						break;
					case ImportType.Services:
						break;
					case ImportType.Calendar:
						break;
					case ImportType.GLCompanies:
						break;
					case ImportType.InsertionOrders:
						break;
					case ImportType.ProjectTaskAssignments:
						break;
					case ImportType.Leads:
						break;
					case ImportType.Companies:
						break;
					case ImportType.Opportunities:
						break;
					case ImportType.Activities:
						break;
					case ImportType.UserRoles:
						break;
					case ImportType.StandardText:
						break;
					case ImportType.Teams:
						break;
					case ImportType.CreditCardCharges:
						break;
					case ImportType.ServiceRateSheets:
						break;
					case ImportType.ItemRateSheets:
						break;
					case ImportType.FinancialBudgets:
						break;
					case ImportType.BillingGroups:
						break;
					case ImportType.TitleRateSheets:
						break;
					case ImportType.TitleServices:
						break;
				}

				// The module is called only when no detail error was recorded. Otherwise EditRow,
				// with its errors, is returned instead.
				if ((!hasErrors))
				{ // only if it's passed all validation
					// Each call is dynamic, so the method name is resolved at run time against the
					// actual module. If the module has no such method, a RuntimeBinderException is
					// thrown, and the result is cast to ASObject.
					switch (impType)
					{
						case ImportType.CreditCardTransactions:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateData(req);
							break;
						case ImportType.GLClasses:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateClass(req);
							break;
						case ImportType.RequestRejectReasons:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateRequestRejectReasons(req);
							break;
						case ImportType.CalendarTypes:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateMeetingTypes(req);
							break;
						case ImportType.WriteOffReasons:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateData(req);
							break;
						case ImportType.MediaMarkets:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateMediaMarkets(req);
							break;
						case ImportType.PaymentMethods:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateData(req);
							break;
						case ImportType.Sources:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateSources(req);
							break;
						case ImportType.CalendarResources:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateCalendarResources(req);
							break;
						case ImportType.ActivityTypes:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateActivityTypes(req);
							break;
						case ImportType.OpportunityStages:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateOppStages(req);
							break;
						case ImportType.OpportunityStatus:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateOppStatus(req);
							break;
						case ImportType.OpportunityOutcome:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateOppOutcomes(req);
							break;
						case ImportType.CompanyTypes:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateCompanyTypes(req);
							break;
						case ImportType.Departments:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateDepartment(req);
							break;
						case ImportType.CurrencyRates:
							// req keeps its parameters as an ASObject under "parameters". The
							// "lines" built above are read back and added again under "rates"
							// before updateRates is called.
							com.TheSilentGroup.Fluorine.ASObject temp;
							object linesItems;
							temp = (com.TheSilentGroup.Fluorine.ASObject)req["parameters"];
							linesItems = temp["lines"];
							req.addParam("rates", linesItems);
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateRates(req);
							break;
						case ImportType.ReportGroups:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateReportGroup(req);
							break;
						case ImportType.Offices:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateOffice(req);
							break;
						case ImportType.PaymentTerms:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateData(req);
							break;
						case ImportType.ProjectBillingStatus:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateProjectBillingStatus(req);
							break;
						case ImportType.ProjectStatus:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateProjectStatus(req);
							break;
						case ImportType.AddMultiple:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateMultiple(req);
							break;
						case ImportType.TimeSheets:
							resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateTimeEntry(req);
							break;
						// Types not named in the outer switch fall through to this inner one. Any
						// type not named here either goes to updateEDI.
						default:
							switch (impType)
							{
								case ImportType.PurchaseItems:
									resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateItem(req);
									break;
								case ImportType.ExpenseReportItems:
								case ImportType.BroadcastItems:
								case ImportType.PrintItems:
									resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateItem(req);
									break;
								case ImportType.Titles:
									resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateTitle(req);
									break;
								case ImportType.Vouchers:
								case ImportType.JournalEntries:
								case ImportType.MediaPlans:
								case ImportType.MediaPlanVouchers:
								case ImportType.MediaPlanRelease:
									resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateData(req);
									break;
								default:
									resp = (com.TheSilentGroup.Fluorine.ASObject)((dynamic)entityModule).updateEDI(req);
									break;
							}
							break;
					}
					// Each response error is an ASObject. Its "message" is used when present, and
					// otherwise the object's string form is added to EditRow.
					if ((resp as Hashtable).ContainsKey("errors"))
					{
						// if txn has received errors, update the validation errors column
						com.TheSilentGroup.Fluorine.ASObject[] temparray = (com.TheSilentGroup.Fluorine.ASObject[])resp["errors"];
						int tmpForLoopLimit = temparray.Length - 1;
						for (int tmpForLoopCounter = 0; tmpForLoopCounter <= tmpForLoopLimit; tmpForLoopCounter++)
						{
							if (System.Convert.ToBoolean(((Hashtable)temparray[tmpForLoopCounter]).ContainsKey("message")))
							{
								addRowError(ref EditRow, System.Convert.ToString(temparray[tmpForLoopCounter]["message"]));
							}
							else
							{
								addRowError(ref EditRow, temparray[tmpForLoopCounter].ToString());
							}
						}
					}
					else if ((!(resp as Hashtable).ContainsKey(GetEntityKeyField(impType, EDI.ValidationScope.AllFields))))
					{
						com.TheSilentGroup.Fluorine.ASObject arespData = (com.TheSilentGroup.Fluorine.ASObject)resp["data"];
						var akeyField = GetEntityKeyField(impType, EDI.ValidationScope.AllFields);
						resp[GetEntityKeyField(impType, EDI.ValidationScope.AllFields)] = arespData[akeyField];
					}
				}
				else
				{
					// A detail failure skips the module call, and the parent row with its messages
					// becomes the result.
					resp = EditRow;
				}
			} // end validate entity
			else
			{
				// flung errors
				string errorsMessage = System.Convert.ToString(v.row["errors"]);
				EditRow["errors"] = new ArrayList();
				addRowError(ref EditRow, errorsMessage);
				resp = EditRow;
			}

			// resp is an instance field. It holds either the module response or EditRow, depending
			// on the branch taken above.
			returnData = resp;
			return returnData;
		}
	}
}
