''' <summary>
''' The Task Manager's multi-site settings in TaskManagerConfig.xml: a DataSet "Data"
''' (namespace http://tempuri.org/Data.xsd) with one SiteSetting row per site, one column per
''' Config property. Sites keep the order of the file.
''' </summary>
Public Class ConfigMgr
    ''' <summary>
    ''' Set as the DataSet namespace on save, so the file's root element carries the same namespace
    ''' that LoadConfig reads back.
    ''' </summary>
    Public Const kNamespace As String = "http://tempuri.org/Data.xsd"

    Dim msApplicationRoot As String
    Dim msFileName As String = "TaskManagerConfig.xml"
    ''' <summary>
    ''' Sites in file order; an index into this list is what GetSiteConfig(Int32), IDUnique and
    ''' DeleteSite take.
    ''' </summary>
    Dim mlSites As New List(Of Config)

    Sub New(ByVal ApplicationRoot As String)
        msApplicationRoot = ApplicationRoot
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return Path.Combine(msApplicationRoot, msFileName)
        End Get
    End Property

    ''' <summary>
    ''' A new Hashtable on each read, keyed by SiteID; with duplicate IDs the later site in the list
    ''' wins.
    ''' </summary>
    Public ReadOnly Property Sites() As Hashtable
        Get
            Dim h As New Hashtable
            For Each c As Config In mlSites
                h(c.SiteID) = c
            Next
            Return h
        End Get
    End Property

    Public ReadOnly Property SiteNames() As String()
        Get
            ' SiteIDs in list order, with duplicates kept, unlike Sites.
            Return mlSites.Select(Function(c) c.SiteID).ToArray
        End Get
    End Property

    ''' <summary>A missing file is no error: one site "New" stands in its place.</summary>
    Public Function LoadConfig(Optional ByVal FileName As String = "TaskManagerConfig.xml") As Boolean
        msFileName = FileName
        ' The list is cleared first, so a load that throws part way returns False with only the
        ' sites read so far.
        mlSites.Clear()
        Try
            If File.Exists(Me.FileName) Then
                Dim ds As New DataSet
                ds.ReadXml(Me.FileName)
                If ds.Tables.Contains("SiteSetting") Then
                    For Each dr As DataRow In ds.Tables("SiteSetting").Rows
                        Dim Site As New Config
                        For Each dc As DataColumn In dr.Table.Columns
                            ' Columns are matched to Config properties by name: unknown columns
                            ' are ignored, and properties with no column keep their defaults.
                            Dim p As PropertyInfo = GetType(Config).GetProperty(dc.ColumnName)
                            If p IsNot Nothing AndAlso p.CanWrite AndAlso Not IsDBNull(dr(dc)) Then
                                ' A file without a schema gives string columns, so "true" becomes
                                ' a Boolean here; a value that cannot be converted throws and ends
                                ' the load with False.
                                p.SetValue(Site, Convert.ChangeType(dr(dc), p.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
                            End If
                        Next
                        mlSites.Add(Site)
                    Next
                End If
            Else
                ' A missing file still returns True with one "New" site; ServiceHelper.LoadConfig
                ' checks File.Exists first so it can report False.
                NewSite()
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function SaveConfig() As Boolean
        Try
            Dim ds As New DataSet("Data")
            ds.Namespace = kNamespace
            Dim dt As DataTable = ds.Tables.Add("SiteSetting")
            ' Only writable properties become columns, so DBConnectionString and
            ' WebDBConnectionString are never saved.
            Dim props = GetType(Config).GetProperties().Where(Function(p) p.CanWrite).ToList
            For Each p As PropertyInfo In props
                dt.Columns.Add(p.Name, p.PropertyType)
            Next
            For Each Site As Config In mlSites
                Dim dr As DataRow = dt.NewRow
                For Each p As PropertyInfo In props
                    ' Nothing becomes DBNull, which LoadConfig skips, so the property's default
                    ' comes back on reload.
                    dr(p.Name) = If(p.GetValue(Site, Nothing), DBNull.Value)
                Next
                dt.Rows.Add(dr)
            Next
            ' The schema is written with the data, so Boolean, Integer and Date columns are read
            ' back typed rather than as text.
            ds.WriteXml(Me.FileName, XmlWriteMode.WriteSchema)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function GetSiteConfig(ByVal SiteIndex As Int32) As Config
        ' An index outside the list gives Nothing.
        If SiteIndex >= 0 And SiteIndex < mlSites.Count Then Return mlSites(SiteIndex)
        Return Nothing
    End Function

    Public Function GetSiteConfig(ByVal SiteID As String) As Config
        ' The first site with that ID, or Nothing if none matches.
        Return mlSites.FirstOrDefault(Function(c) c.SiteID = SiteID)
    End Function

    Public Function IDUnique(ByVal IDTest As String, ByVal SiteIndex As Int32) As Boolean
        For ix As Integer = 0 To mlSites.Count - 1
            ' The entry at SiteIndex is passed over so a site being edited may keep its own ID; an
            ' index of -1 checks the ID against every site.
            If ix <> SiteIndex And mlSites(ix).SiteID = IDTest Then Return False
        Next
        Return True
    End Function

    Public Function NewSite(Optional ByVal SiteID As String = "New") As Config
        Dim Site As New Config
        Site.SiteID = SiteID
        ' No uniqueness check is made, so a second call with the default adds another "New" site.
        mlSites.Add(Site)
        Return Site
    End Function

    Public Sub DeleteSite(ByVal SiteIndex As Int32)
        If SiteIndex >= 0 And SiteIndex < mlSites.Count Then mlSites.RemoveAt(SiteIndex)
    End Sub
End Class
