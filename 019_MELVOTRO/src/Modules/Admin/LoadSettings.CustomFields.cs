/*
 * Loads a company's active custom field definitions and field sets for one associated entity. It
 * runs two text queries through d and passes each result to addTable under a name built from the
 * entity. The second query flattens every field set together with its member fields into rows.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
	public partial class LoadSettings : GALTEVIO.Framework.RemoteObjectHandler
	{
		protected ASObject mhTasks = new ASObject();
		protected ASObject mhProjects = new ASObject();
		protected ASObject mhFieldDefs = new ASObject();
		protected ASObject mhFieldSets = new ASObject();
		public System.Text.StringBuilder msbStatus = new System.Text.StringBuilder();
		ASObject reportGroupKeymap = new ASObject();
		protected void CustomFieldRefresh(long CompanyKey, string AssociatedEntity)
		{
			// Doubling single quotes keeps a name such as O'Neil inside the SQL string literal. A
			// null entity becomes an empty string, so the query can still be built.
			string ls_Entity = (AssociatedEntity ?? "").Replace("'", "''");
			string ls_SQL = "Select * from tFieldDef (nolock) ";
			ls_SQL = ls_SQL + " where OwnerEntityKey = " + CompanyKey.ToString();
			ls_SQL = ls_SQL + " And AssociatedEntity = '" + ls_Entity + "' ";
			ls_SQL += " and Active = 1 ";

			// The table name uses the raw AssociatedEntity, not the escaped one. For "Project"
			// this gives "FieldDefProject", and a null entity gives "FieldDef".
			addTable(d.ExecuteDataTable(CommandType.Text, ls_SQL), "FieldDef" + AssociatedEntity, "");

			ls_SQL = "select fs.FieldSetKey, fs.FieldSetName ";
			ls_SQL += " , isnull(fsf.FieldDefKey, 0) as FieldDefKey ";
			ls_SQL += " , isnull(fsf.DisplayOrder, 0) as DisplayOrder ";
			ls_SQL += " from tFieldSet fs (nolock) ";
			// The left outer join keeps field sets that have no fields. isnull turns their missing
			// key and order into 0, so an empty set comes back as one row with FieldDefKey 0.
			ls_SQL += " left outer join tFieldSetField fsf (nolock) ";
			ls_SQL += " on fs.FieldSetKey = fsf.FieldSetKey ";

			ls_SQL = ls_SQL + " where fs.OwnerEntityKey = " + CompanyKey.ToString();
			ls_SQL = ls_SQL + " and  fs.AssociatedEntity = '" + ls_Entity + "' ";
			ls_SQL += " and  fs.Active = 1 ";

			addTable(d.ExecuteDataTable(CommandType.Text, ls_SQL), "FieldSet" + AssociatedEntity, "");
		}


	}
}
