' Six toolbox components let Crystal Reports' report caching create and cache six different report
' types through the ICachedReport contract. The classes are alike except for the report class that
' CreateReport instantiates. The cache asks CreateReport for a fresh ReportDocument and reads
' IsCacheable, CacheTimeOut, ShareDBLogonInfo and GetCustomizedCacheKey to decide whether, how
' long and under what key to keep it. Every property setter discards its value, so a cache setting
' can be changed only by overriding the Overridable member in a subclass.
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.ComponentModel

''' <summary>
''' The toolbox icon is the bitmap resource named report.bmp, looked up in the assembly that defines
''' ExportOptions rather than in this assembly.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedAccuracyByField
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Builds a new AccuracyByField on every call, so each caller gets its own instance and reuse
    ''' is left to the cache. Copying Site places the report in the same design container as this
    ''' component; an unsited component passes Nothing.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim report As ReportDocument = New AccuracyByField()
        report.Site = Me.Site
        Return report
    End Function
    ''' <summary>
    ''' Returning Nothing adds no request-specific key, so nothing in the RequestContext is used
    ''' here to tell cached copies of this report apart.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
    ''' <summary>
    ''' Always reports the library's default timeout. Because the setter is empty, an assignment
    ''' such as CacheTimeOut = TimeSpan.FromMinutes(5) has no effect and the next read still returns
    ''' DEFAULT_TIMEOUT.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property
    ''' <summary>
    ''' Fixed at True so the report is always offered to the cache; assigning False is silently
    ''' ignored.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Fixed at False, so this report does not share database logon information through the cache,
    ''' whatever value is assigned.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' Follows the same caching contract as the class above and differs only in building an
''' AccuracyByGroup report.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedAccuracyByGroup
    Inherits Component
    Implements ICachedReport
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim report As ReportDocument = New AccuracyByGroup()
        ' The Site is handed over before the report is returned, so the caller receives a report
        ' already tied to this component's container.
        report.Site = Me.Site
        Return report
    End Function
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' Requests for this report get no custom key segment, the same as every other class here.
        Return Nothing
    End Function
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' ToolboxBitmap is the same attribute as ToolboxBitmapAttribute above, because Visual Basic lets
''' the Attribute suffix be left off.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDocRecoTimingGrouped
    Inherits Component
    Implements ICachedReport
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        ' Only this line ties the component to DocRecoTimingGrouped; the cache settings below
        ' match those of the other classes.
        Dim report As ReportDocument = New DocRecoTimingGrouped()
        report.Site = Me.Site
        Return report
    End Function
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' The constant comes from the Crystal library, so this timeout follows whatever that
            ' library defines rather than a value set in this project.
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDocRecoTimingPerDay
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Each call returns a separate DocRecoTimingPerDay, so state changed on one returned report
    ''' does not affect another.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim report As ReportDocument = New DocRecoTimingPerDay()
        report.Site = Me.Site
        Return report
    End Function
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property
    ''' <summary>
    ''' A subclass that must keep this report out of the cache has to override the getter, since the
    ''' setter discards the value.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' Same pattern as above, wrapping DocumentVolumeByBatch.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDocumentVolumeByBatch
    Inherits Component
    Implements ICachedReport
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim report As ReportDocument = New DocumentVolumeByBatch()
        ' If this component was never added to a container, Site is Nothing and the report is
        ' returned unsited.
        report.Site = Me.Site
        Return report
    End Function
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Keeps logon information per report; a subclass overriding this to True would change how the
    ''' cache handles database credentials for this report.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
''' <summary>
''' The last of the six wrappers; its settings equal the others', so a change to caching policy here
''' must be repeated in each class to stay consistent.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedDocumentVolumeByGroup
    Inherits Component
    Implements ICachedReport
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        ' The DocumentVolumeByGroup instance is created fresh per call, and the cache decides
        ' whether later requests reuse it.
        Dim report As ReportDocument = New DocumentVolumeByGroup()
        report.Site = Me.Site
        Return report
    End Function
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Returns False like every class above, with the assignment again ignored.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
End Class
