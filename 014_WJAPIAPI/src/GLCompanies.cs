/*
 * Serves the GL company resource over HTTP. GET returns one company, looked up by an encrypted
 * key, or the whole list. POST and PUT send each item of a JSON array through an EDI import and
 * record a success or an error for each item. DELETE removes one company, but only when an app
 * setting allows it. The handlers share base-class state (request, parms, data, errors, gridKey,
 * context, companyKey, userKey), and addEntityFields converts each client item into the field
 * names the import expects.
 */
using System;
using System.Web;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.GL;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public class GLCompanies : APIBase
    {

        /// <summary>
        /// Stores the resource path on the inherited field.
        /// </summary>
        public GLCompanies(String path)
        {
            this.path = path;
        }

      public override void deleteHandler()
      {


           // This is a dynamic API so lets turn the App Setting AllowAPIDeletes on to get this feature working.
           Boolean AllowAPIDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
           // Deletes are off unless the AllowAPIDeletes app setting is true, because
           // convertBoolean is given false as its default; a missing or unreadable setting
           // therefore also refuses the call.
           if (AllowAPIDeletes == false)
           {
               responseInvalid();
               return;
           }

           //Variable Declarations
         GLCompany api_ent = new GLCompany();
            // The request object carries the caller's company and user keys into the entity call.
            RemoteObjectRequest params1 = new RemoteObjectRequest(companyKey, userKey);
            ASObject wj_res = new ASObject();

         try {



                        // A non-empty glCompanyKey query value is required; without it, code -504
                        // goes into errors and nothing is deleted.
                        if (request.QueryString.HasKeys() && request.QueryString["glCompanyKey"] != null && request.QueryString["glCompanyKey"].Length > 0)
                        {


                            DataManager ds = new GALTEVIO.Framework.DataManager();


                            params1.clearParams();

                            // Clients only ever see encrypted keys (see Encrypt in postHandler),
                            // so the value is decrypted before use.
                            params1.addParam("glCompanyKey", Decrypt(request.QueryString["glCompanyKey"]));


                            // The returned object is not examined, so the success message is
                            // appended whenever deleteGLCompany returns without throwing.
                            Object r = api_ent.deleteGLCompany(params1);


                            wj_res.Add("message", "Billing Item Deleted.");
                            appendSuccess(wj_res);


                        }
                        else
                        {

                                errors.Add("-504");

                        }



                        } 
                        catch (Exception ex)
                        {
                            // Any exception, including one from Decrypt, becomes an error entry
                            // carrying its message; no status code is set here.
                            appendError("Unknown error: " + ex.Message);

                            
                        } 
                        finally 
                        {

                        }



            }

      public override void getHandler()
      {


           //Variable Declarations
           RemoteObjectRequest params1 = new RemoteObjectRequest(companyKey, userKey);
           ASObject wj_res = new ASObject();
           DataTable dt = new DataTable();
           //Entity instantiation
           GLCompany api_ent = new GLCompany();
           // Results are stored in data under this name for both the single-record and list paths.
           string arrayName = "glCompany";
           long key = 0;
 

         try {

            // If a glCompanyKey is present, only that record is returned; otherwise the full list
            // is loaded.
            if (request.QueryString.HasKeys() && u.OverrideBlank(request.QueryString["glCompanyKey"]).Length > 0)
            {
                // A decrypted value that is not numeric makes Convert.ToInt64 throw, which the
                // catch below reports as an unknown error.
                key = Convert.ToInt64(Decrypt(request.QueryString["glCompanyKey"]));
                // The row's owning table is what gets converted, so the client receives an array
                // of rows, not a single bare object.
                DataRow dr1 = dw.GetGLCompanyRow(key);
                data.Add(arrayName, getArrayListFromDataTable(dr1.Table));
            }
            else

            {


               params1.clearParams();


               ASObject r1 = api_ent.loadGLCompanies(params1);
               // The loader's result is expected to hold r1["data"]["glcompanies"] as a DataTable;
               // a different shape fails the casts and ends in the catch.
               dt = (DataTable)((ASObject)(((ASObject)r1)["data"]))["glcompanies"];
               // With isZap=1 the row list is wrapped in another list, so glCompany becomes a
               // one-element array whose element is the rows array; any other value, or none,
               // returns the rows array directly.
               if (u.OverrideBlank(request.QueryString["isZap"], 0L) == 1)
               {
                  ArrayList a = new System.Collections.ArrayList();
                  a.Add(getArrayListFromDataTable(dt));
                  data.Add(arrayName, a);
               }
               else
               {
                  data.Add(arrayName, getArrayListFromDataTable(dt));
               }
            }
         } 
         catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);

                
            } 
         finally 
         {

            }


		
	    }

      public override void postHandler()
      {

           //Variable Declarations
           EDI ee = new EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.GLCompanies, companyKey, userKey);
            // These are replaced for each item inside the loop, so no response data carries over
            // from one item to the next.
            ASObject wj_res = new ASObject();
            ASObject r = new ASObject();
            ASObject newRequest = new ASObject();
            //Hack for WJQ string instead of object

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {

                // A batch of more than 100 items is rejected whole with -500 and TOO_MANY_REQUESTS
                // before any item is processed; 100 items pass this check, 101 do not.
                wj_res.Clear();
                wj_res.Add("error", responseErrors(Convert.ToInt32("-500"), "glcompanies"));
                appendError(wj_res);
                WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");

            }
            else
            {

                // If Post query string is blank or array size is zero then response with invalid
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {

                    // An empty array is rejected with -501 and BAD_REQUEST.
                    wj_res.Clear();
                    wj_res.Add("error", responseErrors(Convert.ToInt32("-501"), "glcompanies"));
                    appendError(wj_res);
                    WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");


                }
                else
                {


                    // Items are processed one at a time, and a failed item does not stop the ones
                    // after it, so a single response can mix successes and errors.
                    foreach (ASObject p in (IEnumerable)parms["array"])
                    {

                        // clear the wj_error and wj_res Objects.
                        wj_res = new ASObject();
                        r = new ASObject();
                        newRequest = new ASObject();

                        // Merge entity fields with the EDITable Fields
                        addEntityFields(newRequest, p);

                        // Save the ASObject
                        r = ee.ProcessData(newRequest);

                        // Return Reponse with error if Errors
                        if (r.ContainsKey("errors"))
                        {

                            ASObject wj_error = new ASObject();

                            // gridKey is written to the shared field before the error is built and
                            // is never cleared between items, so a later failing item without its
                            // own gridKey still has the previous value in that field.
                            if (u.OverrideBlank(p["gridKey"]).Length > 0)
                            {

                                gridKey = Convert.ToString(p["gridKey"]);

                            }

                            // The whole ProcessData result, which contains the errors, is passed
                            // on so that responseErrors can form this item's error entry.
                            wj_error.Add("error", responseErrors(r, "glcompanies", WJAPI.API.APIBase.StatusCodes.BAD_REQUEST));
                            appendError(wj_error);

                        }
                        else
                        {

                            // Add any Primary Keys to the wj_res Response

                            if (((ASObject)r["data"]).ContainsKey("GLCompanyKey"))
                            {

                                // The new key is encrypted before it is returned, matching the
                                // Decrypt calls in getHandler and deleteHandler.
                                wj_res.Add("glCompanyKey", Encrypt(Convert.ToString(((ASObject)r["data"])["GLCompanyKey"])));

                            }


                            // Add the orignal data to the response if request was successful
                            wj_res.Add("data", p);

                            // Appened the successful response
                            appendSuccess(wj_res);

                        }

                    }
                }
            }
      }

      /// <summary>
      /// Runs the same steps as postHandler: the same EDI import type, the same 100-item and
      /// empty-array checks, and the same per-item handling of results.
      /// </summary>
      public override void putHandler()
      {

         //Variable Declarations
         EDI ee = new EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.GLCompanies, companyKey, userKey);
         ASObject wj_res = new ASObject();
         ASObject r = new ASObject();
            ASObject newRequest = new ASObject();
           //Hack for WJQ string instead of object
      
         if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100)) 
         {
            
            // Oversized batches get the same -500 and TOO_MANY_REQUESTS response as in
            // postHandler.
            wj_res.Clear();
            wj_res.Add("error", responseErrors(Convert.ToInt32("-500"), "glcompanies"));
            appendError(wj_res);
            WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");

         } 
         else {

         // If Post query string is blank or array size is zero then response with invalid
         if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0)) 
         {
            
            // Empty batches get -501 and BAD_REQUEST, as in postHandler.
            wj_res.Clear();
            wj_res.Add("error", responseErrors(Convert.ToInt32("-501"), "glcompanies"));
            appendError(wj_res);
            WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
            
             
         } 
         else {


            // Each item is independent here too; errors and successes are collected in request
            // order.
            foreach(ASObject p in (IEnumerable)parms["array"])
            {
               
                // clear the wj_error and wj_res Objects.
                wj_res = new ASObject();
                r = new ASObject();
                newRequest = new ASObject();

                // Merge entity fields with the EDITable Fields
                addEntityFields(newRequest, p);

                // Save the ASObject
                r = ee.ProcessData(newRequest);

                // Return Reponse with error if Errors
                if (r.ContainsKey("errors"))
                {

                    ASObject wj_error = new ASObject();

                    if (u.OverrideBlank(p["gridKey"]).Length > 0)
                    {

                        // As in postHandler, the shared gridKey is overwritten only when the item
                        // supplies one.
                        gridKey = Convert.ToString(p["gridKey"]);

                    }

                    wj_error.Add("error", responseErrors(r, "glcompanies", WJAPI.API.APIBase.StatusCodes.BAD_REQUEST));
                    appendError(wj_error);

                }
                else
                {

                    // Add any Primary Keys to the wj_res Response

                    if (((ASObject)r["data"]).ContainsKey("GLCompanyKey"))
                    {

                        // Encrypts the new primary key the same way postHandler does.
                        wj_res.Add("glCompanyKey", Encrypt(Convert.ToString(((ASObject)r["data"])["GLCompanyKey"])));

                    }


                    // Add the orignal data to the response if request was successful
                    wj_res.Add("data", p);

                    // Appened the successful response
                    appendSuccess(wj_res);

                }

            }
         }
      }
      }

      /// <summary>
      /// Builds the import request from one client item, using the entity's field names (first name
      /// argument) in place of the client's camelCase names (second name argument).
      /// </summary>
      private void addEntityFields(ASObject dest, Object src)
      {
     
            // isImport is taken from the shared base field and stamped onto every item's request.
            dest["isImport"] = isImport;

      
            addField(dest, (ASObject)src, "BankAccountKey", "bankAccountNumber", false);
            addField(dest, (ASObject)src, "GLCompanyName", "glCompanyName", false);
            addField(dest, (ASObject)src, "GLCompanyID", "glCompanyID", false);
            addField(dest, (ASObject)src, "Active", "active", false);
            // Both addressName and addressKey feed AddressKey; addressKey is applied second and is
            // the only mapping whose last argument is true.
            addField(dest, (ASObject)src, "AddressKey", "addressName", false);
            addField(dest, (ASObject)src, "AddressKey", "addressKey", true);
            addField(dest, (ASObject)src, "Fax", "fax", false);
            addField(dest, (ASObject)src, "PrintedName", "printedName", false);
            addField(dest, (ASObject)src, "Phone", "phone", false);
            addField(dest, (ASObject)src, "EINNumber", "eINNumber", false);
            addField(dest, (ASObject)src, "StateEINNumber", "stateEINNumber", false);
            addField(dest, (ASObject)src, "WebSite", "webSite", false);

      }

    }

}
