''' <summary>
''' Shows the document-volume-by-group report in a Crystal Reports viewer, bound to whichever OLE DB
''' connection the host passes in. SetupDatabase gets the report's SQL from GetSQL, passes it with
''' the connection to SetupReport, and places the resulting document in the viewer. ReportLoaded
''' reports whether that step succeeded, and Refresh re-runs whatever report the viewer currently
''' holds. The header label is recolored on load and whenever system colors change.
''' </summary>
Public Class ctlReportDocumentVolumeByGroup

    Implements modMain.IRefresh, modMain.IReport

    'PRIVATE MEMBERS
    Private m_bInitialized As Boolean = False
    Private m_oResMgr As New Resources.ResourceManager("StatViewer.ctlReportDocumentVolumeByGroup_lng", GetType(ctlReportDocumentVolumeByGroup).Module.Assembly)
    '---------------

    'CONSTANTS
    Private Const m_eReportType As eReportType = eReportType.ReportA_DocumentVolumeByGroup
    '----------------


    Public Property Initialized() As Boolean Implements modMain.IReport.Initialized
        Get
            Return m_bInitialized
        End Get
        Set(ByVal Value As Boolean)
            m_bInitialized = Value
        End Set
    End Property

    Public ReadOnly Property ReportLoaded() As Boolean Implements modMain.IReport.ReportLoaded
        Get
            ' This is True only after SetupDatabase has placed a report in the viewer, so a null
            ' connection or a failed setup leaves it False.
            Return Not CrystalReportViewer1.ReportSource Is Nothing
        End Get
    End Property

    Public Sub SetupDatabase(ByVal oConnection As System.Data.OleDb.OleDbConnection) Implements modMain.IReport.SetupDatabase
        ' With no connection, the header is disabled and the viewer is cleared, and no exception
        ' is raised.
        If oConnection Is Nothing Then
            lblHeader.Enabled = False
            CrystalReportViewer1.ReportSource = Nothing
            Return
        End If

        lblHeader.Enabled = True

        Try
            Dim strSql As String
            Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
            ' The previous connection's report is dropped first, so a failed setup shows none.
            CrystalReportViewer1.ReportSource = Nothing
            'Load the report
            strSql = GetSQL(eReportType.ReportA_DocumentVolumeByGroup)
            oReport = SetupReport(oConnection, eReportType.ReportA_DocumentVolumeByGroup, strSql)
            ' SetupReport can return Nothing, and the viewer then stays empty because it was
            ' cleared above.
            If Not oReport Is Nothing Then
                CrystalReportViewer1.ReportSource = oReport
            End If
        Catch objException As Exception
            ' Errors are shown to the user and not passed on, so the caller sees only that
            ' ReportLoaded stays False.
            MessageBox.Show(objException.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ctlReportDocumentVolumeByGroup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Galtarix.Shared.Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub ctlReportDocumentVolumeByGroup_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        Galtarix.Shared.Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Public Sub Refresh() Implements modMain.IRefresh.Refresh
        CrystalReportViewer1.RefreshReport()
    End Sub

End Class
