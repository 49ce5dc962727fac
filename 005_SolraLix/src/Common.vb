''' <summary>
''' Keeps program-wide state in module-level fields: gsMain holds the settings tables, grSettings
''' points at the settings row in use, and gsConn holds the SQL Server connection string built from
''' that row. LoadSettings ties them together. gsMain must already be assigned when it runs. It
''' fills gsMain from XML, makes sure one SiteSetting row exists, then rebuilds gsConn from that
''' row's database fields. BuildConnString assembles such a string, and TestConnection checks one by
''' trying to open it.
''' </summary>
Public Module Common
    Public gsMain As Data
    
    Public gsConn As String
    
    Public grSettings As Data.SiteSettingRow
    
    Public Function BuildConnString(ByVal Server As String, ByVal DB As String, ByVal UserID As String, ByVal Password As String) As String
        ' Parts are joined in a fixed order with no quoting, so ("s","d","x","p") gives
        ' "Trusted_Connection=false;server=s;database=d;User ID=x;password=p".
        Dim tmp As String = "Trusted_Connection=false"
        tmp += ";server=" & Server
        tmp += ";database=" & DB
        tmp += ";User ID=" & UserID
        tmp += ";password=" & Password
        
        Return tmp
        
    End Function
    
    Public Function TestConnection(ByVal ConnectionString As String) As Boolean
        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim e As System.Data.SqlClient.SqlException
        
        ' The Finally block runs before either Return, so the connection is disposed on both
        ' paths. True only means that Open succeeded once.
        Try
            cn.ConnectionString = ConnectionString
            cn.Open()
            
        Catch e
            Return False
            
        Finally
            cn.Dispose()
            cn = Nothing
        End Try
        
        Return True
    End Function
    
    Sub LoadSettings(ByVal sPath As String)
        
        ' ReadXml adds the file's rows to whatever gsMain already holds; with no file the tables
        ' are left as they are.
        If u.FileExists(sPath, False) Then gsMain.ReadXml(sPath)
        
        
        ' An empty SiteSetting table gets one default row, so the read of index 0 below finds a
        ' row. The default row is only added in memory, not written back to sPath.
        If gsMain.SiteSetting.Count.Equals(0) Then
            grSettings = gsMain.SiteSetting.NewSiteSettingRow
            With grSettings
                .BeginEdit()
                .ProcessAtStart = False
                .POPProcess = False
                .AutoScheduleRun = False
                .NotificationRun = False
                .CalendarRun = False
                ' The time strings start with today's short date, so their format follows the
                ' current culture.
                .AutoScheduleTime = Today.ToShortDateString & " 1:00 AM"
                .NotificationTime = Today.ToShortDateString & " 10:00 AM"
                .DBDatabase = ""
                .DBPassword = ""
                .DBServer = ""
                .DBUserID = ""
                .SMTPPassword = ""
                .SMTPServer = "localhost"
                .SMTPUserID = ""
                .WebPath = ""
                .FilePath = ""
                .SiteID = ""
                .SiteName = ""
                .AutoCheckUpdate = False
                .AutoInstallUpdate = False
                .CheckTime = (Today.ToShortDateString & " 10:00 AM")
                .NotifyEmail = ""
                .NotifyFrom = ""
                .EndEdit()
                gsMain.SiteSetting.AddSiteSettingRow(grSettings)
            End With
        End If
        
        
        ' Only the first row is used, even when the file holds several.
        grSettings = gsMain.SiteSetting(0)
        
        ' gsConn is rebuilt on every call. With the default row all four parts are empty, giving
        ' "server=;database=;User ID=;password=" after the leading flag.
        gsConn = BuildConnString(u.OverrideNull(grSettings!DBServer), u.OverrideNull(grSettings!DBDatabase), u.OverrideNull(grSettings!DBUserID), u.OverrideNull(grSettings!DBPassword))
        
        
    End Sub
    
    Public gsNewStatusText As String = ""
    
    Public Const ChilkatZip As String = "YOUR_CHILKAT_ZIP_UNLOCK_CODE"
    
    Public Const ChilkatCrypt As String = "YOUR_CHILKAT_CRYPT_UNLOCK_CODE"
    
    Public Const ChilkatMHT As String = "YOUR_CHILKAT_MHT_UNLOCK_CODE"
    
    Public Const ChilkatSMIME As String = "YOUR_CHILKAT_SMIME_UNLOCK_CODE"
    
    Public Const ChilkatCharset As String = "YOUR_CHILKAT_CHARSET_UNLOCK_CODE"
    
    Public Const ChilkatMail As String = "YOUR_CHILKAT_MAIL_UNLOCK_CODE"
    
    Public Const ChilkatWebMail As String = "YOUR_CHILKAT_WEBMAIL_UNLOCK_CODE"
    
    Public Const ChilkatXML As String = "YOUR_CHILKAT_XML_UNLOCK_CODE"
    
    Public Const AdminSiteAddress As String = "http://admin.example/"
    Public u As Utilities
End Module
