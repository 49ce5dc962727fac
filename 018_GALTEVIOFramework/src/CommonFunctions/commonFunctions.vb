' Serves remote calls from a Flash or Flex client through Fluorine, plus web requests for calendar
' feeds. Each remote method starts with initRequest and returns the handler's response unchanged
' if that fails. After that, it either builds SQL text in the shared sql member and runs
' execQuery, or calls a stored procedure and attaches the result to the response. The lookup picks
' one of two query shapes depending on a per-company preference read from the database. The HTTP
' handler and the request module route requests to the iCal and CalDAV classes by matching a path
' fragment.
Option Strict On
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Mail
Imports System.IO
Imports System.Math
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports System.Data
Imports Google.GData.Client
Imports GALTEVIO.Framework.Sync
Imports System.Web.UI
Imports EWSoftware.PDI.Data

Imports GALTEVIO.Framework.BOL
Imports GALTEVIO.Framework.DAO
Imports RemoteObject

Namespace CommonFunctions

    Partial Public Class Lookup : Inherits RemoteObjectHandler

        ''' <summary>
        ''' Returns one list that merges labor services and purchasable items. Both halves have the
        ''' same five columns (ItemKey, Type, ItemID, ItemName, FormattedName), so a client can
        ''' treat every row alike. Whether the rows are limited to the user's GL companies depends
        ''' on restrictToGLCompany, which runs one extra query before the list query.
        ''' </summary>
        Public Function itemService(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then
                Return Me.response
            End If


            Dim searchMode As String = u.OverrideBlank(Me.parms("searchMode"), "reports")
            Dim activeOnly As Boolean = u.OverrideBlank(Me.parms("activeOnly"), False)
            ' A glCompanyKey of zero or less adds no single-company filter in the restricted query
            ' below; the user's GL company access still applies.
            Dim glCompanyKey As Long = u.OverrideBlank(Me.parms("glCompanyKey"), CLng(0))

            ' sql is a member, not a local, and every clause below is appended with &=, so it must
            ' be cleared here or it would still hold text from an earlier call.
            sql = ""

            ' Restrict by the GLCompanies to which the user has access (New for v. 2.1)
            If restrictToGLCompany() Then
                ' searchMode tells the function whether the result is being used
                ' for a report or in this case an allocation. In this case a service
                ' should not be an item.
                If searchMode <> "reports" Then

                Else

                    ' New version of query for multiple GLCompany
                    sql &= "Select " &
                            "DISTINCT " &
                            "s.ServiceKey as ItemKey, "

                    ' 2/17/2012 We no longer care about whether the item ID is within range
                    ' as they can enter a P.O without an expense account payable
                    ' in the tItem.ExpenseAccountKey
                    sql &= " 'LABOR' as Type " & vbCrLf
                    ' FormattedName joins description and code with a hyphen, for example
                    ' Description "Design" with ServiceCode "DES" gives "Design-DES". A blank or
                    ' null code gives just "Design", and a null description becomes an empty
                    ' string instead of making the whole value null.
                    sql &= " ,s.ServiceCode As ItemID " & vbCrLf
                    sql &= " ,s.Description as ItemName " & vbCrLf
                    sql &= " ,Case When ISNULL(s.ServiceCode, '') <> '' THEN ISNULL(s.Description, '') + '-' + ISNULL(s.ServiceCode, '') " & vbCrLf
                    sql &= " Else ISNULL(s.Description, '') " & vbCrLf
                    sql &= " End As FormattedName " & vbCrLf

                    sql &= " FROM " & vbCrLf
                    sql &= " tService s(nolock) " & vbCrLf
                    ' A service appears only if it is linked to a GL company the current user can
                    ' access. A service linked to several such companies would match more than
                    ' once, which is why the select uses DISTINCT.
                    sql &= " inner Join tGLCompanyAccess glca (nolock) On s.ServiceKey = glca.EntityKey And glca.Entity = 'tService'  " & vbCrLf
                    sql &= " inner Join tUserGLCompanyAccess uglca (nolock) On glca.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf
                    sql &= " Where s.CompanyKey = " & Me.companyKey & vbCrLf
                    sql &= " And uglca.UserKey = " & Me.userKey & vbCrLf
                    ' Narrows the result to one GL company, but only when the caller passed a
                    ' positive key.
                    If glCompanyKey > 0 Then
                        sql &= " And glca.GLCompanyKey = " & glCompanyKey & vbCrLf
                    End If
                    If activeOnly = True Then
                        sql &= " And s.Active = 1" & vbCrLf
                    End If

                    ' The search value is compared against UPPER of the columns, which makes the
                    ' match case-insensitive. When validateInput is set, the description or code
                    ' must equal the value exactly. Otherwise it only has to appear anywhere in
                    ' either one, so "DES" matches both "DESIGN" and "WEB DES".
                    If dbSafeUpperValue.Length > 0 Then
                        If validateInput Then
                            sql &= " And (" & vbCrLf
                            sql &= "     UPPER(s.Description) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= " OR  UPPER(s.ServiceCode) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= "     )" & vbCrLf

                        Else
                            sql &= " AND ( " & vbCrLf
                            sql &= "      UPPER(s.Description) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= " OR   UPPER(s.ServiceCode) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= "     )" & vbCrLf

                        End If
                    End If

                    ' UNION ALL takes its column names from the first select, so the item select
                    ' below must keep the same column count, order and compatible types. Rows are
                    ' not de-duplicated across the two halves.
                    sql &= " UNION ALL " & vbCrLf

                    ' New version of query for multiple GLCompany
                    sql &= " Select " &
                            "DISTINCT " &
                            "i.ItemKey, " & vbCrLf

                    ' Needed for broadcast media (and eventually other types)
                    sql &= " CASE ISNULL(i.ItemType, 0) " & vbCrLf
                    ' A null ItemType counts as 0 and falls through to 'Purchase'. For example,
                    ' ItemType 2 gives 'Broadcast' and ItemType 7 gives 'Purchase'.
                    sql &= " WHEN 1 THEN 'Print' " & vbCrLf
                    sql &= " WHEN 2 THEN 'Broadcast' " & vbCrLf
                    sql &= " WHEN 3 THEN 'Expense Report' " & vbCrLf
                    sql &= " WHEN 4 THEN 'Interactive' " & vbCrLf
                    sql &= " ELSE 'Purchase' " & vbCrLf
                    sql &= " END AS Type " & vbCrLf

                    sql &= " ,i.ItemID as ItemID " & vbCrLf
                    sql &= " ,i.ItemName As ItemName " & vbCrLf
                    ' Same naming rule as the services half: ItemName "Paper" with ItemID "P100"
                    ' gives "Paper-P100".
                    sql &= " ,CASE WHEN ISNULL(i.ItemID, '') <> '' THEN ISNULL(i.ItemName, '') + '-' + ISNULL(i.ItemID, '') " & vbCrLf
                    sql &= " Else ISNULL(i.ItemName, '') " & vbCrLf
                    sql &= " End As FormattedName " & vbCrLf

                    sql &= " FROM " & vbCrLf
                    sql &= " tItem i(nolock) " & vbCrLf
                    ' This applies the same GL company access rule as for services, but with
                    ' Entity 'tItem', so service and item access are recorded separately.
                    sql &= " inner Join tGLCompanyAccess glca (nolock) On i.ItemKey = glca.EntityKey And glca.Entity = 'tItem'  " & vbCrLf
                    sql &= " inner Join tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf
                    ' Because this is an outer join, items with no expense account, or with one
                    ' that matches no GL account, are still returned.
                    sql &= " Left outer join tGLAccount gla (nolock) On ISNULL(i.ExpenseAccountKey,0) = gla.GLAccountKey " & vbCrLf
                    sql &= " Where i.CompanyKey = " & Me.companyKey & vbCrLf
                    sql &= " And uglca.UserKey = " & Me.userKey & vbCrLf
                    If glCompanyKey > 0 Then
                        sql &= " And glca.GLCompanyKey = " & glCompanyKey & vbCrLf
                    End If
                    If activeOnly = True Then
                        sql &= " And i.Active = 1" & vbCrLf
                    End If

                    If dbSafeUpperValue.Length > 0 Then
                        If validateInput Then
                            sql &= " And (" & vbCrLf
                            sql &= "     UPPER(i.ItemName) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= " OR  UPPER(i.ItemID) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= "     )" & vbCrLf

                        Else
                            sql &= " AND ( " & vbCrLf
                            sql &= "      UPPER(i.ItemName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= " OR   UPPER(i.ItemID) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= "     )" & vbCrLf

                        End If
                    End If

                    ' In a union, ORDER BY sorts the combined result, so services and items are
                    ' interleaved by ItemID and then ItemName, not grouped by type.
                    sql &= " ORDER BY ItemID, ItemName" & vbCrLf
                End If
            Else
                ' OLD version which is now deprecated in favor of one that 
                ' Restricts by GL Company

                sql &= "Select " &
                        "DISTINCT " &
                        "s.ServiceKey as ItemKey, "

                sql &= " 'LABOR' as Type " & vbCrLf
                sql &= " ,s.ServiceCode As ItemID " & vbCrLf
                sql &= " ,s.Description as ItemName " & vbCrLf
                sql &= " ,Case When ISNULL(s.ServiceCode, '') <> '' THEN ISNULL(s.Description, '') + '-' + ISNULL(s.ServiceCode, '') " & vbCrLf
                sql &= " Else ISNULL(s.Description, '') " & vbCrLf
                sql &= " End As FormattedName " & vbCrLf

                sql &= " FROM " & vbCrLf
                sql &= " tService s(nolock) " & vbCrLf
                ' Without the restriction preference, only the owning company limits the services,
                ' and any glCompanyKey passed in is ignored.
                sql &= " Where s.CompanyKey = " & Me.companyKey & vbCrLf
                If activeOnly = True Then
                    sql &= " And s.Active = 1" & vbCrLf
                End If

                If dbSafeUpperValue.Length > 0 Then
                    If validateInput Then
                        sql &= " And (" & vbCrLf
                        sql &= "     UPPER(s.Description) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= " OR  UPPER(s.ServiceCode) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= "     )" & vbCrLf

                    Else
                        sql &= " AND ( " & vbCrLf
                        sql &= "      UPPER(s.Description) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= " OR   UPPER(s.ServiceCode) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= "     )" & vbCrLf

                    End If
                End If

                sql &= " UNION ALL " & vbCrLf

                ' The item select mirrors the restricted branch without the GL company joins,
                ' keeping the same column order so the union stays valid.
                sql &= " Select " &
                        "DISTINCT " &
                        "i.ItemKey," & vbCrLf

                ' Needed for broadcast media (and eventually other types)
                sql &= " CASE ISNULL(i.ItemType, 0) " & vbCrLf
                sql &= " WHEN 1 THEN 'Print' " & vbCrLf
                sql &= " WHEN 2 THEN 'Broadcast' " & vbCrLf
                sql &= " WHEN 3 THEN 'Expense Report' " & vbCrLf
                sql &= " WHEN 4 THEN 'Interactive' " & vbCrLf
                sql &= " ELSE 'Purchase' " & vbCrLf
                sql &= " END AS Type " & vbCrLf

                sql &= " ,i.ItemID as ItemID " & vbCrLf
                sql &= " ,i.ItemName As ItemName " & vbCrLf
                sql &= " ,CASE WHEN ISNULL(i.ItemID, '') <> '' THEN ISNULL(i.ItemName, '') + '-' + ISNULL(i.ItemID, '') " & vbCrLf
                sql &= " Else ISNULL(i.ItemName, '') " & vbCrLf
                sql &= " End As FormattedName " & vbCrLf

                sql &= " FROM " & vbCrLf
                sql &= " tItem i(nolock) " & vbCrLf
                sql &= " Left outer join tGLAccount gla (nolock) On ISNULL(i.ExpenseAccountKey,0) = gla.GLAccountKey " & vbCrLf
                sql &= " Where i.CompanyKey = " & Me.companyKey & vbCrLf
                If activeOnly = True Then
                    sql &= " And i.Active = 1" & vbCrLf
                End If

                If dbSafeUpperValue.Length > 0 Then
                    If validateInput Then
                        sql &= " And (" & vbCrLf
                        sql &= "     UPPER(i.ItemName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= " OR  UPPER(i.ItemID) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= "     )" & vbCrLf

                    Else
                        sql &= " AND ( " & vbCrLf
                        sql &= "      UPPER(i.ItemName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= " OR   UPPER(i.ItemID) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= "     )" & vbCrLf

                    End If
                End If

                sql &= " ORDER BY ItemID, ItemName" & vbCrLf
            End If


            ' execQuery runs whatever sql holds at this point, so every branch above must finish
            ' building the query before this call.
            Me.execQuery()

            Return setResponse()

        End Function


        ''' <summary>
        ''' Reads the RestrictToGLCompany preference for the company that owns the current user.
        ''' That is OwnerCompanyKey when set, otherwise the user's own CompanyKey. A null preference
        ''' counts as 0, and only a stored value of exactly 1 returns True.
        ''' </summary>
        Protected Function restrictToGLCompany() As Boolean
            Dim strSQL As String
            strSql = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
            strSql &= " from tUser u (nolock) "
            strSql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
            strSql &= " Where u.UserKey = " & Me.userKey

            ' Parameters are cleared before the plain-text query, so none left over from an
            ' earlier call are sent with it.
            d.RemoveParameters()
            Dim result As Integer = CInt(d.ExecScalar(CommandType.Text, strSql))
            If result = 1 Then
                Return True
            Else
                Return False
            End If
        End Function


    End Class


    ''' <summary>
    ''' Exposes deletion of spec sheets to the remote client.
    ''' </summary>
    Public Class SpecSheets : Inherits RemoteObjectHandler

        ''' <summary>
        ''' Passes the spec sheet key from the request, together with the current user's key, to
        ''' sptSpecSheetDelete. The response returned carries no data table.
        ''' </summary>
        Public Function deleteSpecSheet(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then
                Return Me.response
            End If

            d.RemoveParameters()
            d.AddParameter("@SpecSheetKey", Me.parms("SpecSheetKey"))
            d.AddParameter("@UserKey", SqlDbType.Int, 16, Me.userKey)

            d.ExecNonQuery("sptSpecSheetDelete")

            Me.setEndTime()
            Return Me.response
        End Function

    End Class


    ''' <summary>
    ''' HTTP handler that hands calendar requests to the iCal feed or the CalDAV class, depending on
    ''' the request path.
    ''' </summary>
    Public Class WJHttpHandler
        Implements System.Web.IHttpHandler

        Dim u As New Utilities

        Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
            Get
                ' Returning False makes ASP.NET create a new handler for each request instead of
                ' sharing one instance.
                Return False
            End Get
        End Property

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
            If context Is Nothing Then
                Return
            End If

            If context.Request Is Nothing Then
                Return
            End If

            Dim request As HttpRequest = context.Request

            ' Check the request to see if it is one of the paths we care about
            If Me.u.OverrideBlank(request.Path).ToUpper.IndexOf("/CALFEED") >= 0 Then
                Dim ical As New GALTEVIO.Framework.Sync.iCalFeed
                ical.processRequest(context)
            End If

            If Me.u.OverrideBlank(request.Path).ToUpper.IndexOf("/CALDAV") >= 0 Then
                Dim calDav As New GALTEVIO.Framework.Sync.CalDAV
                calDav.processRequest(context)
            End If


        End Sub
    End Class

    ''' <summary>
    ''' HTTP module that sends CalDAV requests to the CalDAV class at BeginRequest, before the
    ''' handler mapping is chosen.
    ''' </summary>
    Public Class WJRequestModule
        Implements System.Web.IHttpModule

        Sub Dispose() Implements System.Web.IHttpModule.Dispose

        End Sub
        Sub Init(ByVal context As System.Web.HttpApplication) Implements System.Web.IHttpModule.Init
            ' Registers the handler once per HttpApplication instance; ASP.NET calls Init for
            ' every application object it creates.
            AddHandler context.BeginRequest, AddressOf Me.beginRequestHandler

        End Sub

        Private Sub beginRequestHandler(ByVal sender As Object, ByVal e As EventArgs)
            Dim app As HttpApplication = DirectCast(sender, HttpApplication)
            Dim context As HttpContext = app.Context
            Dim request As HttpRequest
            Dim u As New Utilities

            If context Is Nothing Then
                Return
            End If

            If context.Request Is Nothing Then
                Return
            End If

            request = context.Request

            ' POST requests are left for the normal pipeline, so only other verbs on CalDAV paths
            ' are processed here.
            If request.RequestType = "POST" Then
                Return
            End If


            ' Check the request to see if it is one of the paths we care about
            If u.OverrideBlank(request.Path).ToUpper.IndexOf("/CALDAV") >= 0 Then
                Dim calDav As New GALTEVIO.Framework.Sync.CalDAV
                calDav.processRequest(context)
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Remote methods that load custom field definitions and the values stored for them.
    ''' </summary>
    Public Class CustomFields : Inherits RemoteObjectHandler

        ''' <summary>
        ''' Looks up the field definitions for the given entity key and entity name, and returns
        ''' them to the client as a table named "fieldDefinition".
        ''' </summary>
        Public Function loadFields(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then
                Return Me.response
            End If

            d.RemoveParameters()
            d.AddParameter("@EntityKey", Me.parms("entityKey"))
            d.AddParameter("@AssociatedEntity", Me.parms("entity"))

            Me.addTable(Me.d.ExecuteDataTable("spCF_tFieldSetGetEntityFields"), "fieldDefinition")
            Me.setEndTime()

            Return Me.response
        End Function

        ''' <summary>
        ''' Builds two maps keyed by FieldDefKey, one row at a time: one holds each field's stored
        ''' value, and the other holds the key of the row that stores it. The client can then show
        ''' values and refer back to their rows when it saves.
        ''' </summary>
        Public Function loadValues(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then
                Return Me.response
            End If

            d.RemoveParameters()
            ' The request's customFieldKey is what the stored procedure receives as
            ' @ObjectFieldSetKey.
            d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, Me.parms("customFieldKey"))
            Me.dt = Me.d.ExecuteDataTable("spCF_GetFieldData")

            Dim values As New ASObject
            Dim keys As New ASObject
            Dim dr As DataRow
            For Each dr In dt.Rows
                values.Add(dr("FieldDefKey"), dr("FieldValue"))
                keys.Add(dr("FieldDefKey"), dr("FieldValueKey"))
            Next

            ' The client reads these maps under the names "fieldValues" and "fieldKeys", so
            ' renaming them would break it.
            Me.data.Add("fieldValues", values)
            Me.data.Add("fieldKeys", keys)

            Me.setEndTime()
            Return Me.response

        End Function

    End Class

End Namespace
