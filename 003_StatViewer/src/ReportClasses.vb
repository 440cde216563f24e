Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Report class bound to an embedded template, like AccuracyByBatch: the template's name gives
''' ResourceName and FullResourceName, and the setters ignore any value they are given.
''' </summary>
Public MustInherit Class EmbeddedReport
    Inherits ReportClass

    ''' <summary>
    ''' The template name without extension; both resource-name getters build on it.
    ''' </summary>
    Private ReadOnly m_sName As String

    ''' <summary>
    ''' Only subclasses call this, each passing its template name, e.g. "AccuracyByField".
    ''' </summary>
    Protected Sub New(ByVal sName As String)
        MyBase.New()
        m_sName = sName
    End Sub

    ''' <summary>
    ''' For the name "AccuracyByField" this returns "AccuracyByField.rpt". Assigning has no effect
    ''' because the setter is empty.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return m_sName & ".rpt"
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' Always True; a value assigned is dropped.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Prefixes ROOT_NAMESPACE, giving ROOT_NAMESPACE &amp; ".AccuracyByField.rpt" for that name.
    ''' This string has to equal the embedded template's resource name for the template to be found.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return ROOT_NAMESPACE & "." & m_sName & ".rpt"
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
End Class

''' <summary>
''' Each class from here on only supplies its template name. That name has to match the .rpt file
''' name without extension, since both resource names are derived from it.
''' </summary>
Public Class AccuracyByField
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("AccuracyByField")
    End Sub
End Class

Public Class AccuracyByGroup
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("AccuracyByGroup")
    End Sub
End Class

Public Class DocRecoTimingGrouped
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("DocRecoTimingGrouped")
    End Sub
End Class

Public Class DocRecoTimingPerDay
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("DocRecoTimingPerDay")
    End Sub
End Class

Public Class DocumentVolumeByBatch
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("DocumentVolumeByBatch")
    End Sub
End Class

Public Class DocumentVolumeByGroup
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("DocumentVolumeByGroup")
    End Sub
End Class

Public Class FieldRecoAccuracyGrouped
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("FieldRecoAccuracyGrouped")
    End Sub
End Class

Public Class FieldRecoAccuracyPerDay
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("FieldRecoAccuracyPerDay")
    End Sub
End Class

Public Class RecoAccuracyGrouped
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("RecoAccuracyGrouped")
    End Sub
End Class

Public Class RecoAccuracyPerDay
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("RecoAccuracyPerDay")
    End Sub
End Class

Public Class RecoTimingByBatch
    Inherits EmbeddedReport
    Public Sub New()
        MyBase.New("RecoTimingByBatch")
    End Sub
End Class
