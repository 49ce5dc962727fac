/*
 * Serves remote requests for the application menu, inheriting request state from
 * RemoteObjectHandler. Each working method first calls initRequest and returns the prepared
 * response if that fails. Otherwise it clears the shared DAL parameters, binds values from parms,
 * runs a stored procedure, attaches any result as "table" with addTable and returns setResponse.
 * Update, add, copy, delete and reorder operations are each gated by checkAccess on the target
 * record. addItem rewrites its data into a create or a copy and then passes it to menuUpdate,
 * which updateMenuItem also uses.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Framework.Utility {
  public class Menu : GALTEVIO.Framework.RemoteObjectHandler {
 
    public ASObject getMenuItems(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
      d.RemoveParameters();
      d.AddParameter("@UserKey", userKey);
      d.AddParameter("@AllItems", u.OverrideBlank(parms["allItems"],0));
      // IncludeFolders is bound only when the request sends 0; a missing value defaults to 1, so
      // in that case the procedure receives no such parameter.
      if(u.OverrideBlank(parms["includeFolders"],1) == 0) {
        d.AddParameter("@IncludeFolders", u.OverrideBlank(parms["includeFolders"],0));
      }
      addTable(d.ExecuteDataTable("sptAppMenuGet"), "table");
      return setResponse();
      }
    }

    public ASObject getTopLevelItems(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
      d.RemoveParameters();
      d.AddParameter("@UserKey", userKey);
      d.AddParameter("@SecurityGroupKey", u.OverrideBlank(parms["SecurityGroupKey"],0));
      addTable(d.ExecuteDataTable("sptAppMenuGetTopLevelItems"), "table");
      return setResponse();
      }
    }

    public ASObject getItems(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
      d.RemoveParameters();
      d.AddParameter("@UserKey", userKey);
      // The folder to list comes from the request's appMenuKey value.
      d.AddParameter("@FolderKey", u.OverrideBlank(parms["appMenuKey"],0));
      addTable(d.ExecuteDataTable("sptAppMenuGetItems"), "table");
      return setResponse();
      }
    }

    public ASObject addToMyMenu(ASObject item) {
      return null;
    }
    public ASObject removeFromMyMenu(ASObject item) {
      return null;
    }
    public ASObject newFolder(ASObject item) {
      return null;
    }
    public ASObject moveItem(ASObject item) {
      return null;
    }

    #region updateMenuItem
    public ASObject updateMenuItem(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        addTable(menuUpdate((ASObject)parms["data"]), "table");
        return setResponse();
      }
    }
    
    private DataTable menuUpdate(ASObject data) {

      // The write goes ahead when the caller has access to the existing item or when the key is 0,
      // meaning a new record. Otherwise null is returned and nothing is written.
      if(checkAccess("tAppMenu", Convert.ToInt64(data["AppMenuKey"]),"",true,false,false) || u.OverrideBlank(data["AppMenuKey"],0) == 0) {
        d.RemoveParameters();
        d.AddParameter("@AppMenuKey", u.OverrideBlank(data["AppMenuKey"],0));
        d.AddParameter("@CompanyKey", companyKey);
        // The stored label comes from the AltLabel field, and EntityKey below comes from
        // SecurityGroupKey.
        d.AddParameter("@Label", u.OverrideBlank(data["AltLabel"]));
        d.AddParameter("@DisplayOrder", u.OverrideBlank(data["DisplayOrder"],1));
        d.AddParameter("@FolderKey", u.OverrideBlank(data["FolderKey"]));
        // Missing values default to entity "SecurityGroup", display order 1 and icon "i-projects".
        d.AddParameter("@Entity", u.OverrideBlank(data["Entity"],"SecurityGroup"));
        d.AddParameter("@EntityKey", u.OverrideBlank(data["SecurityGroupKey"]));
        d.AddParameter("@CopyAppMenuKey", u.OverrideBlank(data["CopyAppMenuKey"],0));
        d.AddParameter("@Icon", u.OverrideBlank(data["Icon"],"i-projects"));
        d.AddParameter("@ActionOptions", u.DBValue(data["ActionOptions"]));
        d.AddParameter("@ActionID", u.DBValue(data["ActionID"]));
        d.AddParameter("@Url", u.DBValue(data["Url"]));
        d.AddParameter("@IconBGColor", u.DBValue(data["IconBGColor"]));
        d.AddParameter("@IconColor", u.DBValue(data["IconColor"]));
        return d.ExecuteDataTable("sptAppMenuUpdate");
      }
      return null;
    }
    #endregion
    #region addItem
    public ASObject addItem(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        var data = new ASObject();
        data = (ASObject)parms["data"];
        // A top-level entry (FolderKey 0) with an empty ActionID is created fresh. Any other entry
        // is treated as a copy of an existing item, which the caller must be allowed to access.
        if(Convert.ToInt32(data["FolderKey"]) == 0
        && ((String)data["ActionID"]) == "") {
          data["CopyAppMenuKey"] = 0;
        }
        else {
          if(!checkAccess("tAppMenu", Convert.ToInt64(data["AppMenuKey"]),"",true,false,false)) {
            // If access is denied, the response is returned without writing anything.
            return setResponse();
          }
          data["CopyAppMenuKey"] = data["AppMenuKey"];
        }
        // Zeroing the key makes menuUpdate take its create path, while CopyAppMenuKey keeps the
        // source item's key.
        data["AppMenuKey"] = 0;
        addTable(menuUpdate(data), "table");
        return setResponse();
      }
    }
    #endregion

    #region copyItem
    public ASObject copyItem(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        // Permission is checked only against the target security group, not against the source.
        if(checkAccess("tSecurityGroup", Convert.ToInt64(parms["copyTo"]))) {
          d.RemoveParameters();
          d.AddParameter("@CopyTo", parms["copyTo"]);
          d.AddParameter("@CopyFrom", parms["copyFrom"]);
          d.AddParameter("@CompanyKey", companyKey);
          d.ExecNonQuery("sptAppMenuCopy");    
        }
        return setResponse();
      }
    }
    #endregion

    #region deleteFolder
    public ASObject deleteFolder(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        if(checkAccess("tAppMenu", Convert.ToInt64(parms["AppMenuKey"]))) {
          d.RemoveParameters();
          // -1 is bound when the key is blank.
          d.AddParameter("@AppMenuKey", u.OverrideBlank(parms["AppMenuKey"],-1));
          d.AddParameter("@CompanyKey", companyKey);
          addTable(d.ExecuteDataTable("sptAppMenuDelete"), "table");
        }
        return setResponse();
      }
    }
    #endregion
    
    #region updateDisplayOrder
    public ASObject updateDisplayOrder(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        object[] lst = (object[])parms["data"];
        ASObject a;
        // An item's new order is its position in the submitted array plus one.
        for(int x = 0; x < lst.Length; x++) {
          a = (ASObject)lst[x];
          // Denied items are skipped but still use up their position; for three items with the
          // second denied, the others get orders 1 and 3.
          if(!checkAccess("tAppMenu", Convert.ToInt64(a["AppMenuKey"]))) {
            continue;
          }
          d.RemoveParameters();
          d.AddParameter("@AppMenuKey", a["AppMenuKey"]);
          d.AddParameter("@DisplayOrder", (long)(x + 1));
          d.AddParameter("@CompanyKey", companyKey);
          d.ExecNonQuery("sptAppMenuDisplayOrderUpdate");
        }
        return setResponse();
      }
    }
    #endregion
    
    #region getIcons
    public ASObject getIcons(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        d.RemoveParameters();
        d.ExecNonQuery("sptAppMenuGetIcons");
        addTable(d.ExecuteDataTable("sptAppMenuGetIcons"), "table");
        return setResponse();
      }
    }
    #endregion
    
    #region getMenuItem
    public ASObject getMenuItem(ASObject request) {
      if(!initRequest(request)) {
        return response;
      }
      else {
        d.RemoveParameters();
        d.AddParameter("AppMenuKey", u.OverrideBlank(parms["menuKey"],0));
        DataTable tbl = d.ExecuteDataTable("sptAppMenuGetItem");
        // A URL may contain a placeholder such as "[[UserKey,Email]]", whose comma-separated names
        // are columns of the current user's row.
        if(u.OverrideBlank(tbl.Rows[0]["Url"]).Contains("[[")) {
          DataRow current_login = f.GetUserRow(userKey);
          int snip_start = u.OverrideBlank(tbl.Rows[0]["Url"]).IndexOf("[[");
          int snip_end = u.OverrideBlank(tbl.Rows[0]["Url"]).LastIndexOf("]]");
          // The text between the first "[[" and the last "]]" is taken, so only one placeholder
          // span per URL is handled.
          String toreplace = u.OverrideBlank(tbl.Rows[0]["Url"]).Substring(snip_start + 2, snip_end - (snip_start + 2));
          String[] pieces = toreplace.Split(',');
          String new_address = "";
          for(int x = 0; x < pieces.Length; x++) {
            if(x == 0) {
              // For values 5 and a@b, the placeholder becomes "UserKey=5&Email=a@b": the first
              // pair has no leading "&" and each later pair does.
              new_address = new_address + pieces[x] + "=" +  u.OverrideBlank(current_login[pieces[x]]);
            }
            else {
              new_address = new_address + "&" + pieces[x] + "=" + u.OverrideBlank(current_login[pieces[x]]);
            }            
          }
          // Only the first row's Url is rewritten in the table that is returned.
          tbl.Rows[0]["Url"] = u.OverrideBlank(tbl.Rows[0]["Url"]).Replace("[[" + toreplace + "]]", new_address);
        }
        addTable(tbl, "table");
        return setResponse();
      }
    }
    #endregion
  }
}  
