''' <summary>
''' Manages the update settings for several sites, read from and written to one XML file under the
''' application root. LoadConfig reads the global flags and one Config per site record into mhSites,
''' keyed by SiteID, and into marrSiteNames, a parallel array of IDs. Index-based calls
''' (GetSiteConfig by number, IDUnique, DeleteSite) go through that array, so it must stay the same
''' length as the table. LoadConfig or NewSite has to run before the index-based methods, because
''' the array is Nothing until then. SaveConfig writes everything back and then rebuilds both
''' collections, which can change the order of the array.
''' </summary>
Public Class ConfigMgr
    Dim u As New Utilities
    
    Dim msApplicationRoot As String
    
    ''' <summary>
    ''' Maps each SiteID string to its Config. The Hashtable rejects a second entry with the same
    ''' ID.
    ''' </summary>
    Dim mhSites As New Hashtable
    
    ''' <summary>
    ''' Position i holds the SiteID of the i-th site as shown to callers that work by index.
    ''' </summary>
    Dim marrSiteNames() As String
    
    ''' <summary>
    ''' LoadConfig replaces this name and SaveConfig writes to it, so a save goes to the file that
    ''' was last loaded.
    ''' </summary>
    Dim msFileName As String = "UpdateManagerConfig.xml"
    
    Dim mbAutoCheck As Boolean = False
    
    ''' <summary>
    ''' Starts as the time the object is built and is overwritten by LoadConfig or NewSite.
    ''' </summary>
    Dim mdtCheckTime As Date = Now ' runs at a set time
    Dim mbAutoInstall As Boolean = False
    Dim msNotifyEmail As String = ""
    Dim msNotifyFrom As String = ""
    Dim mbInstallDB As Boolean = False
    Dim mbInstallWeb As Boolean = False
    Dim mbInstallTM As Boolean = False
    
    Public ReadOnly Property Sites() As Hashtable
        Get
            Return mhSites
        End Get
    End Property
    
    Public ReadOnly Property SiteNames() As String()
        Get
            Return marrSiteNames
        End Get
    End Property
    
    Public Property AutoCheck() As Boolean
        Get
            Return mbAutoCheck
        End Get
        Set(ByVal Value As Boolean)
            mbAutoCheck = Value
        End Set
    End Property
    Public Property CheckTime() As Date
        Get
            Return mdtCheckTime
        End Get
        Set(ByVal Value As Date)
            mdtCheckTime = Value
        End Set
    End Property
    Public Property AutoInstall() As Boolean
        Get
            Return mbAutoInstall
        End Get
        Set(ByVal Value As Boolean)
            mbAutoInstall = Value
        End Set
    End Property
    Public Property NotifyEmail() As String
        Get
            Return msNotifyEmail
        End Get
        Set(ByVal Value As String)
            msNotifyEmail = Value
        End Set
    End Property
    
    Public Property NotifyFrom() As String
        Get
            Return msNotifyFrom
        End Get
        Set(ByVal Value As String)
            msNotifyFrom = Value
        End Set
    End Property
    
    Public Property InstallDB() As Boolean
        Get
            Return mbInstallDB
        End Get
        Set(ByVal Value As Boolean)
            mbInstallDB = Value
        End Set
    End Property
    
    Public Property InstallWeb() As Boolean
        Get
            Return mbInstallWeb
        End Get
        Set(ByVal Value As Boolean)
            mbInstallWeb = Value
        End Set
    End Property
    
    Public Property InstallTM() As Boolean
        Get
            Return mbInstallTM
        End Get
        Set(ByVal Value As Boolean)
            mbInstallTM = Value
        End Set
    End Property
    
    Sub New(ByVal ApplicationRoot As String)
        msApplicationRoot = ApplicationRoot
    End Sub
    
    ''' <summary>
    ''' Returns False when the file cannot be loaded or on any exception, and True otherwise. Sites are added to the current table,
    ''' which is not cleared first. A SiteID already present, or repeated in the file, makes Add
    ''' throw, and the method then returns False.
    ''' </summary>
    Public Function LoadConfig(Optional ByVal FileName As String = "UpdateManagerConfig.xml") As Boolean
        Dim XMLConfig As New Chilkat.Xml
        Dim XMLSites As Chilkat.Xml
        Dim XMLSite As Chilkat.Xml
        Dim Site As Config
        Dim ix As Int16
        
        Try
            msFileName = FileName
            If u.FileExists(u.EndsWith(msApplicationRoot, "\") & msFileName) Then
                If Not XMLConfig.LoadXmlFile(u.EndsWith(msApplicationRoot, "\") & msFileName) Then Return False
                If Not IsNothing(XMLConfig) Then
                    ' add a general level of items
                    Me.AutoCheck = u.OverrideBlank(GetNodeContent(XMLConfig, "autocheck"), False, "")
                    
                    ' A checktime value that cannot become a Date falls back to the current time
                    ' instead of failing the whole load.
                    Try
                        Me.CheckTime = u.OverrideBlank(GetNodeContent(XMLConfig, "checktime"), Now, "")
                    Catch ex As Exception
                        Me.CheckTime = Now
                    End Try
                    Me.AutoInstall = u.OverrideBlank(GetNodeContent(XMLConfig, "autoinstall"), False, "")
                    Me.InstallDB = u.OverrideBlank(GetNodeContent(XMLConfig, "installdb"), False, "")
                    Me.InstallWeb = u.OverrideBlank(GetNodeContent(XMLConfig, "installweb"), False, "")
                    Me.InstallTM = u.OverrideBlank(GetNodeContent(XMLConfig, "installtm"), False, "")
                    Me.NotifyEmail = u.OverrideBlank(GetNodeContent(XMLConfig, "notifyemail"))
                    Me.NotifyFrom = u.OverrideBlank(GetNodeContent(XMLConfig, "notifyfrom"))
                    
                    XMLSites = XMLConfig.GetChildWithTag("sites")
                    ' get the sites
                    If Not IsNothing(XMLSites) Then
                        ' Site records are sorted by their id attribute before indexing, so array
                        ' positions follow that order rather than the order in the file.
                        XMLSites.SortRecordsByAttribute("site", "id", True)
                        ' The array is replaced without Preserve, but mhSites keeps entries from
                        ' any earlier load. A sites element with no children gives an empty array.
                        ReDim marrSiteNames(XMLSites.NumChildren - 1)
                        For ix = 0 To XMLSites.NumChildren - 1
                            XMLSite = XMLSites.GetChild(ix)
                            ' A child that cannot be read leaves its array slot as Nothing.
                            If Not IsNothing(XMLSite) Then
                                Site = New Config
                                With Site
                                    .SiteID = u.OverrideBlank(XMLSite.GetAttrValue("id"))
                                    .Name = u.OverrideBlank(GetNodeContent(XMLSite, "name"))
                                    .Path = u.OverrideBlank(GetNodeContent(XMLSite, "path"))
                                    .CMPPath = u.OverrideBlank(GetNodeContent(XMLSite, "cmppath"))
                                    .DBServer = u.OverrideBlank(GetNodeContent(XMLSite, "dbserver"))
                                    .DBDatabase = u.OverrideBlank(GetNodeContent(XMLSite, "dbdatabase"))
                                    .DBUserID = u.OverrideBlank(GetNodeContent(XMLSite, "dbuserid"))
                                    .DBPassword = u.OverrideBlank(GetNodeContent(XMLSite, "dbpassword"))
                                    .SMTPHost = u.OverrideBlank(GetNodeContent(XMLSite, "smtphost"))
                                    .SMTPUserName = u.OverrideBlank(GetNodeContent(XMLSite, "smtpusername"))
                                    .SMTPPassword = u.OverrideBlank(GetNodeContent(XMLSite, "smtppassword"))
                                    .SMTPAuthMethod = u.OverrideBlank(GetNodeContent(XMLSite, "smtpauthmethod"))
                                    .SMTPPort = u.OverrideBlank(GetNodeContent(XMLSite, "smtpport"), "25")
                                    .SMTPSSL = u.OverrideBlank(GetNodeContent(XMLSite, "smtpssl"), "0")
                                End With
                                ' Add throws on a repeated ID. The loop stops there and the outer
                                ' Catch returns False, keeping the sites added so far.
                                mhSites.Add(Site.SiteID, Site)
                                marrSiteNames(ix) = Site.SiteID
                            End If
                        Next
                    End If
                End If
            Else ' no config file, lets set up a logical default
                ' With no file, one blank site with ID "New" is added and the method still returns
                ' True.
                NewSite()
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    
    ''' <summary>
    ''' An index outside the array throws and is not caught here. Nothing is returned only before
    ''' any load or NewSite.
    ''' </summary>
    Public Function GetSiteConfig(ByVal SiteIndex As Int32) As Config
        If Not IsNothing(marrSiteNames) Then
            Return GetSiteConfig(marrSiteNames(SiteIndex))
        Else
            Return Nothing
        End If
    End Function
    
    Public Function GetSiteConfig(ByVal SiteID As String) As Config
        If Not IsNothing(mhSites) Then
            ' The Hashtable indexer gives Nothing for an unknown ID, so a missing site returns
            ' Nothing rather than throwing.
            Return CType(mhSites(SiteID), Config)
        Else
            Return Nothing
        End If
    End Function
    
    ''' <summary>
    ''' Skips the slot being edited, so a site may keep its own ID. With names {"A","B"},
    ''' IDUnique("A",0) is True and IDUnique("A",1) is False.
    ''' </summary>
    Public Function IDUnique(ByVal IDTest As String, ByVal SiteIndex As Int32) As Boolean
        Dim ix As Int32
        For ix = marrSiteNames.GetLowerBound(0) To marrSiteNames.GetUpperBound(0)
            If Not ix = SiteIndex Then
                If marrSiteNames(ix) = IDTest Then
                    Return False
                End If
            End If
        Next
        
        Return True
    End Function
    
    Public Function SaveConfig() As Boolean
        Dim XMLConfig As New Chilkat.Xml
        Dim XMLSites As Chilkat.Xml
        Dim XMLSite As Chilkat.Xml
        Dim Site As Config
        Dim e As IDictionaryEnumerator
        Dim icount As Int16 = mhSites.Count
        ' Declared with upper bound icount, so the array has one spare slot beyond the number of
        ' sites.
        Dim sites(icount) As Config
        Dim ix As Int16 = 0
        Dim sx As Int16 = 0
        
        Try
            With XMLConfig
                .Tag = "settings"
                With XMLConfig
                    ' Booleans and the Date are passed as content and turned into text. LoadConfig
                    ' converts that text back when reading.
                    .NewChild("autocheck", AutoCheck)
                    .NewChild("checktime", CheckTime)
                    .NewChild("autoinstall", AutoInstall)
                    .NewChild("installdb", InstallDB)
                    .NewChild("installweb", InstallWeb)
                    .NewChild("installtm", InstallTM)
                    .NewChild("notifyemail", Me.NotifyEmail)
                    .NewChild("notifyfrom", Me.NotifyFrom)
                    XMLSites = .NewChild("sites", "")
                End With
            
                ' Hashtable enumeration order is not defined, so sites are written in whatever
                ' order the table yields. LoadConfig sorts them by id when reading.
                e = mhSites.GetEnumerator
                While e.MoveNext
                    Site = CType(e.Value, Config)
                    If Not IsNothing(Site) Then
                        With Site
                            ' ix advances even for a Nothing value, so sites(ix) stays in step
                            ' with the enumeration position.
                            sites(ix) = Site ' keep site objects in order
                            XMLSite = New Chilkat.Xml
                            XMLSite.Tag = "site"
                            XMLSite.AddAttribute("id", .SiteID)
                            XMLSite.NewChild("name", .Name)
                            XMLSite.NewChild("path", .Path)
                            XMLSite.NewChild("cmppath", .CMPPath)
                            XMLSite.NewChild("dbserver", .DBServer)
                            XMLSite.NewChild("dbdatabase", .DBDatabase)
                            XMLSite.NewChild("dbuserid", .DBUserID)
                            XMLSite.NewChild("dbpassword", .DBPassword)
                            XMLSite.NewChild("smtphost", .SMTPHost)
                            XMLSite.NewChild("smtpusername", .SMTPUserName)
                            XMLSite.NewChild("smtppassword", .SMTPPassword)
                            XMLSite.NewChild("smtpauthmethod", .SMTPAuthMethod)
                            XMLSite.NewChild("smtpport", .SMTPPort)
                            XMLSite.NewChild("smtpssl", .SMTPSSL)
                        End With
                        XMLSites.AddChildTree(XMLSite)
                    End If
                    ix += 1
                End While
                
                ' A failed save returns before the collections are rebuilt, leaving memory as it
                ' was.
                If Not .SaveXml(u.EndsWith(msApplicationRoot, "\") & msFileName) Then Return False
                
                ' add the values back to the hash
                mhSites.Clear()
                sx = 0
                For ix = icount - 1 To 0 Step -1
                    Site = sites(ix)
                    mhSites.Add(Site.SiteID, Site)
                    marrSiteNames(sx) = Site.SiteID
                    sx += 1
                Next
            End With
        Catch ex As Exception
            Return False
        End Try
        
        Return True
    End Function
    
    Public Function NewSite(Optional ByVal SiteID As String = "New") As Config
        Dim Site As New Config
        
        With Site
            .SiteID = SiteID
        End With
        
        ' Adding a site also resets CheckTime to now.
        Me.CheckTime = Now
        ' A second call with the same ID, such as the default "New" twice, throws here and is not
        ' caught.
        mhSites.Add(SiteID, Site)
        ' Grows the array by one with Preserve and puts the new ID last: going from two sites to
        ' three gives indexes 0 to 2, with the new ID at 2.
        ReDim Preserve marrSiteNames(mhSites.Count - 1)
        marrSiteNames(mhSites.Count - 1) = SiteID
        
        Return Site
        
    End Function
    
    ''' <summary>
    ''' SiteIndex has no declared type, so it is an Object used as an array index.
    ''' </summary>
    Public Sub DeleteSite(ByVal SiteIndex)
        mhSites.Remove(marrSiteNames(SiteIndex))
        
        Dim ix As Int32
        ' Later names shift left one place before the array is cut to the new count. With
        ' {"A","B","C"}, deleting index 1 gives {"A","C","C"} and then {"A","C"}.
        For ix = SiteIndex To marrSiteNames.GetUpperBound(0) - 1
            marrSiteNames(ix) = marrSiteNames(ix + 1)
        Next
        ReDim Preserve marrSiteNames(mhSites.Count - 1)
        
    End Sub
    
    ''' <summary>
    ''' Returns the content of the child with this tag under XMLParent, or "" when there is none. It
    ''' has no declared return type, so it returns Object.
    ''' </summary>
    Private Function GetNodeContent(ByRef XMLParent As Chilkat.Xml, ByVal NodeName As String)
        Dim XMLNode As Chilkat.Xml = XMLParent.GetChildWithTag(NodeName)
        If Not IsNothing(XMLNode) Then
            Return XMLNode.Content
        Else
            Return ""
        End If
    End Function
    
End Class
