/*
 * Turns rows from an ASObject array or a DataTable into a list of small ASObjects for a client,
 * each holding the key under "k", the label under "l", and optionally an id under "i" plus extra
 * named fields. Both packageLookupList overloads first call setComboDefaults to put any "(None)",
 * "All" or "Is Blank" prompt entries at the top. They then add rows parsed from a JSON prompt
 * array through the array overload, and then the real rows, keeping only active ones when an
 * active column is named. initLoadTable runs spInitLoad, and getFolders turns its viewable rows
 * into a comma-separated list of folder keys.
 */
using System;
using System.Data;
using System.Collections;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Framework.Utility  {
  public class LookupUtils {
 
 
#region Public Methods

// Deserialize array from json
public static Array deserializeArray(String json) {

  // Deserialization is delegated to WJsonSerializer, and a new serializer is created on each call.
  GALTEVIO.Framework.Converters.WJsonSerializer ser = new GALTEVIO.Framework.Converters.WJsonSerializer();
  return ser.DeserializeArray(json);

}



// Package a lookup list to send to client
public static Array packageLookupList(Array arr,
  String labelField,
  String keyField,
  String idField = "",
  String additionalFields = "",
  String activeField = "",
  bool promptEmpty = false,
  bool promptAll = false,
  long promptAllValue = 0,
  String promptAllText = "All",
  String promptArrayJSON = ""
) {

  var itemList = new ArrayList();
  ASObject itm;
  // additionalFields is pipe-separated, so "Name|Code" copies both columns under their own names;
  // an empty string still splits into one empty element, which is why the loop below only runs
  // when additionalFields is non-empty.
  String[] addFields = additionalFields.Split('|');
  // When no active column is named, every row counts as active.
  bool test_active = (activeField.Length == 0);
  bool is_active;
  var u = new GALTEVIO.Framework.Utilities();
  // The row limit comes from the MaxLookups app setting, with 500 passed as the fallback value.
  long maxLookups = u.OverrideBlank(u.GetAppSetting("MaxLookups"), 500, "");
  long lookupCounter = 0;

  setComboDefaults(itemList, promptEmpty, promptAll, promptAllValue, promptAllText);

  if(promptArrayJSON.Length > 0) {
    // Prompt rows are packaged with the same field names but with no active filter and no prompt
    // entries of their own.
    itemList.AddRange(packageLookupList(deserializeArray(promptArrayJSON), labelField, keyField, idField, additionalFields));
  }
  
  foreach(ASObject data in arr) {
    if(test_active) {
      is_active = true;
    }
    else {
      // A row counts as active only when its column converts to 1; a null value is replaced by 0,
      // so the row is left out.
      is_active = Convert.ToInt32(u.OverrideNull(data[activeField],0)) == 1;
    }
    
    // The counter is checked before it is incremented and also counts inactive rows. With a limit
    // of 500, counter values 0 through 500 pass, so 501 rows are examined and the loop stops at
    // the 502nd.
    if(lookupCounter > maxLookups) {
      break;
    }
    else {
      lookupCounter++;
    }
    if(is_active) {
      itm = new ASObject();
      itm["k"] = data[keyField];
      itm["l"] = data[labelField];
      if(idField.Length > 0) {
        itm["i"] = data[idField];
      }
      if(additionalFields.Length > 0) {
        foreach(String fld in addFields) {
          itm[fld] = data[fld];
        }
      }
      itemList.Add(itm);
    }
  }
  return itemList.ToArray();
}

// Package a lookup list to send to client
public static Array packageLookupList(DataTable tbl,
  String labelField,
  String keyField,
  String idField = "",
  String additionalFields = "",
  String activeField = "",
  bool promptEmpty = false,
  bool promptAll = false,
  long promptAllValue = 0,
  String promptAllText = "All",
  String promptArrayJSON = "",
  String altLabel = "",
  bool promptBlank = false,
  long promptBlankValue = 0,
  String promptBlankText = "Is Blank"
) {

  // This overload applies no row limit, and it adds an alternative label column and an "Is Blank"
  // prompt.
  var itemList = new ArrayList();
  ASObject itm;
  String[] addFields = additionalFields.Split('|');
  bool test_active = (activeField.Length == 0);
  bool is_active;
  var u = new GALTEVIO.Framework.Utilities();

  setComboDefaults(itemList, promptEmpty, promptAll, promptAllValue, promptAllText, promptBlank, promptBlankValue, promptBlankText);
  
  if(promptArrayJSON.Length > 0) {
    itemList.AddRange(packageLookupList(deserializeArray(promptArrayJSON), labelField, keyField, idField, additionalFields));
  }
  foreach(DataRow r in tbl.Rows) {
    if(test_active) {
      is_active = true;
    }
    else {
      is_active = Convert.ToInt32(u.OverrideNull(r[activeField],0)) == 1;
    }
    if(is_active) {
      itm = new ASObject();
      itm["k"] = r[keyField];
      if(altLabel == "") {
        itm["l"] = r[labelField];
      }
      else {
        // The altLabel column supplies the label only when its value is non-empty; otherwise the
        // labelField column is used.
        if(u.OverrideBlank(r[altLabel],"").Length > 0) {
          itm["l"] = r[altLabel];
        }
        else {
          itm["l"] = r[labelField];
        }
      }
      if(idField.Length > 0) {
        itm["i"] = r[idField];
      }
      if(additionalFields.Length > 0) {
        foreach(String fld in addFields) {
          // Empty names from doubled or trailing pipes, as in "Name||Code", are skipped, so no
          // column lookup is attempted for them.
          if(fld.Length > 0) {
            itm[fld] = r[fld];
          }
        }
      }
      itemList.Add(itm);
    }
  }
  return itemList.ToArray();
}

/// <summary>
/// Entries are appended in a fixed order: "(None)", then All, then Blank. "(None)" uses an
/// empty-string key, while the other two use the caller's numeric values.
/// </summary>
public static void setComboDefaults(
  ArrayList itemList,
  bool promptEmpty,
  bool promptAll,
  long promptAllValue,
  String promptAllText,
  bool promptBlank = false,
  long promptBlankValue = 0,
  String promptBlankText = ""
) {

  ASObject itm = new ASObject();
  if(promptEmpty) {
    itm = new ASObject();
    itm["k"] = "";
    itm["l"] = "(None)";
    itemList.Add(itm);
  }
  if(promptAll) {
    itm = new ASObject();
    itm["k"] = promptAllValue;
    itm["l"] = promptAllText;
    itemList.Add(itm);
  }
  if(promptBlank) {
    itm = new ASObject();
    itm["k"] = promptBlankValue;
    itm["l"] = promptBlankText;
    itemList.Add(itm);
  }
}

public static DataTable initLoadTable(
  String list,
  long userKey,
  long companyKey,
  GALTEVIO.Framework.DAL d = null
) {
  if(d == null) {
    d = new GALTEVIO.Framework.DAL();
  }
  // A DAL passed in by the caller may still carry parameters from earlier calls, so they are
  // cleared before binding.
  d.RemoveParameters();
  d.AddParameter("@List", list);
  // CheckTime is always sent as database null here.
  d.AddParameter("@CheckTime", DBNull.Value);
  d.AddParameter("@CompanyKey", companyKey);
  d.AddParameter("@UserKey", userKey);
  return d.ExecuteDataTable("spInitLoad");
}

public static String getFolders(String list, long companyKey, long userKey, GALTEVIO.Framework.Rights rights, GALTEVIO.Framework.DAL d = null) {
  if(d == null) {
    d = new GALTEVIO.Framework.DAL();
  }
  
  var u = new GALTEVIO.Framework.Utilities();
  String output = "";
  var folders = initLoadTable(list, userKey, companyKey, d).DefaultView;

  if(folders != null) {
    // Only rows with CanView=1 contribute keys; for example, visible folders 4 and 9 give "4,9",
    // and no visible rows give an empty string.
    folders.RowFilter = "CanView=1";
    foreach(DataRowView f in folders) {
      if(output.Length == 0) {
        // A null CMFolderKey is written as "0".
        output += Convert.ToString(u.OverrideNull(f["CMFolderKey"],0));
      }
      else {
        output += "," + Convert.ToString(u.OverrideNull(f["CMFolderKey"],0));
      }
    }
  }
  return output;
}

#endregion

  }
}  
