/*
 * Serves API requests for billing groups, with one handler per HTTP verb on top of APIBase. GET
 * decrypts a billingGroupKey from the query string, loads the record through BillingGroup.getData
 * and maps it to camelCase response fields with the key re-encrypted. POST and PUT share one path:
 * each element of parms["array"] is mapped to PascalCase fields, handed to an EDI importer and
 * reported as its own success or error. DELETE runs only when the AllowAPIDeletes app setting is
 * true, and sends the decrypted key as the only deleted item to BillingGroup.updateData.
 */
#region Using directives

using System;
using System.Text.RegularExpressions;
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Web.Security;
using System.Security.Principal;
using System.Security.Cryptography;
using com.TheSilentGroup.Fluorine;
using GALTEVIO;
using GALTEVIO.Framework;
using MELVOTRO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Billing;

#endregion Using directives

namespace WJAPI.API
{
public class BillingGroups : APIBase {
  public BillingGroups(string path) {
    this.path = path;
  }

  public override void deleteHandler() {
    // A missing or unparseable setting falls back to false, so deletes are refused unless the
    // setting is explicitly enabled.
    if(!Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"),false)))
    {
     responseInvalid(); return;
    }
     BillingGroup billingGroupData = new BillingGroup();
     RemoteObjectRequest Params = new RemoteObjectRequest(companyKey,userKey);
     ASObject resData = new ASObject();

     try
     {
        // No query string, an absent key and an empty key all end in the same -504 error code.
        if(request.QueryString.HasKeys()) 
         {
          if (request.QueryString["billingGroupKey"] != null)
           {
            if (request.QueryString["billingGroupKey"].Length > 0)
             {

		           DataManager dm = new DataManager();
               ArrayList dList = new ArrayList();
               ASObject item = new ASObject();

               // The key arrives encrypted and is decrypted before use; it is wrapped as the only
               // entry in the DataManager's deleted items, which updateData receives under the
               // "lines" parameter.
               item["BillingGroupKey"] = Decrypt(request.QueryString["billingGroupKey"]);
               dList.Add(item);

		           dm.deletedItems = dList.ToArray();

               Params.clearParams();
               Params.addParam("lines",dm.toASObject());
               billingGroupData.updateData(Params);
               resData.Add("message","Billing Group Deleted.");
               appendSuccess(resData);
             }             
            else
            { 
             errors.Add("-504");
            }

           }
           else
           {
             errors.Add("-504");
           }

         }
         else
         {
             errors.Add("-504");
         }
     }
     catch(Exception e)
     {
             // Failures in decryption or updateData are reported as a single error carrying the
             // exception message.
             appendError("Unknown error: " + e.Message);
     }
    
  }
  
  public override void getHandler() {
	   ASObject resData = new ASObject();
  	 BillingGroup billingGroupData = new BillingGroup();
		 long billingGroupKey = 0;
     RemoteObjectRequest Params = new RemoteObjectRequest(companyKey,userKey);
     ASObject RData = new ASObject();

     try
     {
	    if(request.QueryString.HasKeys())
      {
		    // With no query string or a blank key, the method adds neither data nor an error.
		    if(u.OverrideBlank(request.QueryString["billingGroupKey"]).Length > 0)
        {
          // Convert.ToInt64 throws if the decrypted text is not numeric; the catch below reports
          // that as an unknown error.
          billingGroupKey = Convert.ToInt64(Decrypt(request.QueryString["billingGroupKey"]));
		      Params.clearParams();
          Params.addParam("billingGroupKey",billingGroupKey);
          resData = billingGroupData.getData(Params);
          // On access denied the loaded result is discarded and only a -905 error is returned.
          if(billingGroupData.accessDenied){
            resData.Clear();
            resData.Add("error",responseErrors(Convert.ToInt32("-905"),"billingGroup"));
            appendError(resData);return;
          }
          data.Add("billingGroup",generateBillingGroupResponse((ASObject)(resData["data"])));
        }
      }
    }
    catch (Exception e)
    {
      appendError("Unknown error: " + e.Message);
    }
  }
  
  public override void postHandler() {
	  
	 EDI edi = new EDI(EDI.ImportType.AdminBillingGroup,companyKey,userKey);
	 ASObject billingGroupData = new ASObject();
	 ASObject resData = new ASObject();
	 ASObject item = new ASObject();
	 
	 // Batch limits: 101 elements are rejected with -900 and TOO_MANY_REQUESTS, 100 pass, and an
	 // empty array gets -901 with BAD_REQUEST; nothing is processed in either rejected case.
	 if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100)) {
		item.Clear();
		item.Add("error",responseErrors(Convert.ToInt32("-900"),"billingGroups"));
		appendError(item);
		setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
		return;
	 }
	 
	 if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0)) {
		item.Clear();
		item.Add("error",responseErrors(Convert.ToInt32("-901"),"billingGroups"));
		appendError(item);
		setupResponse(context, StatusCodes.BAD_REQUEST);
		return;
	 }	 
	 
     foreach(ASObject d in (IEnumerable)parms["array"])
     {
		item = new ASObject();
		resData = new ASObject();
		billingGroupData = new ASObject();
		
		// itemKey is copied only when it is non-blank.
		if(u.OverrideBlank(d["itemKey"]).Length > 0) {
		 addField(billingGroupData, d, "ItemKey", "itemKey", true);
		}

		addBillingGroupFields(billingGroupData, d); 

		// Each element is imported on its own, so a failing element does not stop later ones.
		resData = edi.ProcessData((object)billingGroupData);

		 // An encrypted key is added whenever the importer returns one, even if it also returns
		 // errors.
		 if(resData.ContainsKey("billingGroupKey")) {
		  item.Add("billingGroupKey",Encrypt(Convert.ToString(resData["billingGroupKey"])));
		 }
	 
		 if(resData.ContainsKey("errors")){
		   // gridKey is a shared field that is not reset here, so an element with a blank gridKey
		   // leaves the previous element's value in place.
		   if(u.OverrideBlank(d["gridKey"]).Length > 0){gridKey = Convert.ToString(d["gridKey"]);}
		   item.Add("error",responseErrors(resData, "adminBillingGroup", StatusCodes.BAD_REQUEST));
		   appendError(item);
		  }else{
			// On success the input element is echoed back, not the stored record.
			item.Add("data",d);
			appendSuccess(item);
		}
    }
      
  }
  
  /// <summary>
  /// Does the same as postHandler, with the same 1 to 100 element limit and the same per-element
  /// processing through the EDI importer.
  /// </summary>
  public override void putHandler() {
	  
   EDI edi = new EDI(EDI.ImportType.AdminBillingGroup,companyKey,userKey);
   ASObject billingGroupData = new ASObject();
   ASObject resData = new ASObject();
   ASObject item = new ASObject();
	 
	 if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100)) {
		item.Clear();
		item.Add("error",responseErrors(Convert.ToInt32("-900"),"billingGroups"));
		appendError(item);
		setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
		return;
	 }

	 if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0)) {
		item.Clear();
		item.Add("error",responseErrors(Convert.ToInt32("-901"),"billingGroups"));
		appendError(item);
		setupResponse(context, StatusCodes.BAD_REQUEST);
		return;
	 }
	 
     foreach(ASObject d in (IEnumerable)parms["array"])
     {
		item = new ASObject();
		resData = new ASObject();
		billingGroupData = new ASObject();

		if(u.OverrideBlank(d["itemKey"]).Length > 0) {
		 addField(billingGroupData, d, "ItemKey", "itemKey", true);
		}

		addBillingGroupFields(billingGroupData, d); 

		resData = edi.ProcessData((object)billingGroupData);
     
		 if(resData.ContainsKey("billingGroupKey")) {
		  item.Add("billingGroupKey",Encrypt(Convert.ToString(resData["billingGroupKey"])));
		 }

		 if(resData.ContainsKey("errors")){
		   if(u.OverrideBlank(d["gridKey"]).Length > 0){gridKey = Convert.ToString(d["gridKey"]);}
		   item.Add("error",responseErrors(resData, "adminBillingGroup", StatusCodes.BAD_REQUEST));
		   appendError(item);
		  }else{
			item.Add("data",d);
			appendSuccess(item);
		}
    }

  }
  
  /// <summary>
  /// Translates the API's camelCase input names to the PascalCase field names that the importer
  /// receives, and adds the isImport flag to every record.
  /// </summary>
  void addBillingGroupFields(ASObject billingGroupData, ASObject item) {
      billingGroupData["isImport"] = isImport;       
      addField(billingGroupData, item, "BillingGroupCode", "billingGroupCode");
      addField(billingGroupData, item, "Description", "description");
      addField(billingGroupData, item, "Active", "active");
      addField(billingGroupData, item, "GLCompanyKey", "glCompanyKey");
      addField(billingGroupData, item, "Comments", "comments");
  }
  
  /// <summary>
  /// Expects the getData result to hold the record under "billingGroup"; only the key is encrypted,
  /// and the other fields pass through OverrideBlank.
  /// </summary>
  ASObject generateBillingGroupResponse(ASObject data){
	 ASObject resData = new ASObject();
	 ASObject billingGroup = (ASObject)data["billingGroup"];

     resData.Add("billingGroupKey",Encrypt(Convert.ToString(billingGroup["BillingGroupKey"])));
     resData.Add("glCompanyKey",u.OverrideBlank(billingGroup["GLCompanyKey"]));
     resData.Add("billingGroupCode",u.OverrideBlank(billingGroup["BillingGroupCode"]));
     resData.Add("description",u.OverrideBlank(billingGroup["Description"]));
     resData.Add("active",u.OverrideBlank(billingGroup["Active"]));
     resData.Add("comments",u.OverrideBlank(billingGroup["Comments"]));
	   return resData;
  }
    
}




}
