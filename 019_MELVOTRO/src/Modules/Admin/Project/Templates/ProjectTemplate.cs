/*
 * Lists the company's project templates, which are projects flagged Template = 1, together with
 * their type name, description and active flag, for the admin screen. Both delete and update
 * return null.
 */
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Project.Templates
{
	public class ProjectTemplate : TransactionEntryBase
	{
		#region Get Methods
		public com.TheSilentGroup.Fluorine.ASObject getList(com.TheSilentGroup.Fluorine.ASObject request)
		{
			if (initRequest(request, true, false) == false) return response;
			
			// Packages the "adminCreateProject" and "projectTemplatesList" setup for the client
			// before the list itself is queried.
			base.packageSetup(data, "", "adminCreateProject", "", "projectTemplatesList", "");

            d.RemoveParameters(false);
            d.AddParameter("@companyKey", companyKey, 0, 0);

            // isnull gives Description "" and Active 1 when they are null, and the left outer join
            // keeps templates with no project type, leaving ProjectTypeName null.
            string sql = "select p.ProjectKey ";
			sql += " ,p.ProjectNumber";
			sql += " ,p.ProjectName";
			sql += " ,pt.ProjectTypeName";
			sql += " ,isnull(p.Description, '') as Description";
			sql += " ,isnull(p.TemplateActive, 1) as Active";
			sql += " from tProject p (NOLOCK)";
			sql += " left outer join tProjectType pt (NOLOCK) on p.ProjectTypeKey = pt.ProjectTypeKey";
			sql += " where p.CompanyKey = @companyKey";
            sql += " and p.Template = 1 ";

            dt = d.ExecuteDataTable(CommandType.Text, sql);

			base.addTable(dt, "projectTemplateList", "");

			return setResponse();
		}


        #endregion

        #region Delete Methods
        public override com.TheSilentGroup.Fluorine.ASObject deleteData(com.TheSilentGroup.Fluorine.ASObject request)
		{
			return null;
		}
		#endregion

		#region Update Methods
		public override com.TheSilentGroup.Fluorine.ASObject updateData(com.TheSilentGroup.Fluorine.ASObject request)
		{		
			return null;
		}
		#endregion
	}
}
