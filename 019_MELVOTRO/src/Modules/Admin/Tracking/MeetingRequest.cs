using System.Collections;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Tracking
{
	/// <summary>
	/// This class contains all the methods use by the [empisite setup] [meeting request] page.
	/// </summary>
	public class MeetingRequest : RemoteObjectHandler
	{
		/// <summary>
		/// Gets the list of all the meeting types of the company.
		/// </summary>
		/// <param name="request">Amf request object.</param>
		/// <returns>ASObject containing the meeting types.</returns>
		public ASObject loadMeetingTypes(ASObject request)
		{	
			// Initialize the request object.
			if(!this.initRequest(request, true, false))
			{
				// Unauthenticated request.
				return this.response;
			}
			else
			{
				// Check Access.
				if(!this.checkAccess("", 0, "adminsetup_meetingrequest", true, false, false, ""))
				{
					// No access.
					return this.setResponseAccessDenied();
				}
				else
				{
					// Check if request is loading for first time.
					if(!this.loaded("loaded")) 
					{
						// Only the first call of a session sets up the package data; later calls
						// skip straight to the query.
						this.packageSetup(this.data, "", "", "", "", "");
					}
					// Get the meeting request types.
					d.RemoveParameters(false);
					// Results are limited to the signed-in user's company, so another company's
					// types are never listed.
					d.AddParameter("@CompanyKey", this.companyKey);
					// Both flags are passed as 1, so field set keys are initialised and only types
					// that use approval are returned.
					d.AddParameter("@InitFieldSetKeys", 1);
					d.AddParameter("@UseApprovalOnly", 1);
					// The rows are returned to the client under the key "list".
					this.addTable(d.ExecuteDataTable("sptCalendarTypeGetList"), "list", "");
					return this.setResponse();
				}
			}
		}

		/// <summary>
		/// Gets the details of the selected meeting type.
		/// </summary>
		/// <param name="request">Amf request object.</param>
		/// <returns>ASObject containing the meeting type details.</returns>
		public ASObject getMeetingType(ASObject request)
		{	
			// Initialize the request object.
			if(!this.initRequest(request, true, false))
			{
				// Unauthenticated request.
				return this.response;
			}
			else
			{
				// Check Access; a meeting type key is checked against the company, as CalendarType.getData does.
				if(!this.checkAccess("tCalendarType", u.OverrideBlank(((Hashtable)this.parms)["calendarTypeKey"], 0, ""), "adminsetup_meetingrequest", true, false, false, ""))
				{
					// No access.
					return this.setResponseAccessDenied();
				}
				else
				{
					// Check if request is loading for first time.
					if(!this.loaded("loaded")) 
					{
						this.packageSetup(this.data, "", "", "", "", "");
					}
					// Get the meeting request type.
					d.RemoveParameters(false);
					// If the client sends no calendarTypeKey or a blank one, the key falls back to
					// 0.
					d.AddParameter("@CalendarTypeKey", u.OverrideBlank(((Hashtable)this.parms)["calendarTypeKey"] ,0, "")); 
					((Hashtable)this.data)["calendarType"] = d.ExecuteASObject("sptCalendarTypeGet");
					return this.setResponse();
				}
			}
		}
	}
}
