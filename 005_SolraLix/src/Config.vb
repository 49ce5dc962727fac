''' <summary>
''' Plain holder for one site's settings: identity, site paths, database login and SMTP details,
''' each a private string behind a get/set property with no checks. ConfigMgr creates one per site
''' record when reading its XML file, keys it by SiteID, and writes each property back out as a
''' child element when saving. Every field starts as an empty string except msSMTPSSL, which starts
''' as "0".
''' </summary>
Public Class Config
    ' a class to hold all configurable variables
    
    Private msSiteID As String = ""
    
    Private msName As String = ""
    
    Private msPath As String = "" ' site path
    
    Private msCMPPath As String = "" ' path to meeting planner site
    
    Private msDBServer As String = "" ' database server
    
    Private msDBDatabase As String = "" ' name of database
    
    Private msDBUserID As String = ""
    
    Private msDBPassword As String = ""
    
    Private msSMTPHost As String = ""
    
    Private msSMTPUserName As String = ""
    
    Private msSMTPPassword As String = ""
    
    Private msSMTPAuthMethod As String = ""

    ''' <summary>
    ''' msSMTPPort starts empty.
    ''' </summary>
    Private msSMTPPort As String = ""
    Private msSMTPSSL As String = "0"
    
    ''' <summary>
    ''' ConfigMgr uses this value as the key in its site table and names array. Changing it here
    ''' only updates the field, so the table keeps the old key until it is rebuilt.
    ''' </summary>
    Public Property SiteID() As String
        Get
            Return msSiteID

        End Get
        Set(ByVal Value As String)
            msSiteID = Value

        End Set
    End Property
    
    Public Property Name() As String
        Get
            Return msName

        End Get
        Set(ByVal Value As String)
            msName = Value

        End Set
    End Property
    
    Public Property Path() As String
        Get
            Return msPath

        End Get
        Set(ByVal Value As String)
            msPath = Value

        End Set
    End Property
    
    Public Property CMPPath() As String
        Get
            Return msCMPPath

        End Get
        Set(ByVal Value As String)
            msCMPPath = Value

        End Set
    End Property
    
    Public Property DBServer() As String
        Get
            Return msDBServer

        End Get
        Set(ByVal Value As String)
            msDBServer = Value

        End Set
    End Property
    
    ''' <summary>
    ''' Declared without As, so this property and the next two are typed Object. The setter converts
    ''' whatever is passed into the String field, and the getter returns it as Object.
    ''' </summary>
    Public Property DBDatabase()
        Get
            Return msDBDatabase

        End Get
        Set(ByVal Value)
            msDBDatabase = Value

        End Set
    End Property
    
    Public Property DBUserID()
        Get
            Return msDBUserID

        End Get
        Set(ByVal Value)
            msDBUserID = Value

        End Set
    End Property
    
    Public Property DBPassword()
        Get
            Return msDBPassword

        End Get
        Set(ByVal Value)
            msDBPassword = Value

        End Set
    End Property
    
    Public Property SMTPHost() As String
        Get
            Return msSMTPHost

        End Get
        Set(ByVal Value As String)
            msSMTPHost = Value

        End Set
    End Property
    
    Public Property SMTPUserName() As String
        Get
            Return msSMTPUserName

        End Get
        Set(ByVal Value As String)
            msSMTPUserName = Value

        End Set
    End Property
    
    Public Property SMTPPassword() As String
        Get
            Return msSMTPPassword

        End Get
        Set(ByVal Value As String)
            msSMTPPassword = Value

        End Set
    End Property
    
    Public Property SMTPAuthMethod() As String
        Get
            Return msSMTPAuthMethod

        End Get
        Set(ByVal Value As String)
            msSMTPAuthMethod = Value

        End Set
    End Property
    Public Property SMTPPort() As String
        Get
            Return msSMTPPort

        End Get
        Set(ByVal Value As String)
            msSMTPPort = Value

        End Set
    End Property
    ''' <summary>
    ''' Kept as text, not Boolean. The default "0" applies to objects created with New Config;
    ''' LoadConfig assigns it from the file.
    ''' </summary>
    Public Property SMTPSSL() As String
        Get
            Return msSMTPSSL

        End Get
        Set(ByVal Value As String)
            msSMTPSSL = Value

        End Set
    End Property
    
End Class
