' Exposes an embedded Crystal report layout as a strongly typed ReportClass. The engine locates
' the layout through the resource names returned here, and the five section properties expose the
' definition's sections by position. Every setter ignores the assigned value, so the names and the
' generator flag stay fixed whatever a designer or caller writes to them.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine

Public Class AccuracyByBatch
    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Return "AccuracyByBatch.rpt"
        End Get
        Set(ByVal Value As String)
            ' do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            ' do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Carries the same file name as ResourceName with the StatViewer prefix added, so the
            ' two names have to be changed together.
            Return "StatViewer.AccuracyByBatch.rpt"
        End Get
        Set(ByVal Value As String)
            ' do nothing
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Sections are zero-based, so Section1 through Section5 read indexes 0 through 4 of
            ' the loaded definition on each access.
            Return (ReportDefinition.Sections(0))
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return (ReportDefinition.Sections(1))
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return (ReportDefinition.Sections(2))
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return (ReportDefinition.Sections(3))
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return (ReportDefinition.Sections(4))
        End Get
    End Property
End Class
