Imports System.Data.OleDb

Imports CrystalDecisions.CrystalReports.Engine

Imports Galtarix.OEM
Imports Galtarix.Shared
Imports Infragistics.Win.Misc

Public Class ctlReportRecoTimingByBatch
  Implements IRefresh
  Implements IReport

#Region "Members"
  Private m_bInitialized As Boolean = False
  Private m_oResMgr As New System.Resources.ResourceManager("StatViewer.ctlReportRecoTimingByBatch_lng", _
                                                            GetType(ctlReportRecoTimingByBatch).Module.Assembly)
  Private Const m_eReportType As eReportType = eReportType.ReportA_RecoTimingByBatch
#End Region

#Region "Properties"
  Public Property Initialized() As Boolean Implements IReport.Initialized
    Get
      Return m_bInitialized
    End Get
    Set(ByVal value As Boolean)
      m_bInitialized = value
    End Set
  End Property

  Public ReadOnly Property ReportLoaded() As Boolean Implements IReport.ReportLoaded
    Get
      Return CrystalReportViewer1.ReportSource IsNot Nothing
    End Get
  End Property

#End Region

#Region "Constructor"
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub
#End Region

#Region "Setup Database"
  ''' <summary>
  ''' Called whenever the DB connections change
  ''' </summary>
  ''' <param name="oConnection"></param>
  Public Sub SetupDatabase(ByVal oConnection As OleDb.OleDbConnection) _
  Implements IReport.SetupDatabase
    ' A missing connection clears the viewer, making ReportLoaded false, and dims the header
    ' instead of raising an error.
    If oConnection Is Nothing Then
      lblHeader.Enabled = False
      CrystalReportViewer1.ReportSource = Nothing
      Return
    End If

    lblHeader.Enabled = True

    Try
      ' The previous connection's report is dropped first, so a failed setup shows none.
      CrystalReportViewer1.ReportSource = Nothing
      'get the SQL for the report
      Dim sSQL As String
      sSQL = GetSQL(eReportType.ReportA_RecoTimingByBatch)
      Dim oReport As ReportDocument
      oReport = SetupReport(oConnection, eReportType.ReportA_RecoTimingByBatch, sSQL)

      'SetupReport will return Nothing if there is no data for this report!
      If oReport IsNot Nothing Then
        CrystalReportViewer1.ReportSource = oReport
      End If

    Catch ex As Exception
      ' Errors are shown here and not rethrown; the viewer is left empty.
      MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub
#End Region

#Region "Form Events"
  Private Sub ctlReportRecoTimingByBatch_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles MyBase.Load
    Colorize.RefreshUltraLabel(lblHeader)
  End Sub

  Private Sub ctlReportRecoTimingByBatch_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles MyBase.SystemColorsChanged
    ' Recolour the header when system colours change, since Load runs only once.
    Colorize.RefreshUltraLabel(lblHeader)
  End Sub
#End Region

#Region "Refresh"
  Public Sub Refresh() Implements IRefresh.Refresh
    ' Reloads the report already assigned; SetupDatabase is not called again.
    CrystalReportViewer1.RefreshReport()
  End Sub
#End Region

End Class
