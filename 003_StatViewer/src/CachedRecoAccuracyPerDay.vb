' Makes the RecoAccuracyPerDay report available to the Crystal Reports cache through
' ICachedReport. CreateReport builds and returns a new RecoAccuracyPerDay object on every call.
' The other members hand back constant cache settings: always cacheable, never sharing database
' logon, and the shared default timeout. The empty setters discard assignments, so a subclass
' override is the only way to vary these.
Option Explicit On
Option Strict On

Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

<System.Drawing.ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedRecoAccuracyPerDay
    Inherits System.ComponentModel.Component
    Implements ICachedReport

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Custom Code "


    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim report As New RecoAccuracyPerDay()
        ' The report inherits this component's Site and so joins the same designer container.
        report.Site = Me.Site

        Return report
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' No key is derived from the request, because Nothing is returned unconditionally.
        Return Nothing
    End Function

    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Setting this property has no effect, and the getter always returns the shared default.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal value As TimeSpan)
        End Set
    End Property
#End Region
End Class
