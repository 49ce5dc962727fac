' Answers site-administration requests that arrive as an XML string in the "xml" form field,
' signed by the "ts" and "sig" fields, which u.VerifySiteAdminRequest checks before anything else
' runs. Page_Load raises the script timeout, parses the XML, calls one private handler chosen by
' the root element's Type attribute, and then restores the timeout. Most handlers read a
' CompanyKey or date attribute, run a query or named procedure through d, and write the resulting
' DataSet with its inline schema straight to the response stream. The lock, unlock, version and
' backup handlers write no body. Handlers share the page-level mlCompanyKey and ds fields, and
' each one overwrites them.
Imports GALTEVIO.Framework

Namespace WJAPP.Services
Public Class site_admin
    Inherits System.Web.UI.Page

    Protected d As New DAL
    Protected u As New Utilities
    Protected f As New Functions
    ''' <summary>
    ''' Page_Load resets this to an empty &lt;Response&gt; root for every request; GetFileStorage is
    ''' the only handler that appends to it and saves it.
    ''' </summary>
    Dim xResponseDoc As New System.Xml.XmlDocument
    Dim xResponse As Xml.XmlElement
    Dim mlUserKey As Long
    ''' <summary>
    ''' Each handler refills this from its request's CompanyKey attribute. Most of them fall back to
    ''' 0 when the attribute is missing or not numeric, so a bad key acts on company 0 rather than
    ''' raising.
    ''' </summary>
    Dim mlCompanyKey As Long
    ''' <summary>
    ''' Holds whichever result set the current handler fetched; it is replaced on every call and
    ''' never merged.
    ''' </summary>
    Dim ds As DataSet
    Dim sSQL As String
    Dim timeout As Long ' for resetting to original value after code change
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
        Dim xDoc As New System.Xml.XmlDocument
        Dim sXML As String
        ' Both verbs enter, but every request value below is read from Request.Form, which holds
        ' only values sent in a posted form body.
        If (Request.RequestType = "POST") Or (Request.RequestType = "GET") Then
            ' The saved value is put back both on the 403 exit and after dispatch, so the
            ' half-hour limit applies only to this request.
            timeout = Server.ScriptTimeout
            Server.ScriptTimeout = 1800 'set this to half an hour so this routine has time to run
            sXML = Request.Form("xml")

            Dim secError As String = ""
            ' The raw XML string is verified together with the timestamp and signature before it
            ' is parsed. On failure, secError carries the reason back by reference and is echoed
            ' inside the error attribute of a 403 body.
            If Not u.VerifySiteAdminRequest(sXML, Request.Form("ts"), Request.Form("sig"), secError) Then
                Server.ScriptTimeout = timeout
                Response.StatusCode = 403
                Response.Write("<Response error=""unauthorized: " & secError & """ />")
                Exit Sub
            End If

            ' A parse failure gets 400. xDoc stays empty and nothing is dispatched.
            Try
                xDoc.LoadXml(Request.Form("xml"))
            Catch ex As Exception
                Dim sError As String = ex.Message
                Response.StatusCode = 400
            End Try
            xResponseDoc.LoadXml("<Response></Response>")
            xResponse = xResponseDoc.DocumentElement

            ' An XmlDocument whose LoadXml failed has an empty OuterXml, so this test is how a
            ' parse failure skips dispatch.
            If xDoc.OuterXml.Length > 0 Then
                Dim x As Xml.XmlElement = xDoc.DocumentElement

                ' A Type value that no case lists runs nothing, so the response is an empty body
                ' with the default status. UpdateUsers is the one handler that takes no request
                ' element.
                Select Case x.Attributes("Type").Value
                    Case "GetCompanies"
                        GetCompanies(x)
                    Case "GetAllAdministratorUsers"
                        GetAllAdministratorUsers(x)
                    Case "GetFullUsers"
                        GetFullUsers(x)
                    Case "GetClientUsers"
                        GetClientUsers(x)
                    Case "GetCompanyUsers"
                        GetCompanyUsers(x)
                    Case "GetCompanyInfo"
                        GetCompanyInfo(x)
                    Case "LockCompany"
                        LockCompany(x)
                    Case "UnlockCompany"
                        UnlockCompany(x)
                    Case "SetProductVersion"
                        SetProductVersion(x)
                    Case "CompanyPerformance"
                        CompanyPerformance(x)
                    Case "CompanyPerformance2"
                        CompanyPerformance2(x)
                    Case "CompanyPerformanceDaily"
                        CompanyPerformanceDaily(x)
                    Case "GetActivations"
                        GetActivations(x)
                    Case "GetFileStorage"
                        GetFileStorage(x)
                    Case "BackupCompanyFromService"
                        BackupCompanyFromService(x)
                    Case "GetBackupLog"
                        GetBackupLog(x)
                    Case "GetUserCount"
                        GetUserCount(x)
                    Case "UpdateUsers"
                        UpdateUsers()
                End Select
            End If
            Server.ScriptTimeout = timeout
        End If
    End Sub

    Private Sub GetAllAdministratorUsers(ByVal xRequest As Xml.XmlElement)
        ' Returns every active user whose OwnerCompanyKey is null, administrator or not. The
        ' Administrator column is returned but not filtered on, and the request element is not
        ' read.
        Dim sSQL As String = "Select CompanyKey, UserKey, FirstName, LastName, Email, UserID, Administrator from tUser (nolock) Where Active = 1 and OwnerCompanyKey is null "

        d.RemoveParameters()

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ' WriteSchema puts an inline XSD ahead of the rows, so the receiver can rebuild the typed
        ' DataSet; the other DataSet handlers write the same way.
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub GetFullUsers(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String

        Try
            ' GetAttribute returns an empty string for a missing attribute, and assigning "" to a
            ' Long throws, which lands in the catch. CompanyKey="42" gives 42; a missing key or
            ' CompanyKey="abc" gives 0.
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try


        ' Matches users that belong to the company directly or are owned by it. It excludes
        ' client/vendor logins and users with an empty UserID, but keeps inactive users, who are
        ' shown through the Active column.
        sSQL = "Select UserKey, FirstName, LastName, UserID, Administrator, Active from tUser (nolock) Where (CompanyKey = " & mlCompanyKey & " OR OwnerCompanyKey = " & mlCompanyKey & ") and ClientVendorLogin = 0 and Len(UserID) > 0"

        d.RemoveParameters()

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub GetCompanyUsers(ByVal xRequest As Xml.XmlElement)
        Dim lCompanyKey As Long = 0
        ' TryParse leaves 0 when the value is not numeric. Unlike the other handlers, the key goes
        ' in as a parameter, only a direct CompanyKey match counts, and inactive users are
        ' included.
        Long.TryParse(xRequest.GetAttribute("CompanyKey"), lCompanyKey)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", lCompanyKey)

        ds = d.ExecuteDataset(CommandType.Text, "Select CompanyKey, UserKey, FirstName, LastName, Email, UserID, Active, Administrator from tUser (nolock) Where CompanyKey = @CompanyKey")
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub GetClientUsers(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String

        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try


        ' Uses the same company match as GetFullUsers, but keeps only active client/vendor logins.
        sSQL = "Select UserKey, FirstName, LastName, UserID, Administrator, Active from tUser (nolock) Where (CompanyKey = " & mlCompanyKey & " OR OwnerCompanyKey = " & mlCompanyKey & ") and Active = 1 and ClientVendorLogin = 1 and Len(UserID) > 0"

        d.RemoveParameters()

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub GetCompanies(ByVal xRequest As Xml.XmlElement)
        ' Lists active, unlocked top-level companies. The inner join to tPreference drops a
        ' company with no preference row. The left join keeps a company with no default address
        ' and returns nulls in its address columns.
        Dim sSQL As String = "SELECT tCompany.CompanyKey, tCompany.CompanyName, tAddress.Address1, tAddress.Address2, tAddress.Address3, tAddress.City, tAddress.State, tAddress.PostalCode, tAddress.Country, tPreference.AcademicAccount, tPreference.TestAccount, tPreference.DateJoined FROM tCompany INNER JOIN tPreference ON tCompany.CompanyKey = tPreference.CompanyKey LEFT OUTER JOIN tAddress ON tCompany.DefaultAddressKey = tAddress.AddressKey WHERE tCompany.Active = 1 AND tCompany.Locked = 0 AND tCompany.OwnerCompanyKey IS NULL"

        d.RemoveParameters()

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub

    Private Sub GetCompanyInfo(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String

        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try


        sSQL = "Select * from tCompany inner join tPreference on tCompany.CompanyKey = tPreference.CompanyKey "
        ' Returns every column of both tables for the one requested company.
        sSQL &= "Where tCompany.CompanyKey = " & mlCompanyKey

        d.RemoveParameters()

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub


    Private Sub LockCompany(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String

        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try

        ' Setting Locked removes the company from the GetCompanies list, because that query keeps
        ' only Locked = 0. No body is written.
        sSQL = "Update tCompany set Locked = 1 where CompanyKey = " & mlCompanyKey

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sSQL, True)

    End Sub

    Private Sub UnlockCompany(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String

        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try

        ' Reverses LockCompany, so the company appears again in GetCompanies if it is still
        ' active.
        sSQL = "Update tCompany set Locked = 0 where CompanyKey = " & mlCompanyKey

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sSQL, True)

    End Sub

    Private Sub SetProductVersion(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String = ""
        Dim sProductVersion As String = ""

        ' If CompanyKey fails to convert, the error is raised and no update runs.
        Try
            ' A missing ProductVersion attribute yields an empty string, which is still written as
            ' the new version. The rethrow leaves Page_Load before its closing timeout restore.
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
            sProductVersion = xRequest.GetAttribute("ProductVersion")
        Catch ex As Exception
            mlCompanyKey = 0
            Throw
        End Try

        sSQL = "Update tPreference Set ProductVersion = @ProductVersion Where CompanyKey = " & mlCompanyKey

        d.RemoveParameters()
        d.AddParameter("@ProductVersion", sProductVersion)
        d.ExecNonQuery(CommandType.Text, sSQL, True)

    End Sub


    Private Sub CompanyPerformance(ByVal xRequest As Xml.XmlElement)
        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try

        d.RemoveParameters()
        ' The company key goes to the procedure as a parameter; a bad key becomes 0 as in the
        ' other handlers.
        d.AddParameter("@CompanyKey", mlCompanyKey)

        ds = d.ExecuteDataset("spCompanyPerformance")
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub

    Private Sub CompanyPerformance2(ByVal xRequest As Xml.XmlElement)
        Dim iMonth, iYear As Integer

        Try
            ' Month and Year fall back together. With Month="3" and no Year, iMonth is first set
            ' to 3, then the Year conversion throws, and the catch sets both values to 1 and 1900.
            iMonth = xRequest.GetAttribute("Month")
            iYear = xRequest.GetAttribute("Year")
        Catch ex As Exception
            iMonth = 1
            iYear = 1900
        End Try

        d.RemoveParameters()
        d.AddParameter("@Month", iMonth)
        d.AddParameter("@Year", iYear)

        ds = d.ExecuteDataset("spCompanyPerformance2")
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub

    Private Sub CompanyPerformanceDaily(ByVal xRequest As Xml.XmlElement)
        Dim dtEndDate As Date
        Dim dt As DataTable

        Dim sDate As String
        Try
            sDate = xRequest.GetAttribute("Date")
            ' An empty Date attribute means the window starts today.
            If sDate = "" Then sDate = Today.ToShortDateString
        Catch ex As Exception
            sDate = Today.ToShortDateString
        End Try

        ds = New DataSet

        ' The window runs from the start date for 15 days, capped at today. A start 30 days ago
        ' gives 15 days, and a start 10 days ago gives 10. A start of today or later gives no days
        ' at all, so the DataSet is written empty.
        dtEndDate = CDate(sDate).AddDays(15)
        If dtEndDate > Today Then
            dtEndDate = Today
        End If

        ' Makes one procedure call per day, from the start date up to but not including the end
        ' date.
        While CDate(sDate) < dtEndDate
            d.RemoveParameters()
            d.AddParameter("@UsageDate", sDate)
            dt = d.ExecuteDataTable("spCompanyPerformanceDaily")
            ' Naming each table after its date string keeps the days apart within the one DataSet.
            dt.TableName = "Data_" & sDate
            ' A DataTable can belong to only one DataSet. The copy is detached from any set, so
            ' Add cannot fail because the returned table is already owned.
            ds.Tables.Add(dt.Copy)
            ' Assigning the Date back to the string formats it in the current culture. The next
            ' loop pass parses it again with CDate, and the next table name uses that format.
            sDate = CDate(sDate).AddDays(1)
        End While

        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub


    Private Sub UpdateUsers()

        Dim xDoc As New Xml.XmlDocument
        ' Builds a standalone <users> document with one <user> element per row this procedure
        ' returns, instead of writing a DataSet with schema.
        Dim dv As DataView = d.ExecuteDataView("sptUserGetTransfer")
        Dim xDataRow As Xml.XmlElement
        Dim drv As DataRowView
        Dim xRoot As Xml.XmlElement = xDoc.CreateElement("users")

        For Each drv In dv
            xDataRow = xDoc.CreateElement("user")
            u.XMLAppendChild(xDoc, xDataRow, "firstName", u.OverrideNull(drv("FirstName")), False)
            u.XMLAppendChild(xDoc, xDataRow, "lastName", u.OverrideNull(drv("LastName")), False)
            u.XMLAppendChild(xDoc, xDataRow, "email", u.OverrideNull(drv("Email")), False)
            u.XMLAppendChild(xDoc, xDataRow, "userID", u.OverrideNull(drv("UserID")), False)
            u.XMLAppendChild(xDoc, xDataRow, "password", u.OverrideNull(drv("Password")), False)
            ' Administrator and Active default to 0 when null and are sent as text, so every
            ' <user> carries both flags.
            u.XMLAppendChild(xDoc, xDataRow, "administrator", CStr(u.OverrideNull(drv("Administrator"), 0)), False)
            u.XMLAppendChild(xDoc, xDataRow, "phone", u.OverrideNull(drv("Phone")), False)
            u.XMLAppendChild(xDoc, xDataRow, "title", u.OverrideNull(drv("Title")), False)
            u.XMLAppendChild(xDoc, xDataRow, "active", CStr(u.OverrideNull(drv("Active"), 0)), False)
            ' UserKey, CompanyKey and CompanyName are passed without OverrideNull, unlike the
            ' other columns.
            u.XMLAppendChild(xDoc, xDataRow, "userKey", drv("UserKey"), False)
            u.XMLAppendChild(xDoc, xDataRow, "companyKey", drv("CompanyKey"), False)
            u.XMLAppendChild(xDoc, xDataRow, "companyName", drv("CompanyName"), True)
            u.XMLAppendChild(xDoc, xDataRow, "version", u.OverrideNull(drv("ProductVersion")), False)
            u.XMLAppendChild(xDoc, xDataRow, "securityGroupHeader", u.OverrideNull(drv("SecurityGroupHeader")), False)

            u.XMLAppendChild(xDoc, xDataRow, "updatedDate", u.OverrideNull(drv("DateUpdated")), False)
            u.XMLAppendChild(xDoc, xDataRow, "dateAdded", u.OverrideNull(drv("DateAdded")), False)
            u.XMLAppendChild(xDoc, xDataRow, "marketingRight", u.OverrideNull(drv("MarketingRight")), False)

            xRoot.AppendChild(xDataRow)
        Next

        xDoc.AppendChild(xRoot)
        ' The document is saved directly to the response; xResponseDoc is not used here.
        xDoc.Save(Response.OutputStream)
    End Sub

    Private Sub GetActivations(ByVal xRequest As Xml.XmlElement)
        Dim sDate1 As String
        Dim sDate2 As String
        Try
            ' GetAttribute returns an empty string for a missing attribute instead of throwing, so
            ' the 1900 and 2050 fallbacks apply only when an exception is raised.
            sDate1 = xRequest.GetAttribute("Date1")
            sDate2 = xRequest.GetAttribute("Date2")
        Catch ex As Exception
            sDate1 = "1/1/1900"
            sDate2 = "1/1/2050"
        End Try
        Dim sSQL As String = "Select tActivationLog.*, tUser.FirstName, tUser.LastName, tUser.CompanyKey, tUser.OwnerCompanyKey, ISNULL(tUser.RightLevel, 0) AS RightLevel from tActivationLog inner join tUser on tActivationLog.UserKey = tUser.UserKey Where "
        ' First excludes client/vendor logins that are still active. From the rest, it keeps
        ' activations still open that began on or before Date1, plus any activation deactivated on
        ' or after Date2.
        sSQL &= " NOT (DateDeactivated IS NULL and tUser.ClientVendorLogin = 1) AND "
        sSQL &= " ((DateDeactivated IS NULL and DateActivated <= @Date1) "
        sSQL &= " OR DateDeactivated >= @Date2)"

        d.RemoveParameters()
        d.AddParameter("@Date1", sDate1)
        d.AddParameter("@Date2", sDate2)

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub GetUserCount(ByVal xRequest As Xml.XmlElement)
        ' Produces one row per top-level company, with a correlated count of its active,
        ' non-client, named users, direct or owned. A company with no such users gets 0, and
        ' locked or inactive companies are still listed.
        Dim sSQL As String = "Select CompanyKey, (Select count(*) from tUser (nolock) Where (CompanyKey = c.CompanyKey or OwnerCompanyKey = c.CompanyKey) and Active = 1 and ClientVendorLogin = 0 and Len(UserID) > 0) as UserCount"
        sSQL &= " from tCompany c (nolock)"
        sSQL &= " Where c.OwnerCompanyKey is null"

        d.RemoveParameters()
        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub

    Private Sub GetFileStorage(ByVal xRequest As Xml.XmlElement)

        Dim dr As DataRow
        Dim bHaveCompanyLevelStorage As Boolean = False

        Dim bOpenFileStorageIssue As Boolean = False

        Dim sRoot As String = u.GetAppSetting("FileRoot")
        Dim fso
        Dim sameFolder
        ' The value reported means: -2 if no size was ever determined, -1 if the folder is missing
        ' or the config read failed, 0 if the server list is populated, and otherwise the folder
        ' size.
        Dim dFolderSize As Double = -2
        Dim oldDate As Date

        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try

        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", mlCompanyKey)
            dr = d.ExecuteDataRow("sptWebDAVFileGetSizeInfo")
            If Not dr Is Nothing Then
                ' When FileSizeDate is null, oldDate stays at its default minimum date, so the row
                ' counts as stale. A stored size is used only if it was recorded within the last
                ' 10 days.
                If u.OverrideNull(dr("FileSizeDate"), "") > "" Then oldDate = dr("FileSizeDate")
                If oldDate > Now.AddDays(-10) Then
                    dFolderSize = u.OverrideNull(dr("TotalWebDAVFileSize"), 0)
                    bHaveCompanyLevelStorage = True
                Else
                    bHaveCompanyLevelStorage = False
                    ' A stale stored size raises the issue flag, then falls through to measuring
                    ' the folder directly.
                    bOpenFileStorageIssue = True
                End If
            Else
                bHaveCompanyLevelStorage = False
            End If
        Catch ex As Exception
            ' Any error while reading the stored size also falls back to direct measurement, but
            ' without raising the issue flag.
            bHaveCompanyLevelStorage = False
        End Try
        If Not bHaveCompanyLevelStorage Then
            If f.usingWebDAV(mlCompanyKey) Then

                'Get list of servers they can connect to
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", mlCompanyKey)
                Dim servers As DataTable = d.ExecuteDataTable("sptWebDavServerGetList")

                ' When d.Populated is true after the server list call, the size is reported as 0
                ' and no folder is inspected.
                If d.Populated Then

                    dFolderSize = 0
                Else


                    Try
                        ' Reads DAVFilePath from the Web.config in the application's "files"
                        ' subfolder by parsing it as plain XML. The first matching add element
                        ' wins, and the company folder is that path with the company key appended.
                        Dim sConfigPath As String = u.EndsWith(System.Web.HttpContext.Current.Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath), "\") & "files\Web.config"
                        If System.IO.File.Exists(sConfigPath) Then
                            Dim xConfigDoc As New Xml.XmlDocument
                            xConfigDoc.Load(sConfigPath)
                            Dim xAppSettingsNodes As Xml.XmlNodeList = xConfigDoc.SelectNodes("/configuration/appSettings/add[@key='DAVFilePath']")
                            If Not xAppSettingsNodes Is Nothing Then
                                If xAppSettingsNodes.Count > 0 Then
                                    Dim xAppSettingsNode As Xml.XmlNode = xAppSettingsNodes.Item(0)
                                    If Not xAppSettingsNode Is Nothing Then

                                        Dim sDAVFilePath As String = u.XMLGetAttrValue(xAppSettingsNode, "value")
                                        If sDAVFilePath.Length > 0 Then

                                            If u.FolderExists(u.EndsWith(sDAVFilePath, "\") & mlCompanyKey) Then

                                                ' Folder.Size from the late-bound
                                                ' Scripting.FileSystemObject is the total byte size
                                                ' of the folder and everything under it.
                                                fso = Server.CreateObject("Scripting.FileSystemObject")
                                                sameFolder = fso.getfolder(u.EndsWith(sDAVFilePath, "\") & mlCompanyKey)
                                                dFolderSize = sameFolder.Size
                                            Else
                                                dFolderSize = -1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        dFolderSize = -1
                    End Try
                End If
            Else

                ' Companies that do not use WebDAV are measured under the FileRoot app setting,
                ' with the company key as the folder name.
                If u.FolderExists(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & mlCompanyKey) Then
                    fso = Server.CreateObject("Scripting.FileSystemObject")
                    sameFolder = fso.getfolder(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & mlCompanyKey)
                    dFolderSize = sameFolder.Size
                Else
                    dFolderSize = -1
                End If

            End If
        End If
        ' Both values become child elements of the shared <Response> root, and the whole document
        ' is then saved to the response.
        u.XMLAppendChild(xResponseDoc, xResponse, "FileStorage", CStr(dFolderSize), False)
        u.XMLAppendChild(xResponseDoc, xResponse, "OpenFileStorageIssue", bOpenFileStorageIssue.ToString, False)

        xResponseDoc.Save(Response.OutputStream)
    End Sub


    Private Sub BackupCompanyFromService(ByVal xRequest As Xml.XmlElement)
        Dim sNotifyMail As String = ""
        Dim iWithPassword As Integer = 0
        ' There is no Try here, so a missing or non-numeric CompanyKey throws out of Page_Load.
        mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        sNotifyMail = u.OverrideNull(xRequest.GetAttribute("NotifyEmail"), "")
        ' WithPassword is read only when the attribute is present; otherwise 0 is sent.
        If xRequest.HasAttribute("WithPassword") Then iWithPassword = u.OverrideNull(xRequest.GetAttribute("WithPassword"), "0")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
        d.AddParameter("@NotifyEmail", SqlDbType.VarChar, 200, sNotifyMail)
        d.AddParameter("@WithPassword", SqlDbType.TinyInt, 16, iWithPassword)

        ' Only runs the procedure with the three typed parameters and writes no response body.
        d.ExecNonQuery("sptBackupLogInsert")
    End Sub


    Private Sub GetBackupLog(ByVal xRequest As Xml.XmlElement)
        Dim sSQL As String

        Try
            mlCompanyKey = xRequest.GetAttribute("CompanyKey")
        Catch ex As Exception
            mlCompanyKey = 0
        End Try


        ' Returns the company's backup log rows, newest first by DateCreated.
        sSQL = "select * from tBackupLog (nolock) where CompanyKey = " & mlCompanyKey & " order by DateCreated desc"

        d.RemoveParameters()

        ds = d.ExecuteDataset(CommandType.Text, sSQL)
        ds.WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)

    End Sub

End Class
End Namespace
