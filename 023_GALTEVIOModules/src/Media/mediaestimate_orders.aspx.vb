' Lists the purchase orders of one media estimate and lets the user narrow them with search
' filters. Page_Load reads the estimate key from the query string. On postback it also reads the
' posted command button. It then calls getdata before building the tabs and the Search button.
' getdata turns the posted filter fields into a WHERE clause over vListing_MediaOrder and sets the
' resulting view as PageList's data source. EditLink builds an edit icon for each row, and
' StatusDD builds the status options from msOrderStatus, which getdata sets, so StatusDD reflects
' the filter only after getdata has run.
#Region " Namespaces "
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Math
Imports ABCUpload
Imports WJRpt
Imports System.Web.Mail
Imports GALTEVIO.Framework.Fields
Imports GALTEVIO.Framework.Translate
#End Region
Namespace Media
Partial Class mediaestimate_orders
    Inherits GALTEVIO.Framework.Page

#Region "variables"

    '****************************
    'used for Security.asp
    'treated as Read Only variables
    '****************************
    Protected msProjectNumber As String
    Protected ReportEditLink As String

    '****************************
    '  Page specific variables
    'treated as Read Only variables
    '****************************
    Protected mlMediaEstimateKey As Long
    Protected mbDisplayGrid As Boolean

    '****************************
    '  Page specific variables
    'treated as Read/Write variables
    '****************************
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True

        ' Standard page setup
        InitPage("media_editestimate", "")

        ' Retrieve unique record identifier from link
        mlMediaEstimateKey = u.OverrideBlank(QS("MediaEstimateKey", False), 0L, "")

        '****************************
        '  Page specific variables
        '****************************
        If IsPostBack Then
            ' The posted CommandButton value is read only on postback, with "Refresh" passed as
            ' the fallback argument.
            msCommandButton = u.OverrideBlank(Request.Form("CommandButton"), "Refresh")
        End If

        '****************************
        ' Get Display Data
        '****************************
        getdata()
        Dim oFormTabs As GALTEVIO.Framework.Controls.FormTabs = ctlFormTabs
        oFormTabs.Theme = mlTheme
        oFormTabs.CCSection = GALTEVIO.Framework.Controls.CCSection.Media
        oFormTabs.AddCrumb("Estimate Orders", "")
        ' The Estimate and Orders tabs are added only outside add mode. In add mode only the
        ' "Estimate Orders" crumb is shown.
        If mbAddMode = False Then
            oFormTabs.AddTab("Estimate", u.BuildLink("mediaestimate_detail.aspx", "MediaEstimateKey=" & mlMediaEstimateKey, False), 80, False)
            oFormTabs.AddSelectedTab("Orders", 80)
        End If
        oFormTabs = Nothing

        Dim oFormButtons As GALTEVIO.Framework.Controls.FormButtons = ctlFormButtons
        oFormButtons.AddButton(" Search ")
        oFormButtons = Nothing

        AddField("MediaEstimateKey", mlMediaEstimateKey)


    End Sub

    ''' <summary>
    ''' Builds the clause from the estimate key and appends each non-empty posted filter, doubling
    ''' single quotes in the text values. For example, key 5 with vendor AB and status Closed gives:
    ''' where MediaEstimateKey = 5 and [Vendor ID] = 'AB' and [Status] = 'Closed'.
    ''' </summary>
    Private Sub getdata()
        Dim sWhere As String = "where MediaEstimateKey = " & mlMediaEstimateKey.ToString
        Dim sAnd As String = ""
        msVendorID = u.OverrideBlank(Request.Form("txtVendorID"))
        sAnd = ""
        If msVendorID.Length > 0 Then
            ' sWhere already holds the key condition, so this test always passes and every filter
            ' is joined with " and ". sAnd is reset before each filter.
            If sWhere.Length > 0 Then
                sAnd = " and "
            End If
            sWhere = sWhere & sAnd & " [Vendor ID] = '" & msVendorID.Replace("'", "''") & "'"
        End If
        msOrderNumber = u.OverrideBlank(Request.Form("txtOrderNumber"))
        sAnd = ""
        If msOrderNumber.Length > 0 Then
            If sWhere.Length > 0 Then
                sAnd = " and "
            End If
            sWhere = sWhere & sAnd & " [Order Number] = '" & msOrderNumber.Replace("'", "''") & "'"
        End If
        msOrderDate1 = u.OverrideBlank(Request.Form("txtOrderDate1"))
        sAnd = ""
        If msOrderDate1.Length > 0 Then
            ' A date bound is applied only when ValidateDate accepts it, so an unparseable date is
            ' ignored and raises no error.
            If u.ValidateDate(msOrderDate1, "") Then
                If sWhere.Length > 0 Then
                    sAnd = " and "
                End If
                ' The two date bounds are inclusive. Giving both dates selects a closed range, and
                ' giving one leaves that side open.
                sWhere = sWhere & sAnd & " [Order Date] >= '" & msOrderDate1.Replace("'", "''") & "'"
            End If
        End If
        msOrderDate2 = u.OverrideBlank(Request.Form("txtOrderDate2"))
        sAnd = ""
        If msOrderDate2.Length > 0 Then
            If u.ValidateDate(msOrderDate2, "") Then
                If sWhere.Length > 0 Then
                    sAnd = " and "
                End If
                sWhere = sWhere & sAnd & " [Order Date] <= '" & msOrderDate2.Replace("'", "''") & "'"
            End If
        End If
        msOrderStatus = u.OverrideBlank(Request.Form("cboStatus"))
        sAnd = ""
        If msOrderStatus.Length > 0 Then
            If sWhere.Length > 0 Then
                sAnd = " and "
            End If
            ' The status is matched exactly, so it must equal one of the option values that
            ' StatusDD produces.
            sWhere = sWhere & sAnd & " [Status] = '" & msOrderStatus.Replace("'", "''") & "'"
        End If

        d.RemoveParameters(False)

        d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, mlMediaEstimateKey, 0, 0)

        PageList.DataSource = d.ExecuteDataView(CommandType.Text, "select PurchaseOrderKey, POKind, [Order Number], [Order Date], [Project Full Name], [Amount Net], [Amount Gross], [Amount Open], [Amount Invoiced], VendorKey, [Vendor Full Name] from vListing_MediaOrder (nolock) " & sWhere)

    End Sub

    ''' <summary>
    ''' POKind 1 links to io_header.aspx and POKind 2 links to bc_header.aspx, each only if its
    ''' right check passes. Any other kind, or a failed check, returns an empty string, so that row
    ''' shows no icon. The links open in the window named "editorder".
    ''' </summary>
    Protected Function EditLink(ByVal row As DataRowView) As String
        If row("POKind") = 1 Then
            'Io
            If s.Right("media_editio") Then
                Return "<a href=""io_header.aspx?PurchaseOrderKey=" & row("PurchaseOrderKey") & """ target=""editorder""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
            End If
        End If

        If row("POKind") = 2 Then
            'BuyingContract
            If s.Right("media_editbc") Then
                Return "<a href=""bc_header.aspx?PurchaseOrderKey=" & row("PurchaseOrderKey") & """ target=""editorder""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The first option is blank, and choosing it leaves the status filter off in getdata.
    ''' msOrderStatus is passed along with the option markup so the last posted status stays
    ''' selected.
    ''' </summary>
    Protected Function StatusDD() As String
        StatusDD = u.DDSetSelected("<option value=''> </option>" & _
                                    "<option value='Not Sent for Approval'>Not Sent for Approval</option>" & _
                                    "<option value='Sent for Approval'>Sent for Approval</option>" & _
                                    "<option value='Open Approved'>Open Approved</option>" & _
                                    "<option value='Closed'>Closed</option>" _
                                    , msOrderStatus)
    End Function

End Class
End Namespace
