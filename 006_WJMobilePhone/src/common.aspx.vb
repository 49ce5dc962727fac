' Serves the phone app's main page and its AJAX calls once a request is authenticated. Page_Load
' dispatches on methodName to list loading, to global search (rendered into the page or returned
' as data) or, by default, to the main UI. The main UI path runs initApp, which builds initScript:
' a JavaScript fragment that sets the time format, the culture, an optional initial action and the
' rights-filtered menu list. doSearch and getMobileMenuList share the inherited d data helper, so
' each clears its parameters before adding new ones and running a stored procedure. Results go out
' through sendResponse or are left in fields such as searchResults and initScript.
Imports WJMobile.Framework
Imports WJMobile.Common
Imports System.Web
Imports GALTEVIO.Modules
Imports GALTEVIO.Framework
Imports GALTEVIO
Imports com.TheSilentGroup.Fluorine

Public Class Common
    Inherits GALTEVIO.Framework.MobilePage

    Protected loginOK As Boolean

    Protected action, msUserID, msPassword As String, mlUserKey As Long

    Protected renderHeader As Boolean
    ''' <summary>
    ''' Starts empty and initApp appends to it. Each piece ends with a semicolon, so the fragments
    ''' form consecutive JavaScript statements.
    ''' </summary>
    Protected initScript As String = ""

    Protected phoneHeader As header
    Protected phoneFooter As footer

    Protected searchResults As String

    Protected cultureID As String = ""
    Protected companyName As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' initRequest(True) also loads the request parameters. A false result ends the response
        ' with nothing rendered.
        If initRequest(True) Then 'loadParms=true
            loginOK = True
            ' Loads user settings into s, which initApp (Culture) and getMobileMenuList (Right)
            ' read later.
            s.Load("user", userKey, False)

            Select Case methodName
                Case "loadList"
                    loadList()
                Case "globalSearch"
                    GlobalSearch()
                    ' Unlike globalSearchData, this keeps the results in searchResults and renders
                    ' the page instead of returning JSON.
                    renderUI = True
                Case "globalSearchData"
                    GlobalSearchData()
                ' Any unrecognised or absent method falls through to the full main UI, with header
                ' and footer both rendered.
                Case Else
                    'If no request is supplied, then the system should load with the "mainUI" method
                    phoneHeader.renderHeader = True
                    phoneFooter.renderHeader = True
                    methodName = "mainUI"

                    initApp()
            End Select
        Else
            Response.End()
        End If
    End Sub

    Private Sub initApp()
        Dim [or], oData, oFooter As New ASObject()
        Dim init As New GALTEVIO.Framework.CommonFunctions.Login(GALTEVIO.Modules.About.getVersion)
        Dim fn As New GALTEVIO.Framework.Functions()

        'Get Company Info
        Dim dr As DataRow = fn.GetMobilePreferenceRow(companyKey)
        ' A company without a mobile preference row is sent back to the login page. The badAuth
        ' flag stops default.aspx from redirecting straight back here on its cookie.
        If dr Is Nothing Then Response.Redirect("default.aspx?badAuth=1") : Exit Sub

        companyName = u.OverrideNull(dr("CompanyName")).Replace("'", "")
        ' UseMilitaryTime becomes 0 when blank, so the script always assigns a number.
        initScript = "wj.culture.UseMilitaryTime=" + CStr(u.OverrideBlank(dr("UseMilitaryTime"), 0L, "")) + ";"

        ' 1033 is the en-US locale ID. Only other cultures emit cultureID; for example, 1036 gives
        ' the tag fr-FR.
        If s.Culture <> 1033 Then
            Dim ci As New System.Globalization.CultureInfo(s.Culture)
            cultureID = ci.IetfLanguageTag
            initScript += "wj.culture.cultureID='" + cultureID + "';"
        End If

        Dim parms As String = u.OverrideBlank(QS("parms", False))

        ' The initial action is emitted only when a QS query value is present. parms is placed
        ' between braces, so it must already be object-literal body text such as key:'value'.
        If u.OverrideBlank(Request.QueryString("QS")).Length > 0 Then
            initScript += "wj.initLoad={action:'" + QS("action", False) + "', parms:{" + parms + "}};"
        End If

        initScript += "wj.mobileMenuList=" + getMobileMenuList() + ";"
    End Sub

    Private Sub loadList()
        Dim lm As New GALTEVIO.Framework.CommonFunctions.ListManager()
        Dim oData As ASObject = lm.loadStandardLists(oRequest)

        ' Only the data member of the list manager's result is returned to the client.
        data = oData("data")

        sendResponse()
    End Sub


#Region "Get SELECT OPTIONS"
    Protected Function GetUserDD() As String
        Return u.DDSetSelected(f.ActiveUserList(Me.s.CompanyKey, "Show All", "0", 0L, 0L), Me.s.UserKey)

    End Function
#End Region

#Region "Global Search"
    Protected Sub GlobalSearch()
        Dim oResponse As New ASObject()


        oResponse("rows") = doSearch()

        searchResults = SerializeASObject(oResponse)
    End Sub


    Protected Sub GlobalSearchData()
        data("rows") = doSearch()
        sendResponse()

    End Sub

    ''' <summary>
    ''' Runs spGlobalSearchMobile and turns each non-empty result table into an entity object. Its g
    ''' is taken from the first row's ent column, and its items hold every column of each kept row.
    ''' </summary>
    Private Function doSearch() As Array
        Dim settings As ASObject = CType(parms("settings"), ASObject)

        Dim rowLimitPerTable, rowLimit As Int64
        Dim dt As DataTable
        Dim ds As DataSet
        Dim dr As DataRow
        Dim x As Int16
        Dim rowTotal As Int64 = 0
        Dim id As Long
        rowLimitPerTable = 150
        rowLimit = 10

        Dim aryTables As New ArrayList
        Dim aryRows As ArrayList
        Dim aryEntity As ArrayList
        Dim oRow, oEntity As ASObject


        d.RemoveParameters(False)


        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@SearchText", u.OverrideBlank(parms("searchText")), 0, 0)

        ds = d.ExecuteDataset("spGlobalSearchMobile")

        For x = 0 To ds.Tables.Count - 1
            rowTotal += ds.Tables(x).Rows.Count
        Next


        ' Caps the rows per table. With a limit of 10, the loop adds a row before testing and
        ' stops after id 11, so up to 12 rows are kept. When all tables together hold under 150
        ' rows, the limit rises to 150, giving up to 152.
        If rowTotal < rowLimitPerTable Then
            'If results are below the thresh-hold, then send more for each table
            rowLimit = rowLimitPerTable
        End If

        For x = 0 To ds.Tables.Count - 1
            dt = ds.Tables(x)

            aryEntity = New ArrayList

            For id = 0 To dt.Rows.Count - 1
                dr = dt.Rows(id)
                oRow = New ASObject


                'Add default columns
                If id = 0 Then
                    oEntity = New ASObject

                    oEntity("g") = dr("ent")
                End If

                For i = 0 To dt.Columns.Count - 1
                    oRow(dt.Columns(i).ColumnName) = dr(dt.Columns(i).ColumnName)
                Next

                aryEntity.Add(oRow)

                If id > rowLimit Then Exit For
            Next

            If aryEntity.Count > 0 Then
                oEntity("items") = aryEntity.ToArray()
                aryTables.Add(oEntity)
            End If
        Next

        Return aryTables.ToArray

    End Function
#End Region

    ''' <summary>
    ''' Returns the menu rows the user may see as a serialized array. It returns an empty string
    ''' when nothing is found or the query throws, and records the message with appendError.
    ''' </summary>
    Private Function getMobileMenuList() As String
        Dim dt As DataTable
        getMobileMenuList = ""
        Try

            d.RemoveParameters(False)

            dt = d.ExecuteDataTable("sptMobileMenuGetList")

            Dim mlist As New ArrayList

            For Each dr As DataRow In dt.Rows
                ' Items with a blank RightID are open to everyone; others need that right in the
                ' session.
                If u.OverrideNull(dr("RightID")).Length > 0 Then
                    'Check if they have rights to the app before letting them access.
                    If s.Right(dr("RightID")) Then
                        mlist.Add(getASObjectFromDataRow(dr))
                    End If
                Else
                    'No rights on this item.  Let it thru
                    mlist.Add(getASObjectFromDataRow(dr))
                End If
            Next

            If d.Populated Then
                getMobileMenuList = SerializeArray(mlist.ToArray)
            Else
                appendError("No Records Found", "", 0L, "")
            End If

        Catch ex As Exception
            appendError(ex.Message, "", 0L, "")
        End Try
    End Function

End Class
