/*
 * Handles team setup for a company: looking up team members, loading teams with their members,
 * saving and deleting teams, adding and removing members, an EDI path that combines a save with a
 * member insert, and import checks. Each public entry point calls initRequest first and returns
 * the existing response if it fails, and the write paths require the adminsetup_globaloptionslists
 * right. updateEDI builds its own RemoteObjectRequest, calls updateTeam and insertTeamUser in
 * turn, and then reads the member table that insertTeamUser left in the response.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.Utility;


namespace MELVOTRO.Modules.Admin.Company
{
	public class Team : RemoteObjectHandler, IValidation
	{
		public ASObject getTeamUserData(ASObject request)
		{
			if(!initRequest(request)) return response;
			
			DataTable table = null;
			// A null Entity converts to an empty string and takes the default branch. The match
			// ignores case because of ToUpper, but the procedure gets the value as sent, e.g.
			// "email" matches EMAIL and is passed on as "email".
			string entity = Convert.ToString(parms["Entity"]).ToUpper();

			switch(entity)
			{
				case "EMAIL" :
				case "USERID" :
				case "USERKEY" :

					d.RemoveParameters(); 
					d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
					d.AddParameter("@Entity", u.OverrideBlank(parms["Entity"]), ParameterDir.Input);
					d.AddParameter("@EntityKey", u.OverrideBlank(parms["EntityKey"]), ParameterDir.Input);
					table = d.ExecuteDataTable("sptTeamUserGetByEntity");
					break;
				// Any other entity lists the members of the team given by TeamKey, with a blank
				// key sent as 0.
				default:
					d.RemoveParameters();
					d.AddParameter("@TeamKey", u.OverrideBlank(parms["TeamKey"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
					table = d.ExecuteDataTable("sptTeamUserGetList");
					break;
			}

            addTable(table);

            return setResponse();
		}
		
		/// <summary>
		/// Passes only the company key to sptTeamUserGetAll; unlike loadTeams there is no access
		/// check.
		/// </summary>
		public ASObject getTeamUserList(ASObject request)
		{
			if(!initRequest(request)) return response;

			d.RemoveParameters(); 
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			DataTable table = d.ExecuteDataTable("sptTeamUserGetAll");	
			addTable(table);
			return setResponse();
		}

		public ASObject loadTeams(ASObject request)
		{
			if(!initRequest(request)) return response;
			if (!checkAccess("", 0, "adminsetup_globaloptionslists")) return setResponseAccessDenied();

			packageSetup(data, "", "", "ProjectNumStyle");

			d.RemoveParameters(); 
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			DataSet ds = d.ExecuteDataset("sptTeamGetAllDetails");

			// The procedure must return at least two tables: the first becomes the team list and
			// the second the team members.
			addTable(ds.Tables[0], "list");
			addTable(ds.Tables[1], "users");

			return setResponse();
		}

		public ASObject updateTeam(ASObject request)
		{
			if(!initRequest(request)) return response;
			if (!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();

			long teamKey = -1;
			long userKey = Convert.ToInt64(u.OverrideBlank(parms["TeamKey"], ((long)0), ""));

			try
			{
				d.RemoveParameters(); 
				d.AddParameter("@TeamKey", u.OverrideBlank(parms["TeamKey"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
				d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
				d.AddParameter("@TeamName", u.DBValue(parms["TeamName"]), ParameterDir.Input);
				d.AddParameter("@Active", u.OverrideBlank(parms["Active"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
				d.ExecNonQuery("sptTeamUpdate"); 
				// The return value is stored as teamKey; only -1 is turned into a message
				// (duplicate team name), and other negative values add no error. Exceptions are
				// recorded as a row error and the response is still returned.
				teamKey = d.ReturnValue;
				if(teamKey < 0) 
				{
					switch(teamKey)
					{
						case -1:
							appendError("A duplicate Team Name is preventing this record from being saved.","row");
							break;
					}
				}

			}
			catch(Exception x)
			{ 
				appendError(x.Message, "row");
			}

			return setResponse();
		}

		private long updateTeamLine(ASObject item)
		{
			d.RemoveParameters(); 
			d.AddParameter("@TeamKey", u.OverrideBlank(item["TeamKey"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@TeamName", u.DBValue(item["TeamName"]), ParameterDir.Input);
			d.AddParameter("@Active", u.OverrideBlank(item["Active"], ((long)0), ""), ParameterDir.Input);

			d.ExecNonQuery("sptTeamUpdate"); 
			
			d.ExecNonQuery("sptTeamUpdate");
			if(d.ReturnValue < 0) 
			{
				switch(d.ReturnValue)
				{
					case -1:
						appendError((d.ReturnValue-1).ToString(),"row",Convert.ToString(item["DepartmentKey"]),"adminDepartment");
						break;
				}
				
			}
			return 0; 
		
		}

		public ASObject deleteTeam(ASObject request)
		{
			if(!initRequest(request)) return response;
			if (!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();

			d.RemoveParameters(); 
			d.AddParameter("@TeamKey", parms["TeamKey"]);
			d.AddParameter("@SetActive", DBNull.Value);
			d.ExecNonQuery("sptTeamDelete");
			
			// Failures are reported as the return value minus one, so a -1 from the procedure is
			// recorded as -2.
			if(d.ReturnValue < 0) 
			{
				appendError((d.ReturnValue-1).ToString(),"row",Convert.ToString(parms["TeamKey"]),"adminDepartment");
			}
			return setResponse();		
		}

		public ASObject deleteTeamUser(ASObject request)
		{
			if(!initRequest(request)) return response;
			if (!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();

			// Removes one user from one team and reports a failure with the same minus-one code as
			// deleteTeam.
			d.RemoveParameters(); 
			d.AddParameter("@TeamKey", parms["TeamKey"]);
			d.AddParameter("@UserKey", parms["UserKey"]);
			d.ExecNonQuery("sptTeamUserDelete");

			if(d.ReturnValue < 0) 
			{
				appendError((d.ReturnValue-1).ToString(),"row",Convert.ToString(parms["TeamKey"]),"adminDepartment");
			}
			return setResponse();						
		}
		
		public ASObject insertTeamUser(ASObject request)
		{
			if(!initRequest(request)) return response;
			if (!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();
			
			// Each user entry with a DBNull UserKey is skipped; the others are inserted one at a
			// time into the team given by teamKey.
			Array users = (Array)parms["users"];
			long teamKey = Convert.ToInt64(u.OverrideBlank(parms["teamKey"]));

			if(users != null)
			{
				foreach(ASObject user in users)
				{					
					if(!user["UserKey"].Equals((DBNull.Value)))
					{
						long userKey = Convert.ToInt64(user["UserKey"]);
						d.RemoveParameters();	
						d.AddParameter("@TeamKey", teamKey);
						d.AddParameter("@UserKey", userKey);
						d.ExecNonQuery("sptTeamUserInsert");
					}
				}
			}

			// Only the return value left by the last executed insert is checked; on success the
			// team's member list is reloaded into data under users.
			long validationCode = d.ReturnValue;

			if(d.ReturnValue < 0) 
			{
				appendError((d.ReturnValue-1).ToString(),"row",Convert.ToString(parms["TeamKey"]),"adminTeam");
			}
            else
            {
				d.RemoveParameters();
				d.AddParameter("@TeamKey", teamKey);
				DataTable table = d.ExecuteDataTable("sptTeamUserGetList");	
				addTable(table, "users");
			}
						
			return setResponse();
		}

		/// <summary>
		/// Adds one user to a team named in the Team object, first saving the team through
		/// updateTeam when the request's teamKey is blank or not positive. The team key used for
		/// the insert always comes from f.ValidTeamName for the team name, called after that
		/// optional save.
		/// </summary>
		public ASObject updateEDI(ASObject request)
		{
			if(!initRequest(request)) return response;
			
			RemoteObjectRequest req = new RemoteObjectRequest(companyKey, userKey);
			ASObject user1 = new ASObject();
			ASObject[] archArr;
			long tk;
			string name;
			int active, uk;

			ASObject team = (ASObject)parms["Team"];
			uk = Convert.ToInt32(team["UserKey"]);
			name = Convert.ToString(team["TeamName"]);

			//  if we are not updating the team, get the team key for working with teamUsers and insert the new team if it doesnt exist
			if(u.OverrideBlank(parms["teamKey"], ((long)0), "") <= 0) {
				tk = Convert.ToInt64(team["teamKey"]);
				active = Convert.ToInt32(team["Active"]);
				
				req.addParam("TeamKey", tk);
				req.addParam("TeamName", name);
				req.addParam("Active", active);
				updateTeam(req);
			}
			
			//  insert the teamUser into the team
			user1.Add("UserKey", uk);
			archArr = new ASObject[1]{user1};
			tk = f.ValidTeamName(companyKey, name);
			req.clearParams();
			req.addParam("users", archArr);
			req.addParam("teamKey", tk);
			response = insertTeamUser(req);

			// return the team key of the team inserted into
			ASObject resData = response.ContainsKey("data") ? response["data"] as ASObject : null;
			DataTable data = (resData != null && resData.ContainsKey("users")) ? resData["users"] as DataTable : null;
			if(data != null && data.Rows.Count > 0)
				response.Add("TeamKey", data.Rows[0]["TeamKey"]);

			return response;
		}
		#region Import

		/// <summary>
		/// Import checks: TeamName up to 200 characters, Active boolean, and UserKey resolved
		/// through f.validUser with the import's company and UserType.Employee, with the result set
		/// as the row's entity key.
		/// </summary>
		public bool prepImport(ref Validation validation)
		{
			int row = 0;

			validation.validLength("TeamName", ((long)200));
			validation.validBoolean("Active", true);
			validation.setEntityKey("UserKey", f.validUser(validation.companyKey, validation.getFieldValue("UserKey"), UserType.Employee,-1) , false);			
			
			return !validation.rowErrorsExist;
		}

		public bool validateData(ref Validation validation)
		{
			// TeamName is the only required field for an imported team row.
			validation.required("TeamName");

			return !validation.rowErrorsExist;
		}
		#endregion
	}
}
