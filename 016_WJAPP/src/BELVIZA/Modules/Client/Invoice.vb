' Lists a client-portal user's posted invoices, either open or fully paid. It resolves the user's
' company and parent company from cached rows and reads the user's clientPortal settings. It then
' assembles a SQL text query whose visibility filter widens with each enabled setting, runs it,
' and returns the rows as "invoices".
Imports WJ = GALTEVIO.Framework
Imports WJAPP
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Namespace WJAPP.Modules.Client
    Public Class Invoice
        Inherits WJ.RemoteObjectHandler
        ''' <summary>
        ''' Returns the inherited member f unchanged; here it supplies the cached user and company
        ''' rows.
        ''' </summary>
        Private ReadOnly Property appCache As GALTEVIO.Framework.Functions
            Get
                Return f
            End Get
        End Property

        Public Overloads Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
            Return MyBase.initRequest(request, validateTicket, True)
        End Function

        Public Function loadModule(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            If Not loaded("loaded") Then
                packageSetup(data, , "adminUserSettings,client_crview")
            End If

            ' Display options
            Dim displayOptions = parms("displayOptions")
            ' A missing or blank displayModeKey defaults to 1. The value 1 selects invoices with
            ' an open balance, and any other value selects those with none.
            Dim displayMode As Int16 = OverrideBlank(displayOptions("displayModeKey"), 1, "CleanNumber")

            ' Build security select
            Dim query As String

            Dim companyKey As Long
            Dim parentCompanyKey As Long = 0
            Dim userName = ""

            Dim rights As New WJ.Rights(userKey, True)
            Dim row As DataRow = appCache.GetUserRow(userKey)

            companyKey = OverrideNull(row("CompanyKey"), 0)
            row = appCache.GetCompanyRow(companyKey)
            If Not (row Is Nothing) Then
                ' If no company row is found, the parent key stays 0, so the parent-company clause
                ' would match ClientKey = 0.
                parentCompanyKey = OverrideNull(row("ParentCompanyKey"), 0)
            End If

            'Get Client Settings
            Dim s As New WJ.AppSession
            Dim CPSettings As ASObject = s.getSettings(userKey, "clientPortal")
            ' Each flag defaults to 0 when blank, and any nonzero value adds one OR clause below.
            Dim SFCC As Integer = OverrideBlank(CPSettings("clientPortal")("showInvoicesForCompany"), 0, "cleannumber")
            Dim SFCPC As Integer = OverrideBlank(CPSettings("clientPortal")("showInvoicesForParentCompany"), 0, "cleannumber")
            Dim SFCCC As Integer = OverrideBlank(CPSettings("clientPortal")("showInvoicesForChildCompany"), 0, "cleannumber")
            Dim SFAP As Integer = OverrideBlank(CPSettings("clientPortal")("showInvoicesForAssignedProjects"), 0, "cleannumber")

            query = "Select InvoiceKey, InvoiceNumber, InvoiceDate, DueDate, BilledAmount, OpenAmount, LayoutKey, InvoiceHeaderProjectNumber " &
                    "From vInvoice where InvoiceStatus = 4 AND CompanyKey = " & companyKey

            If displayMode = 1 Then
                query += " AND OpenAmount <> 0 "
            Else
                query += " AND OpenAmount = 0 "
            End If
            ' This opens a parenthesized OR group that is closed just before ordering. For
            ' example, userKey 7, companyKey 12 and only showInvoicesForCompany set give "AND
            ' ((PrimaryContactKey = 7) OR (ClientKey = 12)) Order By DueDate", so invoices where
            ' the user is primary contact always stay visible.
            query += "AND ((PrimaryContactKey = " & userKey & ")"

            If SFCC <> 0 Then
                query += " OR (ClientKey = " & companyKey & ")"
            End If
            If SFCPC <> 0 Then
                query += " OR (ClientKey = " & parentCompanyKey & ")"
            End If
            If SFCCC <> 0 Then
                query += " OR (ClientKey in (Select CompanyKey from tCompany where ParentCompanyKey = " & companyKey & "))"
            End If
            If SFAP <> 0 Then
                query += " OR (ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey = " & userKey & "))"
            End If

            query += ") Order By DueDate"

            data.Add("invoices", db.ExecuteDataTable(CommandType.Text, query))

            setResponse()
            Return response
        End Function

    End Class
End Namespace
