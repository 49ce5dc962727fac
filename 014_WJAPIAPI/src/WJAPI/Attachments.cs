/*
 * Serves an attachment endpoint where only POST does any work: each item in the posted "array"
 * parameter is checked, its encrypted entity key is decrypted and its entity name normalized
 * before an attachment record is stored. postHandler first rejects batches that are empty or
 * larger than 100 items, then handles items one by one, adding a per-item error or success entry
 * to the response. saveAttachment writes the record through stored procedures on the shared d
 * object and logs an event for project requests. validEntity turns a loosely typed entity name
 * into the canonical name the database expects.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Collections;
using System.IO;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI
{
    namespace API
    {
        public class Attachments : APIBase
        {
            public Attachments(string path) {
                this.path = path;
            }

            /// <summary>
            /// GET, PUT and DELETE all answer through responseInvalid, so POST is the only method
            /// that reaches the attachment logic.
            /// </summary>
            public override void getHandler()
            {
                responseInvalid();
            }

            public override void postHandler()
            {
                log("Inside post handler",context.Request.HttpMethod,false);
                ASObject asTemp = new ASObject();

                ASObject asResult;
                ASObject asError = new ASObject();

                // The array is read through dynamic, so Length is bound at runtime. A batch of 101
                // items is rejected whole with -500 and nothing is saved, while exactly 100 items
                // passes.
                if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100) == true) {

		    asTemp.Clear();
		    asTemp.Add("error",responseErrors(Convert.ToInt32("-500"), "attachments"));
		    appendError(asTemp);
		    setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");

		}

		else 
		{

	            // An empty array gets -501 with BAD_REQUEST instead of an empty success response.
	            if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0) == true) {

		       asTemp.Clear();
		       asTemp.Add("error",responseErrors(Convert.ToInt32("-501"), "attachments"));
		       appendError(asTemp);
		       setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");

		   }

		   else 
		   {

	               // Items are handled independently: a bad item adds an error and the loop moves
	               // on, so one response can hold both errors and successes.
	               foreach(ASObject item in (System.Collections.IEnumerable)parms["array"]) {

	                   // The checks run in order, so an item missing both entityKey and fileName
	                   // reports only -502.
	                   if(u.OverrideBlank(item["entityKey"]).Length == 0) {

		               asError.Clear();
		               asError.Add("error",responseErrors(Convert.ToInt32("-502"), "attachments"));
		               asError.Add("data",item);
		               appendError(asError);

	                   }

	                   else if(u.OverrideBlank(item["fileName"]).Length == 0) {

		               asError.Clear();
		               asError.Add("error",responseErrors(Convert.ToInt32("-503"), "attachments"));
		               asError.Add("data",item);
		               appendError(asError);

	                   }

		           else {

			       // The decrypted key is converted to Int64 with 0 as the fallback, so a key that
			       // does not decrypt to a positive number gets the same -502 as a missing one.
			       Int64 lRequestKey = u.OverrideBlank(Decrypt(Convert.ToString(item["entityKey"])), 0L, "");

			       if(lRequestKey <= 0) {

					       asError.Clear();
					       asError.Add("error",responseErrors(Convert.ToInt32("-502"), "attachments"));
					       asError.Add("data",item);
					       appendError(asError);
			       }

			       else {

				       // validEntity returns "" when no entity was sent (-504) and "INVALID" for
				       // an unrecognized name (-505).
				       string Entity = validEntity(u.OverrideBlank(item["entity"], ""));

				       if(Entity == "") {

					       asError.Clear();
					       asError.Add("error",responseErrors(Convert.ToInt32("-504"), "attachments"));
					       asError.Add("data",item);
					       appendError(asError);
				       }

				       else if(Entity == "INVALID") {

					       asError.Clear();
					       asError.Add("error",responseErrors(Convert.ToInt32("-505"), "attachments"));
					       asError.Add("data",item);
					       appendError(asError);
				       }

				       else {

					   ASObject asData = new ASObject();
					   ASObject asSuccess = new ASObject();

					   // WebDAV is set up for every valid item; its webDavServerOptions string
					   // builds the options that safeFileName uses to rewrite the submitted name.
					   asResult = WebDAVUtils.initWebdav(companyKey, userKey, 0);

					   string sPath = WebDAV.getAttachmentFolder(Entity, Convert.ToString(lRequestKey));
					   string sFileName = WebDAV.safeFileName(Convert.ToString(item["fileName"]), new WebDAVServerOptions(Convert.ToString(asResult["webDavServerOptions"])));

					   // The response reports the rewritten safe name, and FileSize echoes the
					   // submitted value, while saveAttachment receives the size converted to
					   // Int64 with 0 as the fallback.
					   asData.Add("FileName",sFileName);
					   asData.Add("FileSize",u.OverrideBlank(item["fileSize"]));
					   asData.Add("Path",sPath);

					   // The success entry is appended right after this call, without checking
					   // what the save produced.
					   saveAttachment(Entity, lRequestKey, sPath, sFileName, u.OverrideBlank(item["fileSize"], 0L, ""));

					   asSuccess.Add("data",asData);
					   appendSuccess(asSuccess);

				       }
			       }
		           }

	               }  // End of for item loop
	           }     
		}
            }

            public override void putHandler()
            {
                responseInvalid();
            }

            public override void deleteHandler()
            {
                responseInvalid();
            }

            /// <summary>
            /// Inserts the attachment row, takes the procedure's return value as the new attachment
            /// key, reads the row back by that key, and logs a "File Uploaded" event only when the
            /// stored entity is a project request.
            /// </summary>
            private void saveAttachment(string entity, Int64 entityKey, string folder, string fileName, Int64 fileSize) {

		WebDAVServerOptions serverOptions = dw.GetWebDAVServerOptions(companyKey);

		// Save the new attachment file

		d.RemoveParameters();
		// d is shared between both procedure calls, so its parameter list is cleared before each
		// one.
		d.AddParameter("@CompanyKey", companyKey);
		d.AddParameter("@AssociatedEntity", entity);
		d.AddParameter("@EntityKey", entityKey);
		d.AddParameter("@AddedBy", userKey);
		d.AddParameter("@FileName", fileName);
		d.AddParameter("@Comments", DBNull.Value);
		d.AddParameter("@Path", folder);
		d.AddParameter("@FileID", u.DBValue(u.OverrideBlank(null)));
		d.AddParameter("@Size", fileSize);
		// The flag records whether this company's WebDAV options use safe file names, matching the
		// rewrite applied in postHandler.
		d.AddParameter("@SafeFileName", serverOptions.useSafeFileName);
	       
		d.ExecNonQuery("sptAttachmentInsertWebDav");
		Int64 lReturnValue = d.ReturnValue;
		
		// Get details to Log Event

		d.RemoveParameters();
		d.AddParameter("@AttachmentKey", lReturnValue);

		DataRow aRow = d.ExecuteDataRow("sptAttachmentGet");

		// The comparison uses the stored AssociatedEntity, which validEntity already mapped to
		// "ProjectRequest" from inputs such as "project request" or "tProjectRequest".
		if(u.OverrideBlank(aRow["AssociatedEntity"]) == "ProjectRequest") {

			// The project request row is read only to supply its RequestID to the log entry.
			DataRow tempRow = dw.GetProjectRequestRow(Convert.ToInt64(u.OverrideBlank(aRow["EntityKey"])));

			// Log Event
		   
			dw.LogEvent(
				companyKey,
				userKey,
				"Project Request",
				u.OverrideBlank(aRow["EntityKey"], 0L, ""),
				"File Uploaded",
				0,
				"Attachment '" + u.OverrideBlank(aRow["FileName"]) + "' was added.",
				Convert.ToString(tempRow["RequestID"]),
				"",
				0);
		}


	    }

            /// <summary>
            /// Removes spaces and lowercases the name, then maps it, with or without a leading "t",
            /// to one canonical name. For example, "Project Note" becomes "projectnote" and then
            /// "ProjectNote". Empty input returns "" and any unlisted name returns "INVALID".
            /// </summary>
            private string validEntity(string entity) {

		string valid = "";

		if(entity == "") {
			return valid;
		}

		entity = entity.Replace(" ","").ToLower();

		switch(entity) {

		        case "approvalitem":

		        case "tapprovalitem": 

			    valid = "ApprovalItem";
			    break;

			case "approvalitemreply":

		        case "tapprovalitemreply":

			    valid = "ApprovalItemReply";
			    break;

			case "calendar":

		        case "tcalendar":

			    valid = "Calendar";
			    break;

			case "expensereceipt":

		        case "texpensereceipt":

			    valid = "ExpenseReceipt";
			    break;

			case "forms":

		        case "tforms":

			    valid = "Forms";
			    break;

			case "lead": 

		        case "tlead": 

			    valid = "Lead"; 
			    break;

			case "message":

		        case "tmessage":

			    valid = "Message";
			    break; 

			case "projectnote":

		        case "tprojectnote":

			    valid = "ProjectNote";
			    break;

			case "projectrequest":
 
		        case "tprojectrequest":

			    valid = "ProjectRequest";
			    break;

			case "quotereply":

		        case "tquotereply":

			    valid = "QuoteReply";
			    break;

			case "quotes":

		        case "tquotes":

			    valid = "Quotes";
			    break;

			// From here on, most canonical names keep the "t" prefix (for example "activity" maps
			// to "tActivity"), unlike the earlier entries such as "Task".
			case "activity":

		        case "tactivity":

			    valid = "tActivity";
			    break;

			case "task":

		        case "ttask":

			    valid = "Task";
			    break;

			case "taskassignment":

		        case "ttaskassignment":

			    valid = "TaskAssignment";
			    break;

			case "ccentry":

		        case "tccentry":

			    valid = "tCCEntry";
			    break;

			case "change":

		        case "tchange":

			    valid = "tChange";
			    break;

			case "check":

		        case "tcheck":

			    valid = "tCheck";
			    break;

			case "company":

		        case "tcompany":

			    valid = "tCompany";
			    break;

			case "journalentry":

		        case "tjournalentry":

			    valid = "tJournalEntry";
			    break;

			case "payment":

		        case "tpayment":

			    valid = "tPayment";
			    break;

			case "purchaseorder":

		        case "tpurchaseorder":

			    valid = "tPurchaseOrder";
			    break;

			case "reviewcomment":

		        case "treviewcomment":

			    valid = "tReviewComment"; 
			    break;

			case "user":

		        case "tuser":

			    valid = "tUser";
			    break;

			case "voucher":

		        case "tvoucher":

			    valid = "tVoucher";
			    break;

			case "voucherdetail":

		        case "tvoucherdetail":

			    valid = "tVoucherDetail"; 
			    break;

			// Any name not listed falls through to "INVALID", which postHandler reports as -505.
			default:

			    valid = "INVALID";
			    break;
		}

		return valid;

	    }


        }
    }
}
