' Serves an XML request/response endpoint. Each request is loaded, its authentication ticket is
' checked, and its Action routes it to a handler that runs a stored procedure, builds session and
' culture data, loads dropdown lists, runs a report or deletes an attachment; when the ticket does
' not validate, the request is treated as a login instead. The handlers share page-level state:
' the parsed request, the response document, the data layer's parameter collection and the
' authenticated user and company keys. They write results or errors into the response, which
' Page_Load sends at the end of every request. Child elements of the request become named
' procedure or report parameters, with the [companykey] and [userkey] placeholders replaced by the
' authenticated keys.
Imports System
Imports System.Web.HttpResponse
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO
Imports WJAPI
Imports GALTEVIO.Utils
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Reports.SourceFiles


Namespace WJAPP.Services
Partial Class UtilitiesService
  Inherits WJAPP.Framework.ServicePage
  ''' <summary>
  ''' Shared by GetSession and Login, which both assign it from a single-row query before reading
  ''' its columns, so any value left from an earlier step is overwritten before use.
  ''' </summary>
  Dim row As DataRow

  ''' <summary>
  ''' Stored procedures this page is allowed to call. ReturnData/NoData take the
  ''' proc name from the request; if the caller names a proc not on this list we
  ''' reject.
  ''' </summary>
  Private Shared ReadOnly AllowedProcedures As String() = New String() {
  }

  ''' <summary>
  ''' Compares the requested name against each allowed name, ignoring case, so "SPFOO" and "spFoo"
  ''' are treated alike; no trimming is done, so a name with surrounding spaces fails to match.
  ''' </summary>
  Private Function ProcedureAllowed(ByVal procedure As String) As Boolean
    Return Array.Exists(AllowedProcedures, Function(p) String.Equals(p, procedure, StringComparison.OrdinalIgnoreCase))
  End Function

  '----------------------------------------------------------------------------------------------------------------------
  'THIS IS THE ROUTER
  '----------------------------------------------------------------------------------------------------------------------
#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Put user code to initialize the page here
    Try

      ' Must run first, because every step below reads xRequest and writes into the response built
      ' from it.
      LoadRequest()

      '----------------------------------------------------------------------------------
      'WHAT ARE WE TO DO HERE?  SPIT XML BACK?
      '----------------------------------------------------------------------------------
      mbSendSchema = u.OverrideBlank(u.XMLGetAttrValue(xRequest, "SendSchema"), False)

      ' The ticket is taken from the Authentication attribute or the Authentication child node;
      ' only a validated ticket reaches the action router, and anything else is sent down the
      ' login path.
      If ValidateTicket(u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Authentication"), u.XMLGetNodeValue(xRequest, "Authentication"))) Then
        ' Action names are lowercased before matching, so "ReturnData" and "RETURNDATA" route the
        ' same way.
        Select Case u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Action"), u.XMLGetNodeValue(xRequest, "Action")).ToLower
          Case "returndata" : ReturnData()
          Case "nodata" : NoData()
          Case "loadsession" : GetSession()
          Case "report" : PrepReport()
          Case "deleteattachment" : DeleteAttachment()
          Case "loadstandardlists" : LoadStandardLists()
          ' An unrecognised action does nothing here, so the client gets a response with no data
          ' and no error.
          Case Else
        End Select
      Else
        ' On this path the Action is ignored entirely; the client is expected to retry its request
        ' with the ticket that Login returns.
        Login(u.XMLGetNodeValue(xRequest, "UserID"), u.XMLGetNodeValue(xRequest, "Password"))
      End If

    Catch ex As Exception
      ' Any exception a handler does not catch ends that handler early and becomes an error entry,
      ' rather than an unhandled page error.
      AppendError(ex.Message)
    End Try

    ' Sits outside the Try, so a response is sent even when dispatch or a handler threw.
    SendResponse()

  End Sub

  ''' <summary>
  ''' Runs an allowed stored procedure built from the request's child elements and returns its first
  ''' result table as XML, optionally followed by a schema fragment describing its columns.
  ''' </summary>
  Private Sub ReturnData()
    Dim xElement As System.Xml.XmlElement
    Dim iCount As Int16

    'Get the procedure to run ... Exit if none sent in
    Dim sProcedure As String = u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Procedure"), u.XMLGetNodeValue(xRequest, "Procedure"))
    ' An empty procedure name stops the handler before any parameters are touched.
    If sProcedure.Length = 0 Then
      AppendError("No Procedure Specified")
      Exit Sub
    End If

    ' The allowlist check happens before the parameter collection is cleared, so a rejected
    ' request leaves the data layer as it was.
    If Not ProcedureAllowed(sProcedure) Then
      AppendError("Procedure Not Allowed")
      Exit Sub
    End If

    'Clean the parameters collection (don't remove the mlCompanyKey param)
    d.RemoveParameters()

    'Loop through the parameters attached to the request object and add each of them to the DataLayer's ADO Parameter Collection
    For iCount = 0 To xRequest.ChildNodes.Count - 1
      ' The cast assumes every child node is an element; a text or comment child makes it throw,
      ' and Page_Load reports that as an error.
      xElement = CType(xRequest.ChildNodes(iCount), System.Xml.XmlElement)

      ' Each child element other than SQL becomes a parameter named "@" plus the element name, so
      ' <OfficeKey>5</OfficeKey> becomes @OfficeKey = "5".
      If xElement.Name.ToUpper <> "SQL" Then
        ' A Type attribute selects a typed parameter; a type not in this list falls through the
        ' Select and adds no parameter at all.
        If u.XMLGetAttrValue(xElement, "Type").Length > 0 Then                             'Typed Parameter
          Select Case u.XMLGetAttrValue(xElement, "Type").ToLower
            ' Every typed branch passes its text through toDBNull, so an empty, "null" or
            ' "undefined" value reaches the procedure as a database null.
            Case "decimal" : d.AddParameterDec("@" & xElement.Name, toDBNull(xElement.InnerText))
            Case "date" : d.AddParameter("@" & xElement.Name, SqlDbType.SmallDateTime, 16, toDBNull(xElement.InnerText), 0, 0)
            Case "money" : d.AddParameter("@" & xElement.Name, SqlDbType.Money, toDBNull(xElement.InnerText))
            ' Uses InnerXml rather than InnerText, so the element's child markup reaches the
            ' procedure intact instead of being flattened to text.
            Case "xml" : d.AddParameter("@" & xElement.Name, toDBNull(xElement.InnerXml), 0, 0)
          End Select

        Else                                                                               'UnTyped Parameter
          ' The placeholder text [companykey] or [userkey], in any case, is swapped for the
          ' authenticated key, so a client cannot supply another company's or user's key this way.
          Select Case xElement.InnerText.ToLower
            Case "[companykey]" : d.AddParameter("@" & xElement.Name, mlCompanyKey, 0, 0)
            Case "[userkey]" : d.AddParameter("@" & xElement.Name, mlUserKey, 0, 0)
            Case Else : d.AddParameter("@" & xElement.Name, toDBNull(xElement.InnerText), 0, 0)
          End Select
        End If

      End If
    Next

    ' A failing procedure is recorded as an error but does not end the method; the Populated check
    ' below decides whether any data is written.
    Try
      dsResponse = d.ExecuteDataset(sProcedure)
    Catch ex As Exception
      AppendError(ex.Message)
    End Try

    ' Renaming the dataset and its first table makes GetXml produce <Table><Row>…</Row></Table>,
    ' one Row per result row.
    If d.Populated Then
      dsResponse.DataSetName = "Table"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLSetNodeXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml)

      If mbSendSchema Then
        Dim xSchemaDoc As New Xml.XmlDocument
        ' Removing the "xs:" prefix lets the schema elements be navigated by plain names.
        xSchemaDoc.LoadXml(Replace(dsResponse.GetXmlSchema(), "xs:", ""))
        ' Walks down six first-child levels of the dataset schema to the element holding the row's
        ' column definitions; a change in the schema's nesting makes this cast fail or pick the
        ' wrong node.
        xNode = CType(xSchemaDoc.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild, Xml.XmlElement)
        u.XMLSetNodeXML(xResponseDoc, xResponse, "Schema", xNode.OuterXml)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Runs an allowed stored procedure that returns no result set, then reports its return value
  ''' and, if requested, the identity value it produced.
  ''' </summary>
  Private Sub NoData()
    ' Declared locally, so this xNode hides the page-level xNode that ReturnData assigns.
    Dim xNode As System.Xml.XmlElement
    Dim bHasIdentity As Boolean
    Dim iCount As Int16

    'Get the procedure to run ... Exit if none sent in
    If u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Procedure")).Length = 0 Then
      AppendError("No Procedure Specified")
      Exit Sub
    End If

    If Not ProcedureAllowed(u.XMLGetAttrValue(xRequest, "Procedure")) Then
      AppendError("Procedure Not Allowed")
      Exit Sub
    End If

    'Clean the parameters collection (don't remove the mlCompanyKey param)
    bHasIdentity = False
    ' Cleared after both checks, so the parameters built below are the only ones sent with this
    ' call.
    d.RemoveParameters()

    'Loop through the parameters attached to the request object and add each of them to the DataLayer's ADO Parameter Collection
    For iCount = 0 To xRequest.ChildNodes.Count - 1
      ' The same cast assumption as ReturnData applies: any non-element child throws.
      xNode = CType(xRequest.ChildNodes(iCount), System.Xml.XmlElement)

      ' An Identity child adds the @oIdentity parameter instead of a normal one, whatever its
      ' text, and marks the identity value for output after execution.
      If xNode.Name.ToLower = "identity" Then
        d.AddIdentity("@oIdentity")
        bHasIdentity = True

      ElseIf xNode.Name.ToUpper <> "SQL" Then
        If u.XMLGetAttrValue(xNode, "Type").Length > 0 Then                             'Typed Parameter
          Select Case u.XMLGetAttrValue(xNode, "Type").ToLower
            Case "decimal" : d.AddParameterDec("@" & xNode.Name, toDBNull(xNode.InnerText))
            Case "date" : d.AddParameter("@" & xNode.Name, SqlDbType.SmallDateTime, 16, toDBNull(xNode.InnerText), 0, 0)
            Case "money" : d.AddParameter("@" & xNode.Name, SqlDbType.Money, toDBNull(xNode.InnerText))
            Case "xml" : d.AddParameter("@" & xNode.Name, toDBNull(xNode.InnerXml), 0, 0)
          End Select

        Else                                                                               'UnTyped Parameter
          ' Untyped values follow the same placeholder rules as ReturnData, so both handlers bind
          ' [companykey] and [userkey] identically.
          Select Case xNode.InnerText.ToLower
            Case "[companykey]" : d.AddParameter("@" & xNode.Name, mlCompanyKey, 0, 0)
            Case "[userkey]" : d.AddParameter("@" & xNode.Name, mlUserKey, 0, 0)
            Case Else : d.AddParameter("@" & xNode.Name, toDBNull(xNode.InnerText), 0, 0)
          End Select
        End If

      End If
    Next

    Try
      ' The procedure name is read again from the attribute, so it is the same value that passed
      ' the checks above.
      d.ExecNonQuery(u.XMLGetAttrValue(xRequest, "Procedure"))
      ' The return value is appended only when execution succeeds; if it throws, the error is
      ' appended instead and no return or identity value is written.
      AppendReturnValue(d.ReturnValue)
      If bHasIdentity Then
        AppendIdentityValue(d.GetIdentity("@oIdentity"))          'Output the Identity Field if we added one
      End If
    Catch ex As Exception
      AppendError(ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Builds the session block: the stored session document for an entity, with culture formatting
  ''' details and the company's style settings appended to it.
  ''' </summary>
  Private Sub GetSession()
    Dim sUserType As String = ""
    Dim xSession As Xml.XmlElement
    Dim xElement As Xml.XmlElement
    Dim xFont As Xml.XmlElement
    Dim oCultureInfo As Globalization.CultureInfo
    Dim oTimeZone As GALTEVIO.Framework.Win32TimeZone

    ' The session lookup is keyed by entity name and entity key; "user" is the fallback passed for
    ' a missing Entity node.
    d.RemoveParameters()
    Dim sEntity As String = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "Entity"), "user")
    d.AddParameter("@Entity", sEntity)
    If sEntity.ToLower = "user" Then
      ' For the user entity the key is always the authenticated user, whatever EntityKey the
      ' request holds.
      d.AddParameter("@EntityKey", mlUserKey)
    Else
      d.AddParameter("@EntityKey", u.OverrideBlank(u.XMLGetNodeValue(xRequest, "EntityKey"), mlUserKey, ""))
    End If

    Try

      Try
        ' A failure here appends the error and leaves at once, so no culture or style data is
        ' added.
        row = d.ExecuteDataRow("sptSessionGet")
      Catch ex As Exception
        AppendError(ex.Message)
        Exit Sub
      End Try

      If d.Populated Then
        ' Appends the stored session XML, or an empty SESSION element when the row is missing or
        ' its Data is null, so xSession.FirstChild is always there for the lookups below.
        xSession = u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", u.OverrideNull(row.Item("Data"), "<SESSION></SESSION>"), True)
      Else
        xSession = u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", "<SESSION></SESSION>", True)
      End If

      'Put CultureInfo into the Session ....
      oCultureInfo = u.ci(u.OverrideBlank(u.XMLGetNodeValue(CType(xSession.FirstChild, System.Xml.XmlElement), "CULTURE"), 1033))
      ' Time zones are loaded before the lookup by index on the next line.
      f.LoadTimeZones()
      ' The CULTURE and LOGGEDTIMEZONEINDEX values come from the stored session; the numbers here
      ' are the fallbacks passed when a value is blank.
      oTimeZone = f.TimeZone(u.OverrideBlank(u.XMLGetNodeValue(CType(xSession.FirstChild, System.Xml.XmlElement), "LOGGEDTIMEZONEINDEX"), 35))

      xElement = u.XMLAppendChild(xResponseDoc, xSession, "CultureInfo")
      ' Name arrays are joined with "|" into one string; the .NET month-name arrays hold 13
      ' entries, so the month strings carry a 13th slot, usually empty, after the last "|".
      u.XMLSetNodeValue(xResponseDoc, xElement, "ShortDayNames", Join(oCultureInfo.DateTimeFormat.AbbreviatedDayNames, "|"))
      u.XMLSetNodeValue(xResponseDoc, xElement, "LongDayNames", Join(oCultureInfo.DateTimeFormat.DayNames, "|"))
      u.XMLSetNodeValue(xResponseDoc, xElement, "ShortMonthNames", Join(oCultureInfo.DateTimeFormat.AbbreviatedMonthNames, "|"))
      u.XMLSetNodeValue(xResponseDoc, xElement, "LongMonthNames", Join(oCultureInfo.DateTimeFormat.MonthNames, "|"))
      u.XMLSetNodeValue(xResponseDoc, xElement, "AMDesignator", oCultureInfo.DateTimeFormat.AMDesignator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "PMDesignator", oCultureInfo.DateTimeFormat.PMDesignator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "DateSeparator", oCultureInfo.DateTimeFormat.DateSeparator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "TimeSeparator", oCultureInfo.DateTimeFormat.TimeSeparator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "ShortDatePattern", oCultureInfo.DateTimeFormat.ShortDatePattern)
      u.XMLSetNodeValue(xResponseDoc, xElement, "LongDatePattern", oCultureInfo.DateTimeFormat.LongDatePattern)
      u.XMLSetNodeValue(xResponseDoc, xElement, "ShortTimePattern", oCultureInfo.DateTimeFormat.ShortTimePattern)
      u.XMLSetNodeValue(xResponseDoc, xElement, "LongTimePattern", oCultureInfo.DateTimeFormat.LongTimePattern)
      ' Numeric and pattern values are written as given by the culture, such as
      ' CurrencyDecimalDigits 2 for many cultures, so the client can format values the way the
      ' server would.
      u.XMLSetNodeValue(xResponseDoc, xElement, "CurrencyDecimalDigits", oCultureInfo.NumberFormat.CurrencyDecimalDigits)
      u.XMLSetNodeValue(xResponseDoc, xElement, "CurrencyDecimalSeparator", oCultureInfo.NumberFormat.CurrencyDecimalSeparator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "CurrencyGroupSeparator", oCultureInfo.NumberFormat.CurrencyGroupSeparator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "CurrencyNegativePattern", oCultureInfo.NumberFormat.CurrencyNegativePattern)
      u.XMLSetNodeValue(xResponseDoc, xElement, "CurrencyPositivePattern", oCultureInfo.NumberFormat.CurrencyPositivePattern)
      u.XMLSetNodeValue(xResponseDoc, xElement, "CurrencySymbol", oCultureInfo.NumberFormat.CurrencySymbol)
      u.XMLSetNodeValue(xResponseDoc, xElement, "NegativeSign", oCultureInfo.NumberFormat.NegativeSign)
      u.XMLSetNodeValue(xResponseDoc, xElement, "NumberDecimalDigits", oCultureInfo.NumberFormat.NumberDecimalDigits)
      u.XMLSetNodeValue(xResponseDoc, xElement, "NumberDecimalSeparator", oCultureInfo.NumberFormat.NumberDecimalSeparator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "NumberGroupSeparator", oCultureInfo.NumberFormat.NumberGroupSeparator)
      u.XMLSetNodeValue(xResponseDoc, xElement, "NumberNegativePattern", oCultureInfo.NumberFormat.NumberNegativePattern)

      'Put companies style into the session ....
      d.RemoveParameters()
      ' The second lookup reuses sptSessionGet with entity "style", keyed by the company rather
      ' than the user.
      d.AddParameter("@Entity", "style")
      d.AddParameter("@EntityKey", mlCompanyKey)

      Try
        ' Runs inside the outer Try, so a failure here does not end the method; the Populated
        ' check below still picks stored or default styles.
        row = d.ExecuteDataRow("sptSessionGet")
      Catch ex As Exception
        Response.Write(ex.Message)
      End Try

      If d.Populated Then
        Dim oDoc As New Xml.XmlDocument
        ' Only the inner XML of the stored document is copied, so its root element is dropped and
        ' its children become direct children of STYLE.
        oDoc.LoadXml(u.OverrideNull(row.Item("Data")))
        xFont = u.XMLAppendChildXML(xResponseDoc, xSession, "STYLE", oDoc.DocumentElement.InnerXml)
      Else
        'Session variable not found in database ... set to defaults.
        xFont = u.XMLAppendChild(xResponseDoc, xSession, "STYLE")
        ' When no stored style exists, defaults are written as child elements whose names are
        ' uppercased, so "FontName" becomes FONTNAME and "Top_Color" becomes TOP_COLOR.
        u.XMLAppendChild(xResponseDoc, xFont, UCase("FontName"), "Verdana, Arial, Helvetica, sans-serif")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("Top_Color"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("MenuBar_Color"), "#CFCFCF")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("MenuBarButton_Color"), "#000000")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("MenuBarButton_Text"), "#FFFFFF")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ToolBar_Color"), "#DBDBDB")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ToolBarSelected_Color"), "#eee8aa")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color1"), "#666633")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color2"), "#CC6600")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color3"), "#CCCC99")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color4"), "#336666")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color5"), "#993300")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color6"), "#99CC99")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color7"), "#6666FF")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color8"), "#ffcc33")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Color9"), "#99CC99")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text1"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text2"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text3"), "#000000")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text4"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text5"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text6"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text7"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text8"), "#000000")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("CookieCrumb_Text9"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ActionBar_Color"), "#eee8aa")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("Tab_Color"), "#eee8aa")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("TabHover_Color"), "#9999FF")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ListBorder_Color"), "#6F6F6F")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ListHeader_Color"), "#eee8aa")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ListGroupHeader_Color"), "#dcdcdc")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ListGroupFooter_Color"), "#FFFFCC")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("List1_Color"), "#ffffff")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("List2_Color"), "#cccccc")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ListSelected_Color"), "#9999FF")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("ListFooter_Color"), "#9999cc")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("FormBorder_Color"), "#6F6F6F")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("FormSectionHeader_Color"), "#9999cc")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("FormSubSectionHeader_Color"), "#CDCDCD")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("FormLabel_Color"), "#ECECEC")
        u.XMLAppendChild(xResponseDoc, xFont, UCase("FormEdit_Color"), "#BFBFBF")
      End If

    Catch ex As Exception
      ' Catches errors from the culture, time zone and style steps so they become response errors
      ' rather than reaching Page_Load.
      AppendError(ex.Message)
    End Try

  End Sub


  '----------------------------------------------------------------------------------------------------------------------
  'GET SESSION MANAGEMENT
  '----------------------------------------------------------------------------------------------------------------------

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Gets any static lists from the DB that will be used often ... sets as a session
  '''   object.  Call from the front page of any system
  ''' </summary>
  ''' <remarks>
  ''' Each static list should be in it's own Data container so they can be accessed by name
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Private Sub LoadStandardLists()

    '==============================================================
    'REFRESH USER DROPDOWN
    '==============================================================
    d.RemoveParameters()
    ' This parameter is added once, before the first query; none of the later queries clears or
    ' adds parameters.
    d.AddParameter("@CompanyKey", mlCompanyKey)
    ' Not wrapped in a Try, so a failure in any of these list queries stops the remaining lists,
    ' and Page_Load records the error.
    dsResponse = d.ExecuteDataset("spInitLoadtUser")
    ' Each populated list is appended as its own Data element whose root carries the list name and
    ' whose rows are named Row, such as <tUser><Row>…</Row></tUser>; an empty result adds no
    ' element for that list.
    If d.Populated Then
      dsResponse.DataSetName = "tUser"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml)
    End If

    '==============================================================
    'REFRESH ITEM DROPDOWN
    '==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtItem")
    If d.Populated Then
      dsResponse.DataSetName = "tItem"
      dsResponse.Tables(0).TableName = "Row"
      ' Later lists pass False as the final argument, unlike the first call for tUser, which uses
      ' the method's default.
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH SERVICE DROPDOWN (physical work in a field office)
    '==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtService")
    If d.Populated Then
      dsResponse.DataSetName = "tService"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH GLACCOUNT DROPDOWN
    '==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtGLAccount")
    If d.Populated Then
      dsResponse.DataSetName = "tGLAccount"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH CLASS DROPDOWN
    '==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtClass")
    If d.Populated Then
      dsResponse.DataSetName = "tClass"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH OFFICE DROPDOWN
    '==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtOffice")
    If d.Populated Then
      dsResponse.DataSetName = "tOffice"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH DEPARTMENT DROPDOWN
    ''==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtDepartment")
    If d.Populated Then
      dsResponse.DataSetName = "tDepartment"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH GLCOMPANY DROPDOWN
    ''==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtGLCompany")
    If d.Populated Then
      dsResponse.DataSetName = "tGLCompany"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH Project Status DROPDOWN
    ''==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtProjectStatus")
    If d.Populated Then
      dsResponse.DataSetName = "tProjectStatus"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'REFRESH Project Billing Status DROPDOWN
    ''==============================================================
    dsResponse = d.ExecuteDataset("spInitLoadtProjectBillingStatus")
    If d.Populated Then
      dsResponse.DataSetName = "tProjectBillingStatus"
      dsResponse.Tables(0).TableName = "Row"
      u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", dsResponse.GetXml, False)
    End If

    '==============================================================
    'GET TIME ZONES
    '==============================================================
    u.XMLAppendChildXML(xResponseDoc, xResponse, "Data", TimeZonesDD(), False)

  End Sub

  ''' <summary>
  ''' Builds the time zone list as an XML string by concatenation, one Row per zone, in the order
  ''' set by Win32TimeZoneComparer.
  ''' </summary>
  Private Function TimeZonesDD() As String
    Dim oTimeZones As GALTEVIO.Framework.Win32TimeZone()
    oTimeZones = GALTEVIO.Framework.TimeZones.GetTimeZones
    Array.Sort(oTimeZones, New GALTEVIO.Framework.Win32TimeZoneComparer())
    TimeZonesDD = "<tTimeZones>"
    For Each oTime As GALTEVIO.Framework.Win32TimeZone In oTimeZones
      ' Only the display name is wrapped in CDATA; the other values are inserted as plain text.
      TimeZonesDD = TimeZonesDD & "<Row>" & "<timeZone><![CDATA[" & oTime.DisplayName & "]]></timeZone>"
      TimeZonesDD = TimeZonesDD & "<index>" & oTime.Index & "</index>"
      TimeZonesDD = TimeZonesDD & "<standardAbbreviation>" & oTime.StandardAbbreviation & "</standardAbbreviation>"
      TimeZonesDD = TimeZonesDD & "<standardName>" & oTime.StandardName & "</standardName>"
      ' Offsets are written in hours as TotalHours, so an offset of -5:30 becomes -5.5.
      TimeZonesDD = TimeZonesDD & "<standardOffset>" & oTime.StandardOffset.TotalHours & "</standardOffset>"
      ' The tag name is emitted exactly as spelled here; changing it changes the element name in
      ' the output.
      TimeZonesDD = TimeZonesDD & "<daylightAbrreviation>" & oTime.DaylightAbbreviation & "</daylightAbrreviation>"
      TimeZonesDD = TimeZonesDD & "<daylightName>" & oTime.DaylightName & "</daylightName>"
      TimeZonesDD = TimeZonesDD & "<daylightOffset>" & oTime.DaylightOffset.TotalHours & "</daylightOffset>"
      ' Daylight change dates are for the server's current year, taken from Now formatted as
      ' "yyyy".
      Dim oDaylightTime As Globalization.DaylightTime = oTime.GetDaylightChanges(CInt(Format(Now(), "yyyy")))
      If Not IsNothing(oDaylightTime) Then
        ' Start and end are turned into text by the default date-to-string conversion, so their
        ' format follows the server's culture.
        TimeZonesDD = TimeZonesDD & "<daylightStart>" & oDaylightTime.Start & "</daylightStart>"
        TimeZonesDD = TimeZonesDD & "<daylightEnd>" & oDaylightTime.End & "</daylightEnd>"
      End If
      TimeZonesDD = TimeZonesDD & "</Row>"
    Next
    TimeZonesDD = TimeZonesDD & "</tTimeZones>"
  End Function


  'This procedure loads the report manager from the app code and runs a report.
  Private Sub PrepReport()
    ' Runs a named report with parameters from the request and returns a link to the generated
    ' file, or the report's errors.
    Dim oParameters As System.Collections.Specialized.NameValueCollection = New System.Collections.Specialized.NameValueCollection
    Dim sAdvancedReporterToken As String = ""
    Dim sReport As String = u.OverrideBlank(u.XMLGetAttrValue(xRequest, "Report"), u.XMLGetNodeValue(xRequest, "Report"))

    ' A missing report name stops the method before any parameters are gathered.
    If sReport.Length = 0 Then
      AppendError("No Report Specified")
      Exit Sub
    End If

    Dim iCount As Short
    Dim xNode As System.Xml.XmlElement

    'load the parameters list
    For iCount = 0 To xRequest.ChildNodes.Count - 1
      ' Every child element becomes a report parameter, so the same non-element cast assumption as
      ' ReturnData applies.
      xNode = CType(xRequest.ChildNodes(iCount), System.Xml.XmlElement)

      ' This match is case-sensitive: only Type="XML" passes InnerXml, while "xml" is handled as
      ' plain text.
      If u.XMLGetAttrValue(xNode, "Type") = "XML" Then
        oParameters.Add(xNode.Name, xNode.InnerXml)
      Else
        Select Case xNode.InnerText.ToLower
          Case "[companykey]" : oParameters.Add(xNode.Name, mlCompanyKey.ToString)
          Case "[userkey]" : oParameters.Add(xNode.Name, mlUserKey.ToString)
          ' Values go through toDBNull first, so "", "null" and "undefined" are handled the same
          ' way here as in the procedure handlers.
          Case Else : oParameters.Add(xNode.Name, u.OverrideNull(toDBNull(xNode.InnerText)))
        End Select
      End If
    Next

    Dim oReportManager As New GALTEVIO.Modules.Reports.SourceFiles.ReportManager
    Dim oReportParameter As String

    'add params to the reporter ....
    For Each oReportParameter In oParameters.AllKeys
      ' A NameValueCollection joins repeated keys with commas, so two Office elements holding 1
      ' and 2 reach the report as "1,2".
      oReportManager.AddParam(oReportParameter, oParameters(oReportParameter))
    Next
    ' The export type comes from an ExportType parameter when one is sent, with HTML passed as the
    ' fallback.
    oReportManager.ExportType = CType(u.OverrideBlank(oParameters("ExportType"), GALTEVIO.Modules.Reports.SourceFiles.SFReportsExport.HTML), GALTEVIO.Modules.Reports.SourceFiles.SFReportsExport)

    'Run the report ....
    s.Load("user", mlUserKey, False)
    ' When a common file path is configured and SaveReportsLocal is blank or 0, the report is
    ' written to "report_files" under that path; any other case writes to the application's
    ' ../report_files folder.
    If Len(u.GetAppSetting("CommonFilePath")) > 0 Then
      If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0) = 0 Then
        'Save the file out to a common folder instead of the app folder
        oReportManager.RunReport(s, sReport, u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files", s.UserKey)
      Else
        ' Reached only when a common path exists but SaveReportsLocal is non-zero, and produces
        ' the same output location as the branch below.
        oReportManager.RunReport(s, sReport, Server.MapPath("../report_files"), s.UserKey)
      End If
    Else
      oReportManager.RunReport(s, sReport, Server.MapPath("../report_files"), s.UserKey)
    End If

    ' FileName is read after RunReport, since the report manager sets it while running the report.
    Dim sFilename As String = oReportManager.FileName

    If oReportManager.ErrorCount > 0 Then
      ' Line breaks are removed so that all report errors end up on a single error entry.
      AppendError(Replace(oReportManager.Errors, vbCrLf, ""))
    Else
      ' Backslashes in the file name are turned into forward slashes for the link, so
      ' "sub\file.pdf" becomes "../report_files/sub/file.pdf".
      u.XMLAppendChild(xResponseDoc, xResponse, "Data", u.BuildLink("../reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(sFilename, "\", "/"), False))
    End If

  End Sub


  '##############################################################################################
  'UTIL PROCEDURES
  '##############################################################################################
#Region " Utility Procedures "

  ''' <summary>
  ''' Maps Nothing, "", and "undefined" or "null" in any case to DBNull; anything else, including
  ''' "0" or " ", is returned unchanged as a string.
  ''' </summary>
  Private Function toDBNull(ByVal sVal As String)
    If IsNothing(sVal) Then
      Return System.DBNull.Value
    ElseIf sVal.Length = 0 Then
      Return System.DBNull.Value
    ElseIf sVal.ToLower = "undefined" Then
      Return System.DBNull.Value
    ElseIf sVal.ToLower = "null" Then
      Return System.DBNull.Value
    Else
      Return sVal
    End If
  End Function
#End Region


#Region " Attachments "

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Supports DeleteAttachment
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Private Sub DeleteAttachment()
    ' A blank CompanyKey or AttachmentKey in the request becomes 0.
    Dim iCompanyKey As Long = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "CompanyKey"), 0)
    Dim iAttachmentKey As Long = u.OverrideBlank(u.XMLGetNodeValue(xRequest, "AttachmentKey"), 0)

    ' A missing or zero company key falls back to the authenticated company; a nonzero key must
    ' equal it. With an authenticated key of 7, a request for 7 proceeds and a request for 8 is
    ' rejected.
    If iCompanyKey = 0 Then
      iCompanyKey = mlCompanyKey
    ElseIf iCompanyKey <> mlCompanyKey Then
      AppendError("CompanyKey does not match the authenticated company")
      Exit Sub
    End If

    ' The user key passed is always the authenticated one, never a value from the request.
    f.DeleteAttachment(iAttachmentKey, iCompanyKey, mlUserKey)

  End Sub


#End Region


#Region "LOGIN SUPPORT"

  ''' <summary>
  '''  Used when the user does not have an auth ticket.
  '''  -- Don't re-load the menu options
  '''  -- Create a new ticket from the user and company keys,
  '''      return as <Authentication>
  ''' </summary>
  ''' <remarks>
  '''   1.  we call this with an invalid ticket
  '''   2.  Web service grabs UserID and Password from the request, attempts to log in
  '''   3.  if valid, it creates a new Auth Node with a ticket based on the UserKey that is returned
  '''   4.  after this call, the Web Service then knows to call the request again (newly valid ticket)
  ''' </remarks>
  Public Sub Login(ByVal UserID As String, ByVal Password As String)
    ' Fluorine ASObject results are read by key, such as ErrorCode and UserKey below.
    Dim oUserResponse As com.TheSilentGroup.Fluorine.ASObject
    Dim QuickLogin As Boolean = True

    oUserResponse = f.validateLogin(UserID, Password, GetVersion(), "", QuickLogin)

    ' Any nonzero ErrorCode is reported as one fixed message, and an empty Authentication element
    ' is returned in place of a ticket.
    If (oUserResponse("ErrorCode") <> 0) Then            'Validation Error
      u.XMLAppendChild(xResponseDoc, xResponse, "Errors", "The system could not log in with the specified User ID and Password")
      u.XMLAppendChild(xResponseDoc, xResponse, "Authentication")
    Else                                                 'Validated, parse the rest of the output and run the queries
      'SET the module level vars in case we need them later
      mlUserKey = CType(oUserResponse("UserKey"), Long)
      row = f.GetUserRow(mlUserKey)

      ' The company key is taken from OwnerCompanyKey and CompanyKey through OverrideNull, which
      ' is handed the CompanyKey value as its alternative.
      mlCompanyKey = u.OverrideNull(row.Item("OwnerCompanyKey"), row.Item("CompanyKey"))

      ' The ticket spans five days, and its extra data is the encrypted "userKey|companyKey" text;
      ' for user 12 in company 3 that is "12|3" before encryption.
      u.XMLAppendChild(xResponseDoc, xResponse, "Authentication", u.getAuthTicket(mlUserKey, mlCompanyKey, "addin", New TimeSpan(5, 0, 0, 0), "", u.Encrypt(mlUserKey & "|" & mlCompanyKey)))
      ' The keys are returned in plain form next to the ticket so the client has them without
      ' decoding it.
      u.XMLAppendChild(xResponseDoc, xResponse, "UserKey", mlUserKey)
      u.XMLAppendChild(xResponseDoc, xResponse, "CompanyKey", mlCompanyKey)

    End If

  End Sub
#End Region
End Class
End Namespace
