/*
 
    API/CustomField.cs
 
    This file defines the CustomField class which inherits and implements the APIBase
    abstract.  See the APIBase.cs for details on the APIBase class.
 
 */

using System;
using System.Data;
using System.IO;
using System.Collections;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    /*
     
        class CustomField
     * 
        This class implements the CustomField endpoint.
        An endpoint is a resource (noun) with which the remote client interacts.
     
     */
    public class CustomField : APIBase
    {

        /*
     
            function CustomField()
         * 
            This is the default constructor function for the CustomField object; it is
            required in order to instantiate an object for an endpoint

            Parameters:
                path (string) - This passes the path from the URL specific to this endpoint into the
                                object.
            Returns: N/A

            Assigns path passed to the this.path variable common to all APIBase endpoints
     
         */
        public CustomField(string path)
        {
            this.path = path;
        }

        /*
     
            function getHandler()
         * 
            This method handles the GET requests from the client

            Parameters: N/A
            Local Variables:
                    resp - ASObject, implemented as a hash table under the hood
                    cf - CustomFields object which provides access to the
                         custom field definitions
                    fields - ArrayList holding each individual custom field returned
                    entity - String containing the requested entity name
                    ro - RemoteObjectRequest for the current company and user
                    args - not used
                    fdata - The field definitions for the requested entity
                    f - The individual field definition in each iteration of the loop
						iterating through fdata
                    fd - ASObject of the individual field data returned to the client

             Returns: N/A
     
         */
        public override void getHandler()
        {

            ASObject resp = new ASObject();
            CustomFields cf = new CustomFields();
            ASObject fd;
            ArrayList fields = new ArrayList(300);
            string entity = "";
            RemoteObjectRequest ro = new RemoteObjectRequest(this.companyKey, this.userKey);
            ASObject args = new ASObject();
            DataTable fdata = new DataTable();

            try
            {
                if (request.QueryString.HasKeys())
                {
                    if (u.OverrideBlank(request.QueryString["entity"]).Length > 0)
                    {
						entity = request.QueryString["entity"];
						
						fdata = cf.getFieldDefinitions(companyKey, entity, -1);
						
						// Iterate through every field definition
						foreach (DataRow f in fdata.Rows)
						{

						  if (((System.Convert.ToInt32(f["DisplayType"]) == 8)))
						  {
							  // Skip blank placeholder fields
							  continue;
						  }


						  fd = new ASObject();
						  fd.Add("key", "CF_" + entity + "_" + f["FieldName"]);
						  fd.Add("label", f["Caption"]);
						  fd.Add("require", f["Required"]);

						  if ((System.Convert.ToBoolean(f["Required"])))
						  {
							  fd.Add("required", 1);
						  }

						  if (f["ValueList"] != null)
						  {
							  if ((f["ValueList"].ToString().Length > 0))
							  {
								  ArrayList choices = new ArrayList();
								  string[] values = f["ValueList"].ToString().Split('|');
								  foreach (var subfield in values)
								  {
									  choices.Add(Convert.ToString(subfield));
								  }

								  fd.Add("choices", choices);
							  }
						  }

						  // Preventing duplicate labels from being added to the return array
						  if (getFieldIndex(fields.ToArray(), fd) == -1)
						      fields.Add(fd);
						  
						}

						data.Add("customFields", fields);

                    }

                }
            }
            catch (Exception e)
            {

                appendError("Unknown error: " + e.Message);
            }
        }
		
		private long getFieldIndex(Array fieldArray, ASObject field, string attribute = "label")
		{
			long index = -1;

		    // Get index of row in fieldArray where label/key attribute matches the
			// specified field's key/label.
			ASObject l_field;
			for(int i = 0; i < fieldArray.Length; i++)
			{
				l_field = (ASObject)fieldArray.GetValue(i);
				if (Object.Equals(l_field[attribute], field[attribute]))
				{
					index = i;
					break;	
				}
			}
			return index;			
		}

        // unimplemented abstract base method
        public override void postHandler()
        {
        }

        // unimplemented abstract base method
        public override void putHandler()
        {
        }

        // unimplemented abstract base method
        public override void deleteHandler()
        {
        }

    }

    public static class ErrorStrings {

        private static ASObject _errMsgs;
        public static ASObject errMsgs
        {
            get
            {
                if (_errMsgs == null)
                {
                    _errMsgs = createMsgObj();
                }
                return _errMsgs;
            }
        }
        private static ASObject createMsgObj()
        {
            Utilities u = new Utilities();
            string stringJsPath = HttpContext.Current.Server.MapPath("~/" + u.AppFolder() + "core/js/Strings.js"); // i.e.: ...www_root/{instance_name}/app/core/js/Strings.js

            string fileData = System.IO.File.ReadAllText(stringJsPath);
            string[] separator = { "ValidationManager.addStrings" };
            string[] entities = fileData.Split(separator, StringSplitOptions.RemoveEmptyEntries);

            string entity = "";
            Hashtable entityMsgs = new Hashtable();
            GALTEVIO.Framework.Converters.WJsonSerializer jserialize = new GALTEVIO.Framework.Converters.WJsonSerializer();

            int start;

            ASObject errMessages = null;
            ASObject returnObject = new ASObject();

            foreach (string entityLine in entities) {
                if (entityLine.Length >= 3) // array size corresponds to key name length; if we have less than 3 characters, it's just noise (empty string, etc)
                {
                    try
                    {
                        start = entityLine.IndexOf("'", 2);
                        entity = entityLine.Substring(2, start-2); // 2 is the starting position
                        if (entityLine.Length >= start + 2)
                        {
                            errMessages = jserialize.DeserializeObject(entityLine.Substring(start + 2));
                        }
                        if (errMessages != null)
                        {
                            returnObject[entity] = errMessages;
                        }
                    }
                    catch (Exception)
                    {
                        // skip this piece of data; it's invalid JSON presumably
                    }
                }
            }

            return returnObject;
        }

        public static string getErrorString(string entity, int errNumber)
        {
            ASObject entityHash = (ASObject)errMsgs[entity];
            if(entityHash != null)
            {
                Utilities u = new Utilities();
                return u.OverrideBlank(entityHash[errNumber.ToString()]);
            }      
            else
            {
                return "";
            }
        }
    }
}
