''' <summary>
''' One site's Task Manager settings, as the Setup dialog edits them and the jobs read them.
''' ConfigMgr reads and writes each property under a SiteSetting element of the same name.
''' </summary>
Public Class Config
    ' Files; the properties are named after the Setup controls that edit them (txtSiteName: SiteName)
    Public Property SiteID As String = ""
    Public Property SiteName As String = ""
    Public Property WebPath As String = ""
    ''' <summary>
    ''' Defaults to True, so a site added by ConfigMgr.NewSite is included in processing at once;
    ''' ServiceHelper.RunJob skips every site where this is False, whether the run is timed or not.
    ''' </summary>
    Public Property ProcessAtStart As Boolean = True
    Public Property FilePath As String = ""
    Public Property DAPath As String = ""
    ''' <summary>
    ''' Activation sends this address with SiteID when it asks the licence server about the site's
    ''' keys.
    ''' </summary>
    Public Property WebPublicSiteAddress As String = ""
    Public Property WebHelpLocation As String = ""
    Public Property WebDownLoadChunkSize As String = ""
    Public Property WebTimeZoneIndex As String = ""
    Public Property ProcID As String = ""
    ''' <summary>
    ''' Has no initialiser, so it is False until the file sets it; the same holds for the other
    ''' Boolean and Integer settings below.
    ''' </summary>
    Public Property WebFarm As Boolean
    ' Registration
    Public Property RegistrationKey As String = ""
    Public Property UserRegCode As String = ""
    ' Schedule
    Public Property CalendarRun As Boolean
    ''' <summary>
    ''' ServiceHelper.IsDue returns False for ScheduleUpdate while this is off, so timed runs skip
    ''' the site; a run with Ticks 0 does not consult it.
    ''' </summary>
    Public Property AutoScheduleRun As Boolean
    ''' <summary>
    ''' Only the time of day is read: IsDue adds AutoSchedule.TimeOfDay to today's date, so the
    ''' default Today means midnight, and the job is due at the first tick of each day.
    ''' </summary>
    Public Property AutoSchedule As Date = Today
    ''' <summary>
    ''' Read like AutoSchedule, but for the DailyTasks job, and with no on/off switch of its own.
    ''' </summary>
    Public Property AutoDailyTasks As Date = Today
    Public Property DiaryEmailsRun As Boolean
    Public Property ImportRun As Boolean
    ' Task Manager mail; SMTPSSL is 0 none, 1 SSL, 2 TLS
    Public Property SMTPServer As String = ""
    Public Property SMTPUserID As String = ""
    Public Property SMTPPassword As String = ""
    Public Property SMTPAuthMethod As String = ""
    ''' <summary>
    ''' Kept as text, like the other ports and timeouts here; 25 is the plain SMTP port.
    ''' </summary>
    Public Property SMTPPort As String = "25"
    Public Property SMTPSSL As Integer
    Public Property EmailTestTo As String = ""
    Public Property TestFromAddress As String = ""
    Public Property NonSSOPrefix As String = ""
    ' Web site mail
    Public Property WebSMTPServer As String = ""
    Public Property WebSMTPUserID As String = ""
    Public Property WebSMTPPassword As String = ""
    Public Property WebSMTPAuthMethod As String = ""
    Public Property WebSMTPPort As String = "25"
    Public Property WebSMTPSSL As Integer
    Public Property SMTPPath As String = ""
    ' Databases
    Public Property DBServer As String = ""
    Public Property DBDatabase As String = ""
    Public Property DBUserID As String = ""
    Public Property DBPassword As String = ""
    ''' <summary>
    ''' Maps straight to SqlConnectionStringBuilder.Encrypt in BuildConnString.
    ''' </summary>
    Public Property DBEncrypt As Boolean
    Public Property WebDBServer As String = ""
    Public Property WebDBDatabase As String = ""
    Public Property WebDBUserID As String = ""
    Public Property WebDBPassword As String = ""
    Public Property WebDBEncrypt As Boolean
    ' LDAP; LDAPPassword is kept encrypted (Utilities.Encrypt), as LDAP/LDAPS decrypt it
    Public Property LDAPServer As String = ""
    Public Property LDAPServerPort As String = ""
    Public Property LDAPRootDN As String = ""
    Public Property LDAPTimeout As String = ""
    Public Property LDAPUserID As String = ""
    Public Property LDAPPassword As String = ""
    Public Property LDAPAD As Boolean
    Public Property LDAPSearchAttr As String = ""
    Public Property LDAPUseSSL As Boolean
    Public Property LDAPSSLMode As String = ""
    Public Property LDAPVersion As String = "3"
    Public Property LDAPSearchScope As String = ""
    ' Google
    Public Property GoogleCalendarOAuthClientID As String = ""
    Public Property GoogleCalendarOAuthClientSecret As String = ""
    Public Property GoogleEmailOAuthClientID As String = ""
    Public Property GoogleEmailOAuthClientSecret As String = ""
    Public Property GoogleSMTPOAuthClientID As String = ""
    Public Property GoogleSMTPOAuthClientSecret As String = ""

    ''' <summary>
    ''' Built afresh on each read, so a change to the DB properties shows in the next read;
    ''' Process.Run passes this string to ScheduleMgr.
    ''' </summary>
    Public ReadOnly Property DBConnectionString As String
        Get
            Return BuildConnString(DBServer, DBDatabase, DBUserID, DBPassword, DBEncrypt)
        End Get
    End Property

    Public ReadOnly Property WebDBConnectionString As String
        Get
            Return BuildConnString(WebDBServer, WebDBDatabase, WebDBUserID, WebDBPassword, WebDBEncrypt)
        End Get
    End Property

    ''' <summary>
    ''' Gives SQL login credentials rather than integrated security, since IntegratedSecurity is
    ''' left at its default; the builder quotes values that contain separators such as ';', so a
    ''' password cannot alter the string's other keys.
    ''' </summary>
    Public Shared Function BuildConnString(ByVal Server As String, ByVal Database As String, ByVal UserID As String, ByVal Password As String, ByVal Encrypt As Boolean) As String
        Dim cb As New System.Data.SqlClient.SqlConnectionStringBuilder
        cb.DataSource = Server
        cb.InitialCatalog = Database
        cb.UserID = UserID
        cb.Password = Password
        cb.Encrypt = Encrypt
        Return cb.ConnectionString
    End Function
End Class
