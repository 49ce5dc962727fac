' The rest of the typed DataSet Data (Data.xsd): the data set itself, the SiteSetting table's columns,
' the Release, ReleaseDetail and ReleaseFile tables, their rows and row-change events.
Partial Public Class Data
    Inherits Global.System.Data.DataSet

    Private tableSiteSetting As SiteSettingDataTable
    Private tableRelease As ReleaseDataTable
    Private tableReleaseDetail As ReleaseDetailDataTable
    Private tableReleaseFile As ReleaseFileDataTable

    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property SiteSetting() As SiteSettingDataTable
        Get
            Return Me.tableSiteSetting
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Release() As ReleaseDataTable
        Get
            Return Me.tableRelease
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ReleaseDetail() As ReleaseDetailDataTable
        Get
            Return Me.tableReleaseDetail
        End Get
    End Property

    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ReleaseFile() As ReleaseFileDataTable
        Get
            Return Me.tableReleaseFile
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As Data = CType(MyBase.Clone, Data)
        cln.InitVars
        Return cln
    End Function

    Friend Sub InitVars()
        Me.tableSiteSetting = CType(MyBase.Tables("SiteSetting"), SiteSettingDataTable)
        If (Not (Me.tableSiteSetting) Is Nothing) Then
            Me.tableSiteSetting.InitVars
        End If
        Me.tableRelease = CType(MyBase.Tables("Release"), ReleaseDataTable)
        If (Not (Me.tableRelease) Is Nothing) Then
            Me.tableRelease.InitVars
        End If
        Me.tableReleaseDetail = CType(MyBase.Tables("ReleaseDetail"), ReleaseDetailDataTable)
        If (Not (Me.tableReleaseDetail) Is Nothing) Then
            Me.tableReleaseDetail.InitVars
        End If
        Me.tableReleaseFile = CType(MyBase.Tables("ReleaseFile"), ReleaseFileDataTable)
        If (Not (Me.tableReleaseFile) Is Nothing) Then
            Me.tableReleaseFile.InitVars
        End If
    End Sub

    Private Sub InitClass()
        Me.DataSetName = "Data"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/Data.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableSiteSetting = New SiteSettingDataTable()
        MyBase.Tables.Add(Me.tableSiteSetting)
        Me.tableRelease = New ReleaseDataTable()
        MyBase.Tables.Add(Me.tableRelease)
        Me.tableReleaseDetail = New ReleaseDetailDataTable()
        MyBase.Tables.Add(Me.tableReleaseDetail)
        Me.tableReleaseFile = New ReleaseFileDataTable()
        MyBase.Tables.Add(Me.tableReleaseFile)
    End Sub

    Public Delegate Sub SiteSettingRowChangeEventHandler(ByVal sender As Object, ByVal e As SiteSettingRowChangeEvent)

    Public Delegate Sub ReleaseRowChangeEventHandler(ByVal sender As Object, ByVal e As ReleaseRowChangeEvent)

    Public Delegate Sub ReleaseDetailRowChangeEventHandler(ByVal sender As Object, ByVal e As ReleaseDetailRowChangeEvent)

    Public Delegate Sub ReleaseFileRowChangeEventHandler(ByVal sender As Object, ByVal e As ReleaseFileRowChangeEvent)

    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class SiteSettingDataTable
        Inherits Global.System.Data.TypedTableBase(Of SiteSettingRow)

        Private columnSiteID As Global.System.Data.DataColumn
        Private columnSiteName As Global.System.Data.DataColumn
        Private columnWebPath As Global.System.Data.DataColumn
        Private columnFilePath As Global.System.Data.DataColumn
        Private columnDBServer As Global.System.Data.DataColumn
        Private columnDBDatabase As Global.System.Data.DataColumn
        Private columnDBUserID As Global.System.Data.DataColumn
        Private columnDBPassword As Global.System.Data.DataColumn
        Private columnSMTPServer As Global.System.Data.DataColumn
        Private columnSMTPUserID As Global.System.Data.DataColumn
        Private columnSMTPPassword As Global.System.Data.DataColumn
        Private columnSMTPAuthMethod As Global.System.Data.DataColumn
        Private columnPOPProcess As Global.System.Data.DataColumn
        Private columnPOPServer As Global.System.Data.DataColumn
        Private columnPOPUserID As Global.System.Data.DataColumn
        Private columnPOPPassword As Global.System.Data.DataColumn
        Private columnPOPPort As Global.System.Data.DataColumn
        Private columnQAEmailAddress As Global.System.Data.DataColumn
        Private columnRegistrationKey As Global.System.Data.DataColumn
        Private columnAutoScheduleRun As Global.System.Data.DataColumn
        Private columnAutoScheduleTime As Global.System.Data.DataColumn
        Private columnNotificationRun As Global.System.Data.DataColumn
        Private columnNotificationTime As Global.System.Data.DataColumn
        Private columnCalendarRun As Global.System.Data.DataColumn
        Private columnProcessAtStart As Global.System.Data.DataColumn
        Private columnAutoCheckUpdate As Global.System.Data.DataColumn
        Private columnAutoInstallUpdate As Global.System.Data.DataColumn
        Private columnCheckTime As Global.System.Data.DataColumn
        Private columnNotifyEmail As Global.System.Data.DataColumn
        Private columnIPAddress As Global.System.Data.DataColumn
        Private columnWebDBServer As Global.System.Data.DataColumn
        Private columnWebDBDatabase As Global.System.Data.DataColumn
        Private columnWebDBUserID As Global.System.Data.DataColumn
        Private columnWebDBPassword As Global.System.Data.DataColumn
        Private columnWebSMTPServer As Global.System.Data.DataColumn
        Private columnWebSMTPUserID As Global.System.Data.DataColumn
        Private columnWebSMTPPassword As Global.System.Data.DataColumn
        Private columnWebSMTPAuthMethod As Global.System.Data.DataColumn
        Private columnWebSMTPPort As Global.System.Data.DataColumn
        Private columnWebSMTPSSL As Global.System.Data.DataColumn
        Private columnWebFileRoot As Global.System.Data.DataColumn
        Private columnWebTimeZoneIndex As Global.System.Data.DataColumn
        Private columnWebDAFileIndex As Global.System.Data.DataColumn
        Private columnWebPublicSiteAddress As Global.System.Data.DataColumn
        Private columnWebInstallLocation As Global.System.Data.DataColumn
        Private columnWebHelpLocation As Global.System.Data.DataColumn
        Private columnWebDownLoadChunkSize As Global.System.Data.DataColumn
        Private columnProcID As Global.System.Data.DataColumn
        Private columnForeColor As Global.System.Data.DataColumn
        Private columnBackColor As Global.System.Data.DataColumn
        Private columnCommonFilePath As Global.System.Data.DataColumn
        Private columnWebFarm As Global.System.Data.DataColumn
        Private columnImportRun As Global.System.Data.DataColumn
        Private columnDiaryEmailsRun As Global.System.Data.DataColumn
        Private columnNotifyFrom As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "SiteSetting"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property SiteIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSiteID
            End Get
        End Property

        Public ReadOnly Property SiteNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSiteName
            End Get
        End Property

        Public ReadOnly Property WebPathColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebPath
            End Get
        End Property

        Public ReadOnly Property FilePathColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFilePath
            End Get
        End Property

        Public ReadOnly Property DBServerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDBServer
            End Get
        End Property

        Public ReadOnly Property DBDatabaseColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDBDatabase
            End Get
        End Property

        Public ReadOnly Property DBUserIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDBUserID
            End Get
        End Property

        Public ReadOnly Property DBPasswordColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDBPassword
            End Get
        End Property

        Public ReadOnly Property SMTPServerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSMTPServer
            End Get
        End Property

        Public ReadOnly Property SMTPUserIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSMTPUserID
            End Get
        End Property

        Public ReadOnly Property SMTPPasswordColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSMTPPassword
            End Get
        End Property

        Public ReadOnly Property SMTPAuthMethodColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSMTPAuthMethod
            End Get
        End Property

        Public ReadOnly Property POPProcessColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPOPProcess
            End Get
        End Property

        Public ReadOnly Property POPServerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPOPServer
            End Get
        End Property

        Public ReadOnly Property POPUserIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPOPUserID
            End Get
        End Property

        Public ReadOnly Property POPPasswordColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPOPPassword
            End Get
        End Property

        Public ReadOnly Property POPPortColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPOPPort
            End Get
        End Property

        Public ReadOnly Property QAEmailAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQAEmailAddress
            End Get
        End Property

        Public ReadOnly Property RegistrationKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRegistrationKey
            End Get
        End Property

        Public ReadOnly Property AutoScheduleRunColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAutoScheduleRun
            End Get
        End Property

        Public ReadOnly Property AutoScheduleTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAutoScheduleTime
            End Get
        End Property

        Public ReadOnly Property NotificationRunColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNotificationRun
            End Get
        End Property

        Public ReadOnly Property NotificationTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNotificationTime
            End Get
        End Property

        Public ReadOnly Property CalendarRunColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCalendarRun
            End Get
        End Property

        Public ReadOnly Property ProcessAtStartColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProcessAtStart
            End Get
        End Property

        Public ReadOnly Property AutoCheckUpdateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAutoCheckUpdate
            End Get
        End Property

        Public ReadOnly Property AutoInstallUpdateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAutoInstallUpdate
            End Get
        End Property

        Public ReadOnly Property CheckTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCheckTime
            End Get
        End Property

        Public ReadOnly Property NotifyEmailColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNotifyEmail
            End Get
        End Property

        Public ReadOnly Property IPAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIPAddress
            End Get
        End Property

        Public ReadOnly Property WebDBServerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebDBServer
            End Get
        End Property

        Public ReadOnly Property WebDBDatabaseColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebDBDatabase
            End Get
        End Property

        Public ReadOnly Property WebDBUserIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebDBUserID
            End Get
        End Property

        Public ReadOnly Property WebDBPasswordColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebDBPassword
            End Get
        End Property

        Public ReadOnly Property WebSMTPServerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebSMTPServer
            End Get
        End Property

        Public ReadOnly Property WebSMTPUserIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebSMTPUserID
            End Get
        End Property

        Public ReadOnly Property WebSMTPPasswordColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebSMTPPassword
            End Get
        End Property

        Public ReadOnly Property WebSMTPAuthMethodColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebSMTPAuthMethod
            End Get
        End Property

        Public ReadOnly Property WebSMTPPortColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebSMTPPort
            End Get
        End Property

        Public ReadOnly Property WebSMTPSSLColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebSMTPSSL
            End Get
        End Property

        Public ReadOnly Property WebFileRootColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebFileRoot
            End Get
        End Property

        Public ReadOnly Property WebTimeZoneIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebTimeZoneIndex
            End Get
        End Property

        Public ReadOnly Property WebDAFileIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebDAFileIndex
            End Get
        End Property

        Public ReadOnly Property WebPublicSiteAddressColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebPublicSiteAddress
            End Get
        End Property

        Public ReadOnly Property WebInstallLocationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebInstallLocation
            End Get
        End Property

        Public ReadOnly Property WebHelpLocationColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebHelpLocation
            End Get
        End Property

        Public ReadOnly Property WebDownLoadChunkSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebDownLoadChunkSize
            End Get
        End Property

        Public ReadOnly Property ProcIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnProcID
            End Get
        End Property

        Public ReadOnly Property ForeColorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnForeColor
            End Get
        End Property

        Public ReadOnly Property BackColorColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBackColor
            End Get
        End Property

        Public ReadOnly Property CommonFilePathColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCommonFilePath
            End Get
        End Property

        Public ReadOnly Property WebFarmColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWebFarm
            End Get
        End Property

        Public ReadOnly Property ImportRunColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnImportRun
            End Get
        End Property

        Public ReadOnly Property DiaryEmailsRunColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDiaryEmailsRun
            End Get
        End Property

        Public ReadOnly Property NotifyFromColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNotifyFrom
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As SiteSettingRow
            Get
                Return CType(Me.Rows(index), SiteSettingRow)
            End Get
        End Property

        Public Event SiteSettingRowChanging As SiteSettingRowChangeEventHandler
        Public Event SiteSettingRowChanged As SiteSettingRowChangeEventHandler
        Public Event SiteSettingRowDeleting As SiteSettingRowChangeEventHandler
        Public Event SiteSettingRowDeleted As SiteSettingRowChangeEventHandler

        Public Overloads Sub AddSiteSettingRow(ByVal row As SiteSettingRow)
            Me.Rows.Add(row)
        End Sub

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SiteSettingDataTable = CType(MyBase.Clone, SiteSettingDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SiteSettingDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnSiteID = MyBase.Columns("SiteID")
            Me.columnSiteName = MyBase.Columns("SiteName")
            Me.columnWebPath = MyBase.Columns("WebPath")
            Me.columnFilePath = MyBase.Columns("FilePath")
            Me.columnDBServer = MyBase.Columns("DBServer")
            Me.columnDBDatabase = MyBase.Columns("DBDatabase")
            Me.columnDBUserID = MyBase.Columns("DBUserID")
            Me.columnDBPassword = MyBase.Columns("DBPassword")
            Me.columnSMTPServer = MyBase.Columns("SMTPServer")
            Me.columnSMTPUserID = MyBase.Columns("SMTPUserID")
            Me.columnSMTPPassword = MyBase.Columns("SMTPPassword")
            Me.columnSMTPAuthMethod = MyBase.Columns("SMTPAuthMethod")
            Me.columnPOPProcess = MyBase.Columns("POPProcess")
            Me.columnPOPServer = MyBase.Columns("POPServer")
            Me.columnPOPUserID = MyBase.Columns("POPUserID")
            Me.columnPOPPassword = MyBase.Columns("POPPassword")
            Me.columnPOPPort = MyBase.Columns("POPPort")
            Me.columnQAEmailAddress = MyBase.Columns("QAEmailAddress")
            Me.columnRegistrationKey = MyBase.Columns("RegistrationKey")
            Me.columnAutoScheduleRun = MyBase.Columns("AutoScheduleRun")
            Me.columnAutoScheduleTime = MyBase.Columns("AutoScheduleTime")
            Me.columnNotificationRun = MyBase.Columns("NotificationRun")
            Me.columnNotificationTime = MyBase.Columns("NotificationTime")
            Me.columnCalendarRun = MyBase.Columns("CalendarRun")
            Me.columnProcessAtStart = MyBase.Columns("ProcessAtStart")
            Me.columnAutoCheckUpdate = MyBase.Columns("AutoCheckUpdate")
            Me.columnAutoInstallUpdate = MyBase.Columns("AutoInstallUpdate")
            Me.columnCheckTime = MyBase.Columns("CheckTime")
            Me.columnNotifyEmail = MyBase.Columns("NotifyEmail")
            Me.columnIPAddress = MyBase.Columns("IPAddress")
            Me.columnWebDBServer = MyBase.Columns("WebDBServer")
            Me.columnWebDBDatabase = MyBase.Columns("WebDBDatabase")
            Me.columnWebDBUserID = MyBase.Columns("WebDBUserID")
            Me.columnWebDBPassword = MyBase.Columns("WebDBPassword")
            Me.columnWebSMTPServer = MyBase.Columns("WebSMTPServer")
            Me.columnWebSMTPUserID = MyBase.Columns("WebSMTPUserID")
            Me.columnWebSMTPPassword = MyBase.Columns("WebSMTPPassword")
            Me.columnWebSMTPAuthMethod = MyBase.Columns("WebSMTPAuthMethod")
            Me.columnWebSMTPPort = MyBase.Columns("WebSMTPPort")
            Me.columnWebSMTPSSL = MyBase.Columns("WebSMTPSSL")
            Me.columnWebFileRoot = MyBase.Columns("WebFileRoot")
            Me.columnWebTimeZoneIndex = MyBase.Columns("WebTimeZoneIndex")
            Me.columnWebDAFileIndex = MyBase.Columns("WebDAFileIndex")
            Me.columnWebPublicSiteAddress = MyBase.Columns("WebPublicSiteAddress")
            Me.columnWebInstallLocation = MyBase.Columns("WebInstallLocation")
            Me.columnWebHelpLocation = MyBase.Columns("WebHelpLocation")
            Me.columnWebDownLoadChunkSize = MyBase.Columns("WebDownLoadChunkSize")
            Me.columnProcID = MyBase.Columns("ProcID")
            Me.columnForeColor = MyBase.Columns("ForeColor")
            Me.columnBackColor = MyBase.Columns("BackColor")
            Me.columnCommonFilePath = MyBase.Columns("CommonFilePath")
            Me.columnWebFarm = MyBase.Columns("WebFarm")
            Me.columnImportRun = MyBase.Columns("ImportRun")
            Me.columnDiaryEmailsRun = MyBase.Columns("DiaryEmailsRun")
            Me.columnNotifyFrom = MyBase.Columns("NotifyFrom")
        End Sub

    End Class

    Partial Public Class SiteSettingRow
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSiteSetting = CType(Me.Table, SiteSettingDataTable)
        End Sub

        Public Property SiteID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.SiteIDColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SiteID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.SiteIDColumn) = value
            End Set
        End Property

        Public Property SiteName() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.SiteNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SiteName' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.SiteNameColumn) = value
            End Set
        End Property

        Public Property WebPath() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebPathColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebPath' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebPathColumn) = value
            End Set
        End Property

        Public Property FilePath() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.FilePathColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FilePath' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.FilePathColumn) = value
            End Set
        End Property

        Public Property DBServer() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.DBServerColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DBServer' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.DBServerColumn) = value
            End Set
        End Property

        Public Property WebDAFileIndex() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebDAFileIndexColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebDAFileIndex' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebDAFileIndexColumn) = value
            End Set
        End Property

        Public Property WebPublicSiteAddress() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebPublicSiteAddressColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebPublicSiteAddress' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebPublicSiteAddressColumn) = value
            End Set
        End Property

        Public Property WebInstallLocation() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebInstallLocationColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebInstallLocation' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebInstallLocationColumn) = value
            End Set
        End Property

        Public Property WebHelpLocation() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebHelpLocationColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebHelpLocation' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebHelpLocationColumn) = value
            End Set
        End Property

        Public Property WebDownLoadChunkSize() As Long
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebDownLoadChunkSizeColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebDownLoadChunkSize' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebDownLoadChunkSizeColumn) = value
            End Set
        End Property

        Public Property ProcID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.ProcIDColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ProcID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.ProcIDColumn) = value
            End Set
        End Property

        Public Property ForeColor() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.ForeColorColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ForeColor' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.ForeColorColumn) = value
            End Set
        End Property

        Public Property BackColor() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.BackColorColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BackColor' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.BackColorColumn) = value
            End Set
        End Property

        Public Property CommonFilePath() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.CommonFilePathColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CommonFilePath' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.CommonFilePathColumn) = value
            End Set
        End Property

        Public Property WebFarm() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebFarmColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebFarm' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebFarmColumn) = value
            End Set
        End Property

        Public Property ImportRun() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.ImportRunColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ImportRun' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.ImportRunColumn) = value
            End Set
        End Property

        Public Property DiaryEmailsRun() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.DiaryEmailsRunColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DiaryEmailsRun' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.DiaryEmailsRunColumn) = value
            End Set
        End Property

        Public Property NotifyFrom() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.NotifyFromColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NotifyFrom' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.NotifyFromColumn) = value
            End Set
        End Property

    End Class

    Public Class SiteSettingRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As SiteSettingRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As SiteSettingRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As SiteSettingRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    Partial Public Class ReleaseDataTable
        Inherits Global.System.Data.TypedTableBase(Of ReleaseRow)

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ReleaseDataTable = CType(MyBase.Clone, ReleaseDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ReleaseDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnReleaseKey = MyBase.Columns("ReleaseKey")
            Me.columnReleaseID = MyBase.Columns("ReleaseID")
            Me.columnBackupDatabase = MyBase.Columns("BackupDatabase")
            Me.columnPriority = MyBase.Columns("Priority")
            Me.columnDescription = MyBase.Columns("Description")
            Me.columnInstallOrder = MyBase.Columns("InstallOrder")
            Me.columnDateDownloaded = MyBase.Columns("DateDownloaded")
            Me.columnDateInstalled = MyBase.Columns("DateInstalled")
            Me.columnLogText = MyBase.Columns("LogText")
            Me.columnPriorityName = MyBase.Columns("PriorityName")
        End Sub

        Private Sub InitClass()
            Me.columnReleaseKey = New Global.System.Data.DataColumn("ReleaseKey", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReleaseKey)
            Me.columnReleaseID = New Global.System.Data.DataColumn("ReleaseID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReleaseID)
            Me.columnBackupDatabase = New Global.System.Data.DataColumn("BackupDatabase", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBackupDatabase)
            Me.columnPriority = New Global.System.Data.DataColumn("Priority", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPriority)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnInstallOrder = New Global.System.Data.DataColumn("InstallOrder", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInstallOrder)
            Me.columnDateDownloaded = New Global.System.Data.DataColumn("DateDownloaded", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateDownloaded)
            Me.columnDateInstalled = New Global.System.Data.DataColumn("DateInstalled", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateInstalled)
            Me.columnLogText = New Global.System.Data.DataColumn("LogText", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLogText)
            Me.columnPriorityName = New Global.System.Data.DataColumn("PriorityName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPriorityName)
            Me.columnReleaseKey.AllowDBNull = false
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("ReleaseKey1", New Global.System.Data.DataColumn() {Me.columnReleaseKey}, true))
        End Sub

        Public Function NewReleaseRow() As ReleaseRow
            Return CType(Me.NewRow, ReleaseRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ReleaseRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ReleaseRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ReleaseRowChangedEvent) Is Nothing) Then
                RaiseEvent ReleaseRowChanged(Me, New ReleaseRowChangeEvent(CType(e.Row, ReleaseRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ReleaseRowChangingEvent) Is Nothing) Then
                RaiseEvent ReleaseRowChanging(Me, New ReleaseRowChangeEvent(CType(e.Row, ReleaseRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ReleaseRowDeletedEvent) Is Nothing) Then
                RaiseEvent ReleaseRowDeleted(Me, New ReleaseRowChangeEvent(CType(e.Row, ReleaseRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ReleaseRowDeletingEvent) Is Nothing) Then
                RaiseEvent ReleaseRowDeleting(Me, New ReleaseRowChangeEvent(CType(e.Row, ReleaseRow), e.Action))
            End If
        End Sub

        Public Sub RemoveReleaseRow(ByVal row As ReleaseRow)
            Me.Rows.Remove(row)
        End Sub

    End Class

    Partial Public Class ReleaseRow
        Inherits Global.System.Data.DataRow

        Private tableRelease As ReleaseDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableRelease = CType(Me.Table, ReleaseDataTable)
        End Sub

        Public Property ReleaseKey() As Long
            Get
                Try 
                    Return CType(Me(Me.tableRelease.ReleaseKeyColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReleaseKey' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.ReleaseKeyColumn) = value
            End Set
        End Property

        Public Property ReleaseID() As String
            Get
                Try 
                    Return CType(Me(Me.tableRelease.ReleaseIDColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReleaseID' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.ReleaseIDColumn) = value
            End Set
        End Property

        Public Property BackupDatabase() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableRelease.BackupDatabaseColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BackupDatabase' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.BackupDatabaseColumn) = value
            End Set
        End Property

        Public Property Priority() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableRelease.PriorityColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Priority' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.PriorityColumn) = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Try 
                    Return CType(Me(Me.tableRelease.DescriptionColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Description' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.DescriptionColumn) = value
            End Set
        End Property

        Public Property InstallOrder() As Long
            Get
                Try 
                    Return CType(Me(Me.tableRelease.InstallOrderColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'InstallOrder' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.InstallOrderColumn) = value
            End Set
        End Property

        Public Property DateDownloaded() As Date
            Get
                Try 
                    Return CType(Me(Me.tableRelease.DateDownloadedColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DateDownloaded' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.DateDownloadedColumn) = value
            End Set
        End Property

        Public Property DateInstalled() As String
            Get
                Try 
                    Return CType(Me(Me.tableRelease.DateInstalledColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DateInstalled' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.DateInstalledColumn) = value
            End Set
        End Property

        Public Property LogText() As String
            Get
                Try 
                    Return CType(Me(Me.tableRelease.LogTextColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LogText' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.LogTextColumn) = value
            End Set
        End Property

        Public Property PriorityName() As String
            Get
                Try 
                    Return CType(Me(Me.tableRelease.PriorityNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PriorityName' in table 'Release' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRelease.PriorityNameColumn) = value
            End Set
        End Property

    End Class

    Public Class ReleaseRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As ReleaseRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As ReleaseRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As ReleaseRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    Partial Public Class ReleaseDetailDataTable
        Inherits Global.System.Data.TypedTableBase(Of ReleaseDetailRow)

        Private columnReleaseDetailKey As Global.System.Data.DataColumn
        Private columnReleaseKey As Global.System.Data.DataColumn
        Private columnSubject As Global.System.Data.DataColumn
        Private columnDescription As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "ReleaseDetail"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property ReleaseDetailKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReleaseDetailKey
            End Get
        End Property

        Public ReadOnly Property ReleaseKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReleaseKey
            End Get
        End Property

        Public ReadOnly Property SubjectColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSubject
            End Get
        End Property

        Public ReadOnly Property DescriptionColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDescription
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As ReleaseDetailRow
            Get
                Return CType(Me.Rows(index), ReleaseDetailRow)
            End Get
        End Property

        Public Event ReleaseDetailRowChanging As ReleaseDetailRowChangeEventHandler
        Public Event ReleaseDetailRowChanged As ReleaseDetailRowChangeEventHandler
        Public Event ReleaseDetailRowDeleting As ReleaseDetailRowChangeEventHandler
        Public Event ReleaseDetailRowDeleted As ReleaseDetailRowChangeEventHandler

        Public Overloads Sub AddReleaseDetailRow(ByVal row As ReleaseDetailRow)
            Me.Rows.Add(row)
        End Sub

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ReleaseDetailDataTable = CType(MyBase.Clone, ReleaseDetailDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ReleaseDetailDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnReleaseDetailKey = MyBase.Columns("ReleaseDetailKey")
            Me.columnReleaseKey = MyBase.Columns("ReleaseKey")
            Me.columnSubject = MyBase.Columns("Subject")
            Me.columnDescription = MyBase.Columns("Description")
        End Sub

        Private Sub InitClass()
            Me.columnReleaseDetailKey = New Global.System.Data.DataColumn("ReleaseDetailKey", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReleaseDetailKey)
            Me.columnReleaseKey = New Global.System.Data.DataColumn("ReleaseKey", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReleaseKey)
            Me.columnSubject = New Global.System.Data.DataColumn("Subject", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSubject)
            Me.columnDescription = New Global.System.Data.DataColumn("Description", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDescription)
            Me.columnReleaseDetailKey.AllowDBNull = false
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("ReleaseDetailKey1", New Global.System.Data.DataColumn() {Me.columnReleaseDetailKey}, true))
        End Sub

        Public Function NewReleaseDetailRow() As ReleaseDetailRow
            Return CType(Me.NewRow, ReleaseDetailRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ReleaseDetailRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ReleaseDetailRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ReleaseDetailRowChangedEvent) Is Nothing) Then
                RaiseEvent ReleaseDetailRowChanged(Me, New ReleaseDetailRowChangeEvent(CType(e.Row, ReleaseDetailRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ReleaseDetailRowChangingEvent) Is Nothing) Then
                RaiseEvent ReleaseDetailRowChanging(Me, New ReleaseDetailRowChangeEvent(CType(e.Row, ReleaseDetailRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ReleaseDetailRowDeletedEvent) Is Nothing) Then
                RaiseEvent ReleaseDetailRowDeleted(Me, New ReleaseDetailRowChangeEvent(CType(e.Row, ReleaseDetailRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ReleaseDetailRowDeletingEvent) Is Nothing) Then
                RaiseEvent ReleaseDetailRowDeleting(Me, New ReleaseDetailRowChangeEvent(CType(e.Row, ReleaseDetailRow), e.Action))
            End If
        End Sub

        Public Sub RemoveReleaseDetailRow(ByVal row As ReleaseDetailRow)
            Me.Rows.Remove(row)
        End Sub

    End Class

    Partial Public Class ReleaseDetailRow
        Inherits Global.System.Data.DataRow

        Private tableReleaseDetail As ReleaseDetailDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableReleaseDetail = CType(Me.Table, ReleaseDetailDataTable)
        End Sub

        Public Property ReleaseDetailKey() As Long
            Get
                Try 
                    Return CType(Me(Me.tableReleaseDetail.ReleaseDetailKeyColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReleaseDetailKey' in table 'ReleaseDetail' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseDetail.ReleaseDetailKeyColumn) = value
            End Set
        End Property

        Public Property ReleaseKey() As Long
            Get
                Try 
                    Return CType(Me(Me.tableReleaseDetail.ReleaseKeyColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReleaseKey' in table 'ReleaseDetail' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseDetail.ReleaseKeyColumn) = value
            End Set
        End Property

        Public Property Subject() As String
            Get
                Try 
                    Return CType(Me(Me.tableReleaseDetail.SubjectColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Subject' in table 'ReleaseDetail' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseDetail.SubjectColumn) = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Try 
                    Return CType(Me(Me.tableReleaseDetail.DescriptionColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Description' in table 'ReleaseDetail' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseDetail.DescriptionColumn) = value
            End Set
        End Property

    End Class

    Public Class ReleaseDetailRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As ReleaseDetailRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As ReleaseDetailRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As ReleaseDetailRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

    Partial Public Class ReleaseFileDataTable
        Inherits Global.System.Data.TypedTableBase(Of ReleaseFileRow)

        Private columnReleaseFileKey As Global.System.Data.DataColumn
        Private columnReleaseKey As Global.System.Data.DataColumn
        Private columnFileName As Global.System.Data.DataColumn
        Private columnType As Global.System.Data.DataColumn
        Private columnInstallOrder As Global.System.Data.DataColumn
        Private columnEncryptedSize As Global.System.Data.DataColumn

        Public Sub New()
            MyBase.New
            Me.TableName = "ReleaseFile"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub

        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub

        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub

        Public ReadOnly Property ReleaseFileKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReleaseFileKey
            End Get
        End Property

        Public ReadOnly Property ReleaseKeyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReleaseKey
            End Get
        End Property

        Public ReadOnly Property FileNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFileName
            End Get
        End Property

        Public ReadOnly Property TypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnType
            End Get
        End Property

        Public ReadOnly Property InstallOrderColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnInstallOrder
            End Get
        End Property

        Public ReadOnly Property EncryptedSizeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEncryptedSize
            End Get
        End Property

        <Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal index As Integer) As ReleaseFileRow
            Get
                Return CType(Me.Rows(index), ReleaseFileRow)
            End Get
        End Property

        Public Event ReleaseFileRowChanging As ReleaseFileRowChangeEventHandler
        Public Event ReleaseFileRowChanged As ReleaseFileRowChangeEventHandler
        Public Event ReleaseFileRowDeleting As ReleaseFileRowChangeEventHandler
        Public Event ReleaseFileRowDeleted As ReleaseFileRowChangeEventHandler

        Public Overloads Sub AddReleaseFileRow(ByVal row As ReleaseFileRow)
            Me.Rows.Add(row)
        End Sub

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ReleaseFileDataTable = CType(MyBase.Clone, ReleaseFileDataTable)
            cln.InitVars
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ReleaseFileDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnReleaseFileKey = MyBase.Columns("ReleaseFileKey")
            Me.columnReleaseKey = MyBase.Columns("ReleaseKey")
            Me.columnFileName = MyBase.Columns("FileName")
            Me.columnType = MyBase.Columns("Type")
            Me.columnInstallOrder = MyBase.Columns("InstallOrder")
            Me.columnEncryptedSize = MyBase.Columns("EncryptedSize")
        End Sub

        Private Sub InitClass()
            Me.columnReleaseFileKey = New Global.System.Data.DataColumn("ReleaseFileKey", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReleaseFileKey)
            Me.columnReleaseKey = New Global.System.Data.DataColumn("ReleaseKey", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReleaseKey)
            Me.columnFileName = New Global.System.Data.DataColumn("FileName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFileName)
            Me.columnType = New Global.System.Data.DataColumn("Type", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnType)
            Me.columnInstallOrder = New Global.System.Data.DataColumn("InstallOrder", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnInstallOrder)
            Me.columnEncryptedSize = New Global.System.Data.DataColumn("EncryptedSize", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEncryptedSize)
            Me.columnReleaseFileKey.AllowDBNull = false
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("ReleaseFileKey1", New Global.System.Data.DataColumn() {Me.columnReleaseFileKey}, true))
        End Sub

        Public Function NewReleaseFileRow() As ReleaseFileRow
            Return CType(Me.NewRow, ReleaseFileRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ReleaseFileRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ReleaseFileRow)
        End Function

        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ReleaseFileRowChangedEvent) Is Nothing) Then
                RaiseEvent ReleaseFileRowChanged(Me, New ReleaseFileRowChangeEvent(CType(e.Row, ReleaseFileRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ReleaseFileRowChangingEvent) Is Nothing) Then
                RaiseEvent ReleaseFileRowChanging(Me, New ReleaseFileRowChangeEvent(CType(e.Row, ReleaseFileRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ReleaseFileRowDeletedEvent) Is Nothing) Then
                RaiseEvent ReleaseFileRowDeleted(Me, New ReleaseFileRowChangeEvent(CType(e.Row, ReleaseFileRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ReleaseFileRowDeletingEvent) Is Nothing) Then
                RaiseEvent ReleaseFileRowDeleting(Me, New ReleaseFileRowChangeEvent(CType(e.Row, ReleaseFileRow), e.Action))
            End If
        End Sub

        Public Sub RemoveReleaseFileRow(ByVal row As ReleaseFileRow)
            Me.Rows.Remove(row)
        End Sub

    End Class

    Partial Public Class ReleaseFileRow
        Inherits Global.System.Data.DataRow

        Private tableReleaseFile As ReleaseFileDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableReleaseFile = CType(Me.Table, ReleaseFileDataTable)
        End Sub

        Public Property ReleaseFileKey() As Long
            Get
                Try 
                    Return CType(Me(Me.tableReleaseFile.ReleaseFileKeyColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReleaseFileKey' in table 'ReleaseFile' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseFile.ReleaseFileKeyColumn) = value
            End Set
        End Property

        Public Property ReleaseKey() As Long
            Get
                Try 
                    Return CType(Me(Me.tableReleaseFile.ReleaseKeyColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ReleaseKey' in table 'ReleaseFile' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseFile.ReleaseKeyColumn) = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Try 
                    Return CType(Me(Me.tableReleaseFile.FileNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FileName' in table 'ReleaseFile' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseFile.FileNameColumn) = value
            End Set
        End Property

        Public Property Type() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableReleaseFile.TypeColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Type' in table 'ReleaseFile' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseFile.TypeColumn) = value
            End Set
        End Property

        Public Property InstallOrder() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableReleaseFile.InstallOrderColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'InstallOrder' in table 'ReleaseFile' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseFile.InstallOrderColumn) = value
            End Set
        End Property

        Public Property EncryptedSize() As Long
            Get
                Try 
                    Return CType(Me(Me.tableReleaseFile.EncryptedSizeColumn), Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'EncryptedSize' in table 'ReleaseFile' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableReleaseFile.EncryptedSizeColumn) = value
            End Set
        End Property

    End Class

    Public Class ReleaseFileRowChangeEvent
        Inherits Global.System.EventArgs

        Private eventRow As ReleaseFileRow

        Private eventAction As Global.System.Data.DataRowAction

        Public Sub New(ByVal row As ReleaseFileRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub

        Public ReadOnly Property Row() As ReleaseFileRow
            Get
                Return Me.eventRow
            End Get
        End Property

        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class

End Class
