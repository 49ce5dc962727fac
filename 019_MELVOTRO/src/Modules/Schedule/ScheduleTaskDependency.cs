/*
 * Previews how new planned dates or a new duration for one task would ripple to other tasks.
 * getRippleEffect reads a task key and three optional plan values from the request, passes those
 * that parse to the sptTaskDependencyPreview call, and returns its rows as affectedTasks with a
 * taskCount.
 */
using System;
using System.Data;
using System.Collections;
namespace MELVOTRO.Modules.Schedule{
	public class ScheduleTaskDependency : GALTEVIO.Framework.RemoteObjectHandler{
		public com.TheSilentGroup.Fluorine.ASObject getRippleEffect(com.TheSilentGroup.Fluorine.ASObject request) {
			// If initRequest returns false, response is returned as it stands.
			if(!initRequest(request, true, false)) return response;
			long taskKey = u.OverrideBlank(((System.Collections.Hashtable)parms)["taskKey"],0L,"");
			DateTime? newPlanComplete = null;
			DateTime? newPlanStart = null;
			int? newPlanDuration = null;
			// Missing, empty or unconvertible values stay null; the empty catch means bad input
			// drops that parameter instead of failing the call.
			if(((System.Collections.Hashtable)parms)["newPlanComplete"]!=null && ((System.Collections.Hashtable)parms)["newPlanComplete"].ToString()!=""){
				try{
					newPlanComplete = Convert.ToDateTime(((System.Collections.Hashtable)parms)["newPlanComplete"]);
				}catch{}
			}
			if(((System.Collections.Hashtable)parms)["newPlanStart"]!=null && ((System.Collections.Hashtable)parms)["newPlanStart"].ToString()!=""){
				try{
					newPlanStart = Convert.ToDateTime(((System.Collections.Hashtable)parms)["newPlanStart"]);
				}catch{}
			}
			if(((System.Collections.Hashtable)parms)["newPlanDuration"]!=null && ((System.Collections.Hashtable)parms)["newPlanDuration"].ToString()!=""){
				try{
					newPlanDuration = Convert.ToInt32(((System.Collections.Hashtable)parms)["newPlanDuration"]);
				}catch{}
			}
			d.RemoveParameters(false);
			d.AddParameter("@TaskKey", taskKey);
			// For example, sending only newPlanDuration "5" adds just @TaskKey and
			// @NewPlanDuration, the latter as a long.
			if(newPlanComplete.HasValue){
				d.AddParameter("@NewPlanComplete", newPlanComplete.Value);
			}
			if(newPlanStart.HasValue){
				d.AddParameter("@NewPlanStart", newPlanStart.Value);
			}
			if(newPlanDuration.HasValue){
				d.AddParameter("@NewPlanDuration", (long)newPlanDuration.Value);
			}
			System.Data.DataTable rippleData = d.ExecuteDataTable("sptTaskDependencyPreview");
			// Null and zero-row results both yield an empty affectedTasks table and a taskCount of
			// 0.
			if(rippleData != null && rippleData.Rows.Count > 0){
				addTable(rippleData, "affectedTasks", "");
				((System.Collections.Hashtable)data)["taskCount"] = rippleData.Rows.Count;
			}else{
		((System.Collections.Hashtable)data)["affectedTasks"] = new System.Data.DataTable();
				((System.Collections.Hashtable)data)["taskCount"] = 0;
			}
			return setResponse();
  		}
	}
}
