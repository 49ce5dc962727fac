' Serves remote requests for marketing lists: reading a list with its user and lead tables, saving
' a list and its added or removed members, copying a list, and exporting rows to a CSV file under
' report_files. Each public function does its work only when initRequest returns True, fills the
' inherited data collection, calls setEndTime, and returns response either way. Update and copy
' read the saved list's key from d.ReturnValue after the call, and the caller gets that key back.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Text
Imports GALTEVIO.Framework

Namespace sales
Public Class MarketingList
  Inherits RemoteObjectHandler

  Public Function getList(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) Then

      Dim listKey As Long = u.OverrideBlank(parms("MarketingListKey"), 0L, "")

      d.RemoveParameters(False)
      d.AddParameter("@MarketingListKey", listKey, 0, 0)

      Dim ds As DataSet = d.ExecuteDataset("sptMarketingListGet")

      ' Table order matters: result tables 0, 1 and 2 become list, userList and userLeadList, so
      ' reordering the results swaps these keys.
      data.Add("list", ds.Tables(0))
      data.Add("userList", ds.Tables(1))
      data.Add("userLeadList", ds.Tables(2))

      setEndTime()

    End If

    Return response

  End Function

  Public Function updateList(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) Then

      Dim listObject As ASObject = parms("MarketingList")

      d.RemoveParameters(False)
      d.AddParameter("@MarketingListKey", u.OverrideNull(listObject("MarketingListKey"), 0L), 0, 0)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@ListName", u.DBValue(listObject("ListName")), 0, 0)
      d.AddParameter("@ListID", u.DBValue(listObject("ListID")), 0, 0)
      d.AddParameter("@ColumnDef", SqlDbType.Text, u.DBValue(listObject("ColumnDef")))
      d.ExecNonQuery("sptMarketingListUpdate")
    ' The member rows below are written against this returned key, not the key sent in listObject.
    Dim listKey As Long = d.ReturnValue

      data.Add("MarketingListKey", listKey)

      Dim tempList As ASObject = parms("list")
      Dim tempArray As Array
      Dim item As ASObject

      ' insertedItems and deletedItems are both read from the list object; an empty array skips
      ' its loop.
      tempArray = tempList("insertedItems")

      For i As Long = 0 To tempArray.Length - 1

        item = tempArray(i)

        d.RemoveParameters(False)
        d.AddParameter("@MarketingListKey", listKey, 0, 0)
        d.AddParameter("@Entity", item("Entity"), 0, 0)
        d.AddParameter("@EntityKey", item("EntityKey"), 0, 0)
        ' Added members are written with Selected 1 and removed ones below with Selected 0 through
        ' the same call, so a removal is stored as a flag under the current userKey.
        d.AddParameter("@Selected", 1, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.ExecNonQuery("sptMarketingListListUpdate")

      Next

      tempArray = tempList("deletedItems")

      For i As Long = 0 To tempArray.Length - 1

        item = tempArray(i)

        d.RemoveParameters(False)
        d.AddParameter("@MarketingListKey", listKey, 0, 0)
        d.AddParameter("@Entity", item("Entity"), 0, 0)
        d.AddParameter("@EntityKey", item("EntityKey"), 0, 0)
        d.AddParameter("@Selected", 0, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.ExecNonQuery("sptMarketingListListUpdate")

      Next

      setEndTime()

    End If

    Return response

  End Function

  Public Function copyList(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) Then

      ' CLng fails on a non-numeric key.
      Dim listKey As Long = CLng(parms("MarketingListKey"))

      d.RemoveParameters(False)
      d.AddParameter("@MarketingListKey", listKey, 0, 0)
      d.ExecNonQuery("sptMarketingListCopy")
      listKey = d.ReturnValue

      ' The returned key replaces the source key, so the caller receives the copy's key.
      data("MarketingListKey") = listKey

      setEndTime()

    End If

    Return response

  End Function

  Public Function exportList(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) Then

      Dim list As Array = parms("list")
      Dim columns As Array = parms("columns")
      Dim output As StringBuilder = New StringBuilder
      Dim tempString As String = ""

      For i As Long = 0 To columns.Length - 1
        If tempString.Length > 0 Then tempString &= ","
        ' The header joins quoted labels with commas, so labels Name and City give "Name","City".
        tempString += """" + columns(i)("label") + """"
      Next

      output.AppendLine(tempString)

      For i As Long = 0 To list.Length - 1

        tempString = ""

        For j As Long = 0 To columns.Length - 1
          If tempString.Length > 0 Then tempString &= ","
          ' Cells follow the columns order, read from each row by dataField, and inner quotes are
          ' doubled: He said "hi" becomes "He said ""hi""".
          tempString &= """" & Replace(u.OverrideBlank(list(i)(columns(j)("dataField"))), """", """""") & """"
        Next

        output.AppendLine(tempString)

      Next

      Dim uploadPath As String = HttpContext.Current.Server.MapPath("report_files")
      Dim folderName As String = u.UniqueName("")
      ' Spaces, slashes, colons and backslashes are removed, so a listName of Q1 Leads: West gives
      ' Q1LeadsWest.csv.
      Dim fileName As String = Replace(Replace(u.OverrideBlank(parms("listName"), "ExportList") & ".csv", " ", ""), "/", "")

      fileName = Replace(fileName, ":", "")
      fileName = Replace(fileName, "\", "")

      ' The relative path is set before writing, so it is still returned when the folder cannot be
      ' created and an error is appended.
      data("fileName") = "report_files/" & folderName & "/" & fileName

      If u.FolderExists(u.EndsWith(uploadPath, "\") & folderName, True) Then
        u.WriteToFile(u.EndsWith(uploadPath, "\") & folderName & "\" & fileName, output.ToString)
      Else
        appendError("The system was unable to create folder " & u.EndsWith(uploadPath, "\") & folderName, "row", "", "")
      End If

      setEndTime()

    End If

    Return response

  End Function

End Class
End Namespace
