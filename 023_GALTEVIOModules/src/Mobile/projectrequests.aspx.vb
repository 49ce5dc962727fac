' Builds and shows a filtered, sorted listing of project requests for the mobile pages. On
' postback, Page_Load reads the status filter, Request ID search text and sort from the posted
' form, then LoadData runs the query from GetSQL and binds the resulting view to PageList. GetSQL
' limits rows to the session's company and the search text, adds a status condition chosen by
' mlFilterKey, and orders by the column GetSafeSort resolves. GetStatusDD renders the status
' options for the same filter key.
Option Strict On
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework.Controls
Namespace Mobile
  Partial Class projectrequests
    Inherits GALTEVIO.Framework.Page
    Protected mdv As DataView
    ''' <summary>
    ''' Stays the hidden class unless LoadData reaches its Populated branch, so an empty or unrun
    ''' query leaves the listing hidden.
    ''' </summary>
    Protected msListingClass As String = "mobListing_hide"

    Protected mlFilterKey As Long = 0

    Protected msProjectRequestSearch As String
    Protected msSort As String = "[Request Type]"

    Private Shared ReadOnly SortColumns As String() = {"RequestKey", "Client ID and Name", "Request ID", "Request Type", "Request Status", "Date Added", "Entered By", "Requested By"}

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

      InitPage("", "")
      MobileHeader.s = s
      mlFilterKey = u.OverrideBlank(Request.Form("FilterKey"), 0L, "")

      If IsPostBack Then
        GetButton("Save", "CommandButton")
        Select Case msCommandButton
          Case "New"
            mbAddMode = True
            ' Redirect ends the response by default, so LoadData is not reached for the New
            ' command.
            Response.Redirect("../requests/add_request.aspx")
          Case Else

        End Select
        ' A blank or unknown posted sort still ends up ordering by [Request Type] through
        ' GetSafeSort.
        msSort = u.OverrideBlank(Request.Form("_sort"))
        msProjectRequestSearch = u.OverrideBlank(Request.Form("ProjectRequestSearch"))
        LoadData()

      End If

      AddField("_sort", msSort)

    End Sub

    Private Sub LoadData()

      d.RemoveParameters(False)

      mdv = d.ExecuteDataView(CommandType.Text, GetSQL)

      If d.Populated Then
        PageList.DataSource = mdv
        msListingClass = "mobListing"
      End If

    End Sub

    Private Function GetSQL() As String

      msProjectRequestSearch = u.DBSafe(msProjectRequestSearch)

      Dim rs As String = "SELECT" & vbCrLf & _
                         "  [RequestKey]," & vbCrLf & _
                         "  [Client ID and Name]," & vbCrLf & _
                         "  [Request ID]," & vbCrLf & _
                         "  [Request Type]," & vbCrLf & _
                         "  [Request Status]," & vbCrLf & _
                         "  [Date Added]," & vbCrLf & _
                         "  [Entered By]," & vbCrLf & _
                         "  [Requested By]" & vbCrLf & _
                         " FROM" & vbCrLf & _
                         "  vListing_Request (nolock)" & vbCrLf & _
                         " WHERE CompanyKey = " & s.CompanyKey & vbCrLf & _
                         "  AND LOWER([Request ID]) Like '%" & msProjectRequestSearch.ToLower & "%'" & vbCrLf

      ' Key 0 (All) and any key above 4 add no status condition.
      If mlFilterKey > 0 Then
        If mlFilterKey = 1 Then
          ' The parentheses keep the OR inside this group so the CompanyKey and search conditions
          ' still apply to both statuses.
          rs &= " And ([Request Status] = 'Not Sent For Approval' " & vbCrLf
          rs &= "  Or  [Request Status] = 'Cancelled') " & vbCrLf
        End If

        If mlFilterKey = 2 Then
          rs &= " And [Request Status]  = 'Sent For Approval' " & vbCrLf
        End If

        If mlFilterKey = 3 Then
          rs &= " And [Request Status]  = 'Rejected' " & vbCrLf
        End If

        If mlFilterKey = 4 Then
          rs &= " And [Request Status]  = 'Approved' " & vbCrLf
        End If
      End If

      rs &= "ORDER BY" & vbCrLf & _
            "	" & GetSafeSort(msSort) & vbCrLf & _
            "OPTION (MAXDOP 1)"

      Return rs
    End Function

    ''' <summary>
    ''' Accepts only column names from SortColumns; e.g. "request status desc" splits into "request
    ''' status" and " DESC", matches "Request Status" and returns "[Request Status] DESC", while an
    ''' unmatched name returns "[Request Type]" and drops the direction.
    ''' </summary>
    Private Function GetSafeSort(ByVal sort As String) As String

      Dim column As String = If(sort, "").Trim
      Dim direction As String = ""

      If column.EndsWith(" DESC", StringComparison.OrdinalIgnoreCase) Then
        direction = " DESC"
        column = column.Substring(0, column.Length - 5).Trim
      ElseIf column.EndsWith(" ASC", StringComparison.OrdinalIgnoreCase) Then
        direction = " ASC"
        column = column.Substring(0, column.Length - 4).Trim
      End If

      ' Strips brackets so a posted "[Date Added]" matches the unbracketed list entry.
      column = column.Trim("["c, "]"c)

      For Each name As String In SortColumns
        If String.Equals(name, column, StringComparison.OrdinalIgnoreCase) Then
          Return "[" & name & "]" & direction
        End If
      Next

      Return "[Request Type]"

    End Function

    Protected Function GetStatusDD() As String

      ' Option values match the mlFilterKey cases tested in GetSQL.
      Dim s As String = "<option value='0'>All</option>" & _
                        "<option value='1'>Not Sent for Approval</option>" & _
                        "<option value='2'>Sent for Approval</option>" & _
                        "<option value='3'>Rejected</option>" & _
                        "<option value='4'>Approved</option>"

      Return u.DDSetSelected(s, CStr(mlFilterKey))

    End Function

  End Class
End Namespace
