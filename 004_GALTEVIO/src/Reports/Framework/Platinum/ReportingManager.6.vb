' Extends ReportingManager with lookup helpers, a report CSV export, a spreadsheet-link builder
' and a report-detail loader. Each request handler calls initRequest first and returns response if
' that fails. It then reads parms, puts results into data and ends with setResponse(). The export
' and detail methods read report definitions from stored procedures through d. The XML and JSON
' helpers below them are used only by exportView.
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Extensions
Imports System.Web
Imports GALTEVIO.Framework.DAL
Imports System.Xml
Imports System.Text
Imports GALTEVIO.Framework.Converters


Namespace Reports.Framework.Platinum
   Partial Public Class ReportingManager
      Inherits RemoteObjectHandler

      ''' <summary>
      ''' Scans the array in order and returns the first element whose field equals val, or Nothing
      ''' when none match. The comparison is late bound, so a missing field or a non-string value
      ''' follows VB's loose equality rules.
      ''' </summary>
      Public Function findNode(list As Object(), val As String, Optional field As String = "nodeName") As ASObject
         For Each o In list
            If o(field) = val Then
               Return CType(o, ASObject)
            End If
         Next
         Return Nothing
      End Function

      ''' <summary>
      ''' Searches only the direct "children" list of parent, not deeper levels. Every child must be
      ''' an ASObject for the loop cast to succeed.
      ''' </summary>
      Private Function findNode(parent As ASObject, val As String, Optional field As String = "nodeName") As ASObject
         Dim list As ArrayList
         list = parent("children")
         For Each n As ASObject In list
            If n(field) = val Then
               Return n
            End If
         Next
         Return Nothing
      End Function

      ''' <summary>
      ''' Uses the same first-match scan as findNode but only reports whether a match exists.
      ''' </summary>
      Private Function nodeExists(list As ArrayList, val As String, Optional field As String = "nodeName") As Boolean
         For Each node As ASObject In list
            If node(field) = val Then
               Return True
            End If
         Next
         Return False
      End Function

      ''' <summary>
      ''' Shared, so it can run without a manager instance. When no DAL is supplied it creates its
      ''' own.
      ''' </summary>
      Public Shared Function initLoadTable(list As String, userKey As Long, companyKey As Long, Optional d As DAL = Nothing) As DataTable
         If d Is Nothing Then
            d = New DAL
         End If
         ' Clearing parameters first stops anything left on a caller-supplied DAL from being sent
         ' to spInitLoad.
         d.RemoveParameters()
         d.AddParameter("@List", list)
         d.AddParameter("@CheckTime", DBNull.Value)
         d.AddParameter("@CompanyKey", companyKey)
         d.AddParameter("@UserKey", userKey)
         Return d.ExecuteDataTable("spInitLoad")
      End Function

      ''' <summary>
      ''' Turns each element into a compact pair, where k holds the key and l holds the label. For
      ''' example, {ID:5, Name:"Main"} with keyField "ID" and labelField "Name" becomes {k:5,
      ''' l:"Main"}.
      ''' </summary>
      Public Function packageLookupList(arr As Array, labelField As String, keyField As String) As Array
         Dim a = New ArrayList
         Dim o As ASObject

         For Each o In arr
            Dim no As New ASObject
            no!k = o.item(keyField)
            no!l = o.item(labelField)
            a.Add(no)
         Next

         Return a.ToArray
      End Function

      Public Function getKey(request As ASObject) As ASObject

         If Not initRequest(request) Then Return response

         ' The actionID chooses which validator resolves the id. An actionID not listed here
         ' leaves data("key") unset, and the response is still returned.
         Select Case parms("actionID")
            Case "projects.dashboard.dash"
               data("key") = f.ValidProjectNumber(companyKey, parms("id"))
            Case "projects.request.edit"
               data("key") = f.ValidProjectRequestID(companyKey, parms("id"))
            Case "campaigns.dashboard.dash"
               data("key") = f.ValidCampaign(companyKey, 0, parms("id"), 0)
            Case "projects.estimates.edit"
               data("key") = f.ValidEstimate(companyKey, parms("id"), 0)
            Case "purchasing.purchaseorders.edit"
               data("key") = f.validPurchaseOrder(companyKey, parms("id"))
            Case "projects.specs.editSingle"
               data("key") = f.validSpecSheet(companyKey, parms("id"), 0)
         End Select

         Return setResponse()

      End Function

      Public Function exportView(request As ASObject) As ASObject
         If Not initRequest(request) Then Return response

         ' A blank reportKey becomes 0. In that case both blocks below are skipped and an empty
         ' successful response is returned.
         Dim reportKey = CInt(u.OverrideBlank(parms!reportKey, 0))

         If reportKey > 0 Then
            If Not canRunReport(reportKey) Then
               Return MyBase.setResponseAccessDenied()
            End If
         End If

         If reportKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@ReportKey", reportKey)
            ' The single returned row becomes the export. Its column names form the CSV header
            ' line and its values form one data line.
            Dim dr = d.ExecuteDataRow("sptReportGetExport")

            Dim sQuote = """"
            Dim sComma = ","
            Dim rNewLine = System.Environment.NewLine
            Dim header = New StringBuilder
            Dim row = New StringBuilder
            Dim csvValue As String

            ' Get report type
            Dim reportType = CShort(u.OverrideBlank(dr("ReportType"), 1, ""))

            ' Loop through columns and append to csv stream
            For Each c As DataColumn In dr.Table.Columns
               ' Column Name is always a string
               header.Append(sQuote & c.ColumnName & sQuote)
               ' isNumber checks the .NET type name, so only integer, byte and decimal columns are
               ' written without quotes.
               If isNumber(c.DataType.ToString) Then
                  ' The value is a number we will not add quotes
                  row.Append(dr(c.ColumnName))
               Else
                  'Remove custom field nodes from xml
                  If c.ColumnName = "FieldDefinition" Then
                     ' removeCustomFields returns a value that is already quoted and escaped, so
                     ' no quotes are added here.
                     row.Append(removeCustomFields(u.OverrideNull(dr(c.ColumnName), "<fields />"), "field", "fields"))
                  ElseIf c.ColumnName = "ConditionDefinition" Then
                     row.Append(removeCustomFields(u.OverrideNull(dr(c.ColumnName), "<conditions />"), "condition", "conditions"))
                  ElseIf c.ColumnName = "GroupByDefinition" Then
                     ' For report type 3 the column keeps its header entry but its cell is left
                     ' empty; only the separator is written.
                     If reportType = 3 Then
                        'No need to remove anything
                     Else
                        row.Append(removeCustomFields(u.OverrideNull(dr(c.ColumnName), "<groups />"), "group", "groups"))
                     End If
                  ElseIf c.ColumnName = "PivotSettings" Then
                     ' A null PivotSettings value becomes an empty cell rather than the text of
                     ' DBNull.
                     If Not dr(c.ColumnName).Equals(DBNull.Value) Then
                        row.Append(formatJSONForImport(dr(c.ColumnName)))
                     End If
                  Else
                     ' Standard CSV escaping: inner quotes are doubled and the value is wrapped in
                     ' quotes. For example, ab"c becomes "ab""c".
                     row.Append(sQuote & dr(c.ColumnName).ToString.Replace(sQuote, sQuote & sQuote) & sQuote)
                  End If
               End If
               ' A comma is appended after every column, and the last one is trimmed once the loop
               ' ends.
               header.Append(sComma)
               row.Append(sComma)
            Next

            ' Add row to header information to get csv string
            ' Remove last comma
            header.Remove(header.Length - 1, 1)
            row.Remove(row.Length - 1, 1)
            ' The header and the single data row are separated by the platform newline.
            csvValue = header.ToString & rNewLine & row.ToString

            data.Add("fileData", csvValue)

         End If

         Return setResponse()
      End Function

      Public Function copyGoogleLink(request As ASObject) As ASObject
         If Not initRequest(request) Then Return response

         Dim reportKey = CInt(u.OverrideBlank(parms!reportKey, 0))
         Dim dr = f.GetUserRow(userKey)
         ' Both tokens must be non-blank. If either is missing, an error is appended and the
         ' response goes back without googleString.
         If u.OverrideBlank(dr("PublicUserToken"), "") = "" Or u.OverrideBlank(dr("APIAccessToken"), "") = "" Then
            MyBase.appendError("|0|The " & "API user and company tokens must both be created" & "|", "row", "", "")
            Return setResponse()
         End If

         Dim vars = String.Empty
         ' Flattens parms into "key:value^" pairs, so reportKey 12 yields "reportKey:12^". The
         ' nested restrictOptions entries are expanded individually: Nothing values are skipped
         ' and date values are rewritten as short date strings.
         For Each n As DictionaryEntry In parms
            If n.Key = "restrictOptions" Then
               For Each r In n.Value
                  If Not IsNothing(r.value) Then
                     If IsDate(r.Value) Then
                        vars += r.Key.ToString + ":" + Date.Parse(r.Value.ToString).ToShortDateString + "^"
                     Else
                        vars += r.Key.ToString + ":" + r.Value.ToString + "^"
                     End If

                  End If
               Next
            Else
               vars += n.Key.ToString + ":" + n.Value.ToString + "^"
            End If
         Next
         Dim googleFunction = New StringBuilder
         ' The result is a spreadsheet formula of the form
         ' =ImportData("address?linkKey=...&UserToken=...").
         googleFunction.Append("=ImportData(""")
         Dim address As String = u.GetAppSetting("PublicSiteAddress") + "/api/beta1/reports"
         googleFunction.Append(address)
         ' The linkKey is whatever insertUrlForApiReports returns for the serialized parameters,
         ' the public token and an expiry five years from now.
         googleFunction.Append("?linkKey=" + f.insertUrlForApiReports(companyKey, userKey, vars, u.OverrideBlank(dr("PublicUserToken"), ""), Date.Now.AddYears(5)))
         ' The user token is URL-escaped so that reserved characters survive inside the query
         ' string.
         googleFunction.Append("&UserToken=" + System.Uri.EscapeDataString(u.OverrideBlank(dr("PublicUserToken"), "")))
         googleFunction.Append(""")")

         data.Add("googleString", googleFunction.ToString)

         Return setResponse()

      End Function

      'Called from exportView, used to remove all custom fields out of field/condition/groupby definitions
      Private Function removeCustomFields(value As String, nodeName As String, headerName As String) As String
         'remove custom nodes from xml
         Dim xmlToModify As New System.Xml.XmlDocument
         ' LoadXml throws on malformed text. exportView passes an empty root element such as
         ' <fields /> when the column is null.
         xmlToModify.LoadXml(value)

         Dim xmlNodes As XmlNode
         Dim fieldsInXmlNode As XmlNode
         Dim fieldStr As New StringBuilder
         xmlNodes = xmlToModify.DocumentElement
         Dim node
         Dim qs = """"
         Dim qdq = "" & qs & qs & ""

         'First add in temp start node around field xml components
         fieldStr.Append(qs)
         ' The output is rebuilt under a fresh headerName element, so any attributes on the
         ' original root element are not carried over.
         fieldStr.Append("<" & headerName & ">")

         ' The relative XPath selects only direct children of the root named nodeName. Any child
         ' whose name attribute starts with "CF_" is left out, so a field named "CF_Color" is
         ' dropped while "Status" is kept.
         For Each fieldsInXmlNode In xmlNodes.SelectNodes(nodeName)
            node = (u.XMLGetAttrValue(fieldsInXmlNode, "name"))
            If Left(node, 3) <> "CF_" Then
               ' Quotes in each kept node are doubled so the whole XML fits inside one quoted CSV
               ' field.
               fieldStr.Append(fieldsInXmlNode.OuterXml.ToString.Replace(qs, qdq))
            End If
         Next
         'Then add in temp end node around field components
         fieldStr.Append("</" & headerName & ">")
         fieldStr.Append(qs)
         'return the xml string
         Return fieldStr.ToString
      End Function

      'Called from exportView, used to format json for pivot settings
      Private Function formatJSONForImport(value As String) As String

         Dim pivotString As New StringBuilder
         Dim folderName = """"
         Dim folderNameWithDoubleQs = "" & folderName & folderName & ""

         'Wrap the json in quotes and double the quotes inside it
         pivotString.Append(folderName)
         ' Doubles every quote in the JSON and wraps the result in quotes, so {"a":1} becomes
         ' "{""a"":1}".
         pivotString.Append(value.Replace((folderName), folderNameWithDoubleQs))
         pivotString.Append(folderName)
         Return pivotString.ToString

      End Function

      'Used to see if a column is of type number or of type string
      Private Function isNumber(value As String) As Boolean
         ' Any type name not listed, including String and DateTime, counts as not numeric.
         Dim ret As Boolean = False
         Select Case value
            Case "System.Int64"
               ret = True
            Case "System.Int32"
               ret = True
            Case "System.Int16"
               ret = True
            Case "System.Byte"
               ret = True
            Case "System.Decimal"
               ret = True
            Case "System.String"
               ret = False
            Case "System.DateTime"
               ret = False
            Case Else
               ret = False
         End Select
         Return ret
      End Function

      Public Function getRetportDetail(reportID As String, reportKey As Long) As ASObject
         Dim ret As New ASObject
         Dim dRet As New ASObject
         Dim dr As DataRow

         ' Negative keys are looked up in the in-memory searches tree. Zero and positive keys are
         ' read from the database.
         If reportKey < 0 Then
            For Each n In searches("children")
               ' Only the first child whose reportKey matches is used. If none matches, ret comes
               ' back as an empty object.
               If n("reportKey") = reportKey Then
                  'add columns, searchCriteria, groupBy to report detail
                  ret("columns") = findNode(n("children"), "fields")
                  ret("conditions") = findNode(n("children"), "conditions")
                  ret("groups") = findNode(n("children"), "groups")

                  dRet("Name") = n("displayName")
                  dRet("ReportKey") = reportKey

                  ret("report") = dRet

                  Exit For
               End If
            Next
         Else
            d.RemoveParameters()
            d.AddParameter("ReportKey", reportKey)
            dr = d.ExecuteDataRow("sptReportGet")

            ' If sptReportGet returns no row, ret stays empty.
            If d.Populated Then
               Dim doc As New XmlDocument

               ' Null definitions fall back to empty root elements before being converted, so
               ' columns, conditions and groups are always set when a row exists.
               ret!columns = XMLToASObject(u.OverrideNull(dr("FieldDefinition"), "<fields />"), False)
               ret("conditions") = XMLToASObject(u.OverrideNull(dr("ConditionDefinition"), "<conditions />"), False)
               ret("groups") = XMLToASObject(u.OverrideNull(dr("GroupByDefinition"), "<groups />"), False)

               ' The raw XML columns are removed from the row's table so the report object built
               ' below carries only the plain fields. This also changes the DataTable that dr
               ' belongs to.
               dr.Table.Columns.Remove("FieldDefinition")
               dr.Table.Columns.Remove("ConditionDefinition")
               dr.Table.Columns.Remove("GroupByDefinition")

               ret!report = conv.getASObjectFromDataRow(dr)
            End If
         End If



         Return ret
      End Function


   End Class

End Namespace
