Imports System
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedAccuracyByBatch
    Inherits Component ' implements ICachedReport
    Implements ICachedReport
#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

    ''' <summary>
    ''' Nothing is returned for every request, so no request-specific cache key is supplied.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function

    ' By default, reports are cacheable.  Change 
    ' this property to false if you 
    '  do NOT want a report to be cacheable. 
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            '  make this method empty to prevent overwrite
        End Set
    End Property

    ' By default, all user share the cache. Change 
    ' this function if you want to implement a per user cache
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            ' Always False, and the setter below cannot change it.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            '  make this method empty to prevent overwrite
        End Set
    End Property

    ' By default, reports are cached for the default timeout. Change 
    ' this function to your own cache expiration timeout
    ' for this report. 
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            ' The timeout is always the library default, and assignments are ignored.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As System.TimeSpan)
            '  make this method empty to prevent overwrite
        End Set
    End Property

    ' Return the instance of the Report Document
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        ' Each call builds a new report document. It takes this component's Site so it belongs to
        ' the same container.
        Dim report As New AccuracyByBatch
        report.Site = Site
        Return report
    End Function

End Class
