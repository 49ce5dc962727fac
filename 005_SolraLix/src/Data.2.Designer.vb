Partial Public Class Data
    Inherits Global.System.Data.DataSet
    
    Partial Public Class SiteSettingRow
        Inherits Global.System.Data.DataRow
        
        Private tableSiteSetting As SiteSettingDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property DBDatabase() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.DBDatabaseColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DBDatabase' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.DBDatabaseColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property DBUserID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.DBUserIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DBUserID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.DBUserIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property DBPassword() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.DBPasswordColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DBPassword' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.DBPasswordColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property SMTPServer() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.SMTPServerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SMTPServer' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.SMTPServerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property SMTPUserID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.SMTPUserIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SMTPUserID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.SMTPUserIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property SMTPPassword() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.SMTPPasswordColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SMTPPassword' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.SMTPPasswordColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property SMTPAuthMethod() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.SMTPAuthMethodColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SMTPAuthMethod' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.SMTPAuthMethodColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property POPProcess() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.POPProcessColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'POPProcess' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.POPProcessColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property POPServer() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.POPServerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'POPServer' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.POPServerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property POPUserID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.POPUserIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'POPUserID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.POPUserIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property POPPassword() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.POPPasswordColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'POPPassword' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.POPPasswordColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property POPPort() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.POPPortColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'POPPort' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.POPPortColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property QAEmailAddress() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.QAEmailAddressColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QAEmailAddress' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.QAEmailAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property RegistrationKey() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.RegistrationKeyColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'RegistrationKey' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.RegistrationKeyColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property AutoScheduleRun() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.AutoScheduleRunColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AutoScheduleRun' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.AutoScheduleRunColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property AutoScheduleTime() As Date
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.AutoScheduleTimeColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AutoScheduleTime' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.AutoScheduleTimeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property NotificationRun() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.NotificationRunColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NotificationRun' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.NotificationRunColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property NotificationTime() As Date
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.NotificationTimeColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NotificationTime' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.NotificationTimeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property CalendarRun() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.CalendarRunColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CalendarRun' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.CalendarRunColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property ProcessAtStart() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.ProcessAtStartColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ProcessAtStart' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.ProcessAtStartColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property AutoCheckUpdate() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.AutoCheckUpdateColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AutoCheckUpdate' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.AutoCheckUpdateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property AutoInstallUpdate() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.AutoInstallUpdateColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AutoInstallUpdate' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.AutoInstallUpdateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property CheckTime() As Date
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.CheckTimeColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CheckTime' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.CheckTimeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property NotifyEmail() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.NotifyEmailColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NotifyEmail' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.NotifyEmailColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property IPAddress() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.IPAddressColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IPAddress' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.IPAddressColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebDBServer() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebDBServerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebDBServer' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebDBServerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebDBDatabase() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebDBDatabaseColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebDBDatabase' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebDBDatabaseColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebDBUserID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebDBUserIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebDBUserID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebDBUserIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebDBPassword() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebDBPasswordColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebDBPassword' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebDBPasswordColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebSMTPServer() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebSMTPServerColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebSMTPServer' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebSMTPServerColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebSMTPUserID() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebSMTPUserIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebSMTPUserID' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebSMTPUserIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebSMTPPassword() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebSMTPPasswordColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebSMTPPassword' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebSMTPPasswordColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebSMTPAuthMethod() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebSMTPAuthMethodColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebSMTPAuthMethod' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebSMTPAuthMethodColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebSMTPPort() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebSMTPPortColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebSMTPPort' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebSMTPPortColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebSMTPSSL() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebSMTPSSLColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebSMTPSSL' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebSMTPSSLColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebFileRoot() As String
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebFileRootColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebFileRoot' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebFileRootColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "16.0.0.0")>  _
        Public Property WebTimeZoneIndex() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableSiteSetting.WebTimeZoneIndexColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WebTimeZoneIndex' in table 'SiteSetting' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSiteSetting.WebTimeZoneIndexColumn) = value
            End Set
        End Property
        
    End Class
    
End Class
