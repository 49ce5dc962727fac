Imports GALTEVIO.Framework

Namespace Services

Public Class site_admin
  Inherits GALTEVIO.Framework.Page
  Private xResponseDoc As New Xml.XmlDocument
  Private xResponse As Xml.XmlElement
  Private mlUserKey As Long
  Private mlCompanyKey As Long
  Private ds As DataSet
  Private sSQL As String
  Private timeout As Long
  
#Region " Web Form Designer Generated Code "
  
  '''<summary>
  '''Required method for Designer support - do not modify
  '''the contents of this method with the code editor.
  '''</summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()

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
    
    Dim xRequestDoc As New Xml.XmlDocument
    Dim xRequest As Xml.XmlElement
    Dim sRequestType As String
    Dim sXML As String
    
    If Request.RequestType = "POST" Then
      
      ' Input
      timeout = Server.ScriptTimeout
      Server.ScriptTimeout = 1800
      
      sXML = Request.Form("xml")

      ' Only a request the admin site signed is answered.
      Dim secError As String = ""
      If Not util.VerifySiteAdminRequest(sXML, Request.Form("ts"), Request.Form("sig"), secError) Then
        Server.ScriptTimeout = timeout
        Response.StatusCode = 403
        Response.Write("<Response error=""unauthorized: " & secError & """ />")
        Exit Sub
      End If

      Try
        xRequestDoc.LoadXml(Request.Form("xml"))
      Catch exc As Exception
        Dim s As String = exc.Message
        Response.StatusCode = 400
      End Try
      
      ' Response Header XML
      xResponseDoc.LoadXml("<Response></Response>")
      xResponse = xResponseDoc.DocumentElement
      
      If xRequestDoc.OuterXml.Length > 0 Then
        ' Get Request Type
        xRequest = xRequestDoc.DocumentElement
        sRequestType = xRequest.Attributes("Type").Value
        
        Select Case sRequestType
          Case "GetCompanies"
            GetCompanies(xRequest)
            
          Case "GetAllAdministratorUsers"
            GetAllAdministratorUsers(xRequest)
            
          Case "GetFullUsers"
            GetFullUsers(xRequest)
            
          Case "GetClientUsers"
            GetClientUsers(xRequest)
            
          Case "GetCompanyInfo"
            GetCompanyInfo(xRequest)
            
          Case "LockCompany"
            LockCompany(xRequest)
            
          Case "UnlockCompany"
            UnlockCompany(xRequest)
            
          Case "SetProductVersion"
            SetProductVersion(xRequest)
            
          Case "CompanyPerformance"
            CompanyPerformance(xRequest)
            
          Case "CompanyPerformance2"
            CompanyPerformance2(xRequest)
            
          Case "CompanyPerformanceDaily"
            CompanyPerformanceDaily(xRequest)
          
          Case "GetActivations"
            GetActivations(xRequest)
            
          Case "GetFileStorage"
            GetFileStorage(xRequest)
            
          Case "BackupCompanyFromService"
            BackupCompanyFromService(xRequest)
            
          Case "GetBackupLog"
            GetBackupLog(xRequest)
            
          Case "GetUserCount"
            GetUserCount(xRequest)
            
          Case "UpdateUsers"
            UpdateUsers()
            
        End Select
        
      End If
      
      Server.ScriptTimeout = timeout
      
    End If
    
  End Sub


  Private Sub GetAllAdministratorUsers(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets all inhouse users.
    
    Dim sSQL As String
    
    sSQL = "Select CompanyKey, UserKey, FirstName, LastName, Email, UserID, Administrator " & _
           "from tUser " & _
           "Where Active = 1 " & _
           "and OwnerCompanyKey is null "
          
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub

  Private Sub GetFullUsers(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets all users.
    
    Dim sSQL As String

    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    sSQL = "Select * from tUser " & _
        "Where (CompanyKey = " & mlCompanyKey & " OR OwnerCompanyKey = " & mlCompanyKey & ") " & _
        "and ClientVendorLogin = 0 " & _
        "and Len(UserID) > 0"
          
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub

  Private Sub GetClientUsers(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets all portal users.
    
    Dim sSQL As String
    
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    sSQL = "Select * from tUser " & _
        "Where (CompanyKey = " & mlCompanyKey & " OR OwnerCompanyKey = " & mlCompanyKey & ") " & _
        "and Active = 1 " & _
        "and ClientVendorLogin = 1 " & _
        "and Len(UserID) > 0"
          
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub
  
  Private Sub GetCompanies(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets all companies.
    
    Dim sSQL As String
    
    sSQL = "Select tCompany.CompanyKey, tCompany.CompanyName, " & _
                     "tAddress.Address1, tAddress.Address2, tAddress.Address3, tAddress.City, tAddress.State, tAddress.PostalCode, tAddress.Country, " & _
                     "tPreference.DateJoined " & _
                     "from tCompany inner join tPreference on tCompany.CompanyKey = tPreference.CompanyKey " & _
                     "left outer join tAddress on tCompany.DefaultAddressKey = tAddress.AddressKey " & _
                     "Where tCompany.Active = 1 " & _
                     "And tCompany.Locked = 0 " & _
                     "and tCompany.OwnerCompanyKey is null"
          
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub

  Private Sub GetCompanyInfo(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets the information of one company.
    
    Dim sSQL As String
    
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    sSQL = "Select * " & _
           "from tCompany " & _
           "inner join tPreference on tCompany.CompanyKey = tPreference.CompanyKey " & _
           "Where tCompany.CompanyKey = " & mlCompanyKey
          
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)


  End Sub

  Private Sub LockCompany(ByVal xRequest As Xml.XmlElement)
    
    ' This function locks a company.

    Dim sSQL As String
    
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    sSQL = "Update tCompany " & _
           "set Locked = 1 " & _
           "where CompanyKey = " & mlCompanyKey
           
    SQL.RemoveParameters(False)
    SQL.ExecNonQuery(CommandType.Text, sSQL, True)
    
  End Sub
   
  Private Sub UnlockCompany(ByVal xRequest As Xml.XmlElement)
    
    ' This function unlocks a company.
    
    Dim sSQL As String
    
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    sSQL = "Update tCompany " & _
           "set Locked = 0 " & _
           "where CompanyKey = " & mlCompanyKey
          
    SQL.RemoveParameters(False)
    SQL.ExecNonQuery(CommandType.Text, sSQL, True)
    
  End Sub
  
  Private Sub SetProductVersion(ByVal xRequest As Xml.XmlElement)
    
    ' This function sets the product version for a company.

    Dim sSQL As String
    Dim sProductVersion As String
    
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
      sProductVersion = xRequest.GetAttribute("ProductVersion")
    Catch exc As Exception
      mlCompanyKey = 0
      Throw
    End Try
    
    sSQL = "Update tPreference Set ProductVersion = '" & Replace(sProductVersion, "'", "''") & "' " & _
           "Where CompanyKey = " & mlCompanyKey
          
    SQL.RemoveParameters(False)
    SQL.ExecNonQuery(CommandType.Text, sSQL, True)

  End Sub

  Private Sub CompanyPerformance(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets the performance data for a company.

    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    SQL.RemoveParameters(False)
    SQL.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    ds = sql.ExecuteDataset("spCompanyPerformance")
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub
  
  Private Sub CompanyPerformance2(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets the performance data for a given month.

    Dim month As Integer
    Dim year As Integer
        
    Try
      month = xRequest.GetAttribute("Month")
      year = xRequest.GetAttribute("Year")
    Catch exc As Exception
      month = 1
      year = 1900
    End Try
    
    SQL.RemoveParameters(False)
    SQL.AddParameter("@Month", month, 0, 0)
    SQL.AddParameter("@Year", year, 0, 0)
    ds = sql.ExecuteDataset("spCompanyPerformance2")
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub
  
  Private Sub CompanyPerformanceDaily(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets the daily logins for every company on a given day.
    
    Dim usageDate As String
    dim stopDate as DateTime
    Dim dt As DataTable
        
    Try
			usageDate = xRequest.GetAttribute("Date")

		Catch exc As Exception
      usageDate = Today.ToShortDateString()
    End Try
    
    ds	= new DataSet()
    If usageDate = "" Then usageDate = Today.ToShortDateString()
    stopDate = CDate(usageDate).AddDays(15)
		If stopDate > Today Then
			stopDate = Today
		end if
		
		
    While CDate(usageDate) < stopDate
			SQL.RemoveParameters(False)
			SQL.AddParameter("@UsageDate", usageDate, 0, 0)
      
			dt = sql.ExecuteDataTable("spCompanyPerformanceDaily")
			dt.TableName = "Data_" & usageDate

			ds.Tables.Add(dt.Copy())
			usageDate = CDate(usageDate).AddDays(1)
		end while
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)

  End Sub
  
  
  
  Private Sub UpdateUsers()
    
    Dim dv As DataView
    Dim drv As DataRowView
    Dim xUserDoc As New Xml.XmlDocument
    Dim xUserList As Xml.XmlElement
    Dim xUser As Xml.XmlElement
    
    dv = SQL.ExecuteDataView("sptUserGetTransfer")
    
    ' Create the user list DOM.
    xUserList = xUserDoc.CreateElement("users")
    For Each drv In dv

	  xUser = xUserDoc.CreateElement("user")

	  util.XMLAppendChild(xUserDoc, xUser, "firstName", util.OverrideNull(drv.Item("FirstName")), False)
      util.XMLAppendChild(xUserDoc, xUser, "lastName", util.OverrideNull(drv.Item("LastName")), False)
      util.XMLAppendChild(xUserDoc, xUser, "email", util.OverrideNull(drv.Item("Email")), False)
      util.XMLAppendChild(xUserDoc, xUser, "userID", util.OverrideNull(drv.Item("UserID")), False)
      util.XMLAppendChild(xUserDoc, xUser, "password", util.OverrideNull(drv.Item("Password")), False)
      u.XMLAppendChild(xUserDoc, xUser, "administrator", CStr(u.OverrideNull(drv.Item("Administrator"), 0)), False)
      util.XMLAppendChild(xUserDoc, xUser, "phone", util.OverrideNull(drv.Item("Phone")), False)
      util.XMLAppendChild(xUserDoc, xUser, "title", util.OverrideNull(drv.Item("Title")), False)
      u.XMLAppendChild(xUserDoc, xUser, "active", CStr(u.OverrideNull(drv.Item("Active"), 0)), False)
      util.XMLAppendChild(xUserDoc, xUser, "userKey", drv.Item("UserKey"), False)
      util.XMLAppendChild(xUserDoc, xUser, "companyKey", drv.Item("CompanyKey"), False)
      util.XMLAppendChild(xUserDoc, xUser, "companyName", drv.Item("CompanyName"), True)
      util.XMLAppendChild(xUserDoc, xUser, "version", util.OverrideNull(drv.Item("ProductVersion")), False)
      util.XMLAppendChild(xUserDoc, xUser, "securityGroupHeader", util.OverrideNull(drv.Item("SecurityGroupHeader")), False)
      util.XMLAppendChild(xUserDoc, xUser, "updatedDate", util.OverrideNull(drv.Item("DateUpdated")), False)
      util.XMLAppendChild(xUserDoc, xUser, "dateAdded", util.OverrideNull(drv.Item("DateAdded")), False)
      util.XMLAppendChild(xUserDoc, xUser, "marketingRight", util.OverrideNull(drv.Item("MarketingRight")), False)
      
      xUserList.AppendChild(xUser)

    Next

    'Add the complete userlist to the data
    xUserDoc.AppendChild(xUserList)
    
    ' Output to default client.
    xUserDoc.Save(Response.OutputStream)
    
  End Sub
  
  Private Sub GetActivations(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets the list of activations in the given date range

    Dim sSQL As String
    Dim sDate1 As String
    Dim sDate2 As String

    Try
      sDate1 = xRequest.GetAttribute("Date1")
      sDate2 = xRequest.GetAttribute("Date2")
    Catch exc As Exception
      sDate1 = "1/1/1900"
      sDate2 = "1/1/2050"
    End Try
    
    sSQL = "Select tActivationLog.*, tUser.FirstName, tUser.LastName, tUser.CompanyKey, tUser.OwnerCompanyKey, ISNULL(tUser.RightLevel, 0) AS RightLevel " & _
           "from tActivationLog " & _
           "inner join tUser on tActivationLog.UserKey = tUser.UserKey " & _
           "Where " & _
           " NOT (DateDeactivated IS NULL and tUser.ClientVendorLogin = 1) AND " & _
           " ((DateDeactivated IS NULL and DateActivated <= '" + Replace(sDate1, "'", "''") + "') " & _
           " OR DateDeactivated >= '" + Replace(sDate2, "'", "''") + "')"
    
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)
    
  End Sub
  
  Private Sub GetUserCount(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets a list of user counts in every company
    
    Dim sSQL As String

    sSQL = "Select CompanyKey, (Select count(*) from tUser (nolock) Where (CompanyKey = c.CompanyKey or OwnerCompanyKey = c.CompanyKey) and Active = 1 and ClientVendorLogin = 0 and Len(UserID) > 0) as UserCount"
    sSQL &= " from tCompany c (nolock)"
    sSQL &= " Where c.OwnerCompanyKey is null"
          
    SQL.RemoveParameters(False)
    ds = sql.ExecuteDataset(System.Data.CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)
    
  End Sub
  
  Private Sub GetFileStorage(ByVal xRequest As Xml.XmlElement)
    
    ' This function gets the file storage size for the given company.
    
    Dim foundCachedSize As Boolean = False
    Dim openFileStorageIssue As Boolean = False 'Used to determine if there is a problem if a company with a lot of data doesn't have a cached filesize
    Dim fileRoot As String = util.GetAppSetting("FileRoot")
    Dim size As Double = -2
						
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    'Try to get company's cached file size
    Try
      SQL.RemoveParameters(False)
      SQL.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
      Dim dr As DataRow = SQL.ExecuteDataRow("sptWebDAVFileGetSizeInfo")
      If Not dr Is Nothing Then
        Dim fileSizeDate As Date
        If util.OverrideNull(dr("FileSizeDate"), "") > "" Then
          fileSizeDate = CDate(dr("FileSizeDate"))
        End If
        
        'Check for cached file size that is not outdated
        If fileSizeDate > Now.AddDays(-10) Then
          size = util.OverrideNull(dr("TotalWebDAVFileSize"), 0)
          foundCachedSize = True
        Else
          foundCachedSize = False
          openFileStorageIssue = True
        End If
      Else
        'No record of cached file size
        foundCachedSize = False
      End If
    Catch ex As Exception
      'Recalculate the size
      'Note that this try/catch may slow down the performance of sites, so it may be best to remove at some point
      foundCachedSize = False
    End Try
    
    If Not foundCachedSize Then
      If f.usingWebDAV(mlCompanyKey) Then
        'Check for a mapped drive.  Note that webdav does not support file size here, so we check
        'if a web daf file path has been created and get it's size
        SQL.RemoveParameters(False)
        SQL.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        Dim dt As DataTable
        dt = SQL.ExecuteDataTable("sptWebDavServerGetList")
        
        If SQL.Populated Then
          'No file path set, so set it to zero
          size = 0
        Else
          'Need to create web file path, so calculate size
        
          Try
            Dim webConfig As String = util.EndsWith(System.Web.HttpContext.Current.Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath), "\") & "files\Web.config"
            
            If System.IO.File.Exists(webConfig) Then
              Dim xmlDoc As Xml.XmlDocument = New Xml.XmlDocument
              xmlDoc.Load(webConfig)
              
              Dim nodes As Xml.XmlNodeList = xmlDoc.SelectNodes("/configuration/appSettings/add[@key='DAVFilePath']")
              If Not nodes Is Nothing Then
                If nodes.Count > 0 Then
                  Dim node As Xml.XmlNode = nodes(0)
                  If Not node Is Nothing Then
                    Dim path As String = u.XMLGetAttrValue(node, "value")
                    If path.Length > 0 Then
                      If util.FolderExists(util.EndsWith(path, "\") & mlCompanyKey, False) Then
                        Dim fso As Object
                        fso = Server.CreateObject("Scripting.FileSystemObject")
                        Dim folder As Object
                        folder = fso.getfolder(util.EndsWith(path, "\") & mlCompanyKey)
                        size = folder.size
                      Else
                        size = -1
                      End If
                    End If
                  End If
                End If
              End If
            End If
          Catch ex As Exception
            size = -1 'Folder does not exist, so make size -1
          End Try
        
        End If
      Else
        'Company doesn't use mapped drive
        If util.FolderExists(util.EndsWith(util.GetAppSetting("FileRoot"), "\") & mlCompanyKey, False) Then
          Dim fso As Object
          fso = Server.CreateObject("Scripting.FileSystemObject")
          Dim folder As Object
          folder = fso.getfolder(util.EndsWith(util.GetAppSetting("FileRoot"), "\") & mlCompanyKey)
          size = folder.size
        Else
          size = -1 'Folder does not exist, so make size -1
        End If
      End If
    End If
    
    u.XMLAppendChild(xResponseDoc, xResponse, "FileStorage", CStr(size), False)
    util.XMLAppendChild(xResponseDoc, xResponse, "OpenFileStorageIssue", openFileStorageIssue.ToString, False)
    xResponseDoc.Save(Response.OutputStream)
    
  End Sub
  
  Private Sub BackupCompanyFromService(ByVal xRequest As Xml.XmlElement)
    
    ' This function backs up a company.  Effectively it inserts a row in the 
    ' backuplog table, which a service on the front end will pick up
    
    Dim notifyEmail As String = ""
    Dim withPassword As Integer = 0
    
    mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    notifyEmail = util.OverrideNull(xRequest.GetAttribute("NotifyEmail"), "")
    withPassword = util.OverrideNull(xRequest.GetAttribute("WithPassword"), "0")
    
    SQL.RemoveParameters(False)
    SQL.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
    SQL.AddParameter("@NotifyEmail", SqlDbType.VarChar, 200, notifyEmail, 0, 0)
    SQL.AddParameter("@WithPassword", SqlDbType.TinyInt, 16, withPassword, 0, 0)
    SQL.ExecNonQuery("sptBackupLogInsert")
    
  End Sub
  
  Private Sub GetBackupLog(ByVal xRequest As Xml.XmlElement)
    Dim sSQL As String
    
    Try
      mlCompanyKey = xRequest.GetAttribute("CompanyKey")
    Catch exc As Exception
      mlCompanyKey = 0
    End Try
    
    sSQL = "select * from tBackupLog (nolock) where CompanyKey = " & mlCompanyKey & " order by DateCreated desc"
    SQL.RemoveParameters(False)
    ds = SQL.ExecuteDataset(CommandType.Text, sSQL)
    
    ' Write back the DATA.
    ds.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)
    
  End Sub
End Class

End Namespace
