' Shows a Crystal Reports view of grouped recognition accuracy for a chosen month-year range
' inside a user control. The host passes an OleDb connection to SetupDatabase, which enables the
' inputs and builds the first report. After that, each change in the month-year selector rebuilds
' the report. DisplayReport fills a SQL template with the selector's date condition and hands the
' query to SetupReport, whose document replaces the viewer's source.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports Galtarix.Statistic
Imports Galtarix.Shared
Imports Galtarix.OEM
Imports StatViewer.modMain
Imports StatViewer.modStatistics
Public Class ctlReportRecoAccuracyGrouped
    Inherits System.Windows.Forms.UserControl
    Implements IRefresh
    Implements IReport
    ' Form is initialized
    Private m_bInitialized As Boolean = False
    Private m_oResMgr As New Resources.ResourceManager("StatViewer.ctlReportRecoAccuracyGrouped_lng", _
        GetType(ctlReportRecoAccuracyGrouped).Module.Assembly)
    Private m_bOnInit As Boolean = False
    Private m_oConnection As OleDbConnection

    Private Const m_eReportType As modStatistics.eReportType = eReportType.ReportH_RecoAccuracyGrouped

#Region "Initialization"
    Public Property Initialized() As Boolean Implements IReport.Initialized
        Get
            Return m_bInitialized
        End Get

        Set(ByVal Value As Boolean)
            m_bInitialized = Value
        End Set
    End Property

    ReadOnly Property ReportLoaded() As Boolean Implements IReport.ReportLoaded
        Get
            ' A report counts as loaded once any document has been assigned; it is false again
            ' after a null connection clears the viewer.
            Return Not (CrystalReportViewer1.ReportSource Is Nothing)
        End Get
    End Property

    Public Sub SetupDatabase(ByVal oConnection As OleDbConnection) Implements IReport.SetupDatabase
        m_bOnInit = True
        m_oConnection = oConnection

        ' A null connection leaves the control inert: the inputs are disabled and the viewer is
        ' emptied, so no query runs without a database.
        If oConnection Is Nothing Then
            lblHeader.Enabled = False
            CtlMonthYearSelection1.Enabled = False
            CrystalReportViewer1.ReportSource = Nothing
            CrystalReportViewer1.RefreshReport()
        Else
            lblHeader.Enabled = True
            CtlMonthYearSelection1.Enabled = True
            DisplayReport()

            m_bOnInit = False
        End If
    End Sub

#End Region

#Region "Report related subroutines"

    Private Sub DisplayReport()
        Dim sSql As String = Nothing

        Dim sCondition As String

        Try
            sSql = GetSQL(eReportType.ReportH_RecoAccuracyGrouped)
        Catch ex As Exception
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' The selector turns its range into a condition on the month and year columns of
        ' T_AvgDocGrp. String.Format puts that condition into the template's placeholder, so any
        ' literal braces in the template must be doubled.
        sCondition = CtlMonthYearSelection1.GetCondition("[T_AvgDocGrp].[Month]", "[T_AvgDocGrp].[Year]")
        sSql = String.Format(sSql, sCondition)

        Try
            Dim oReportDocument As ReportDocument = SetupReport(m_oConnection, eReportType.ReportH_RecoAccuracyGrouped, sSql)

            ' The old document is disposed only after the new one is built, so a failing
            ' SetupReport leaves the previous report on screen.
            If CrystalReportViewer1.ReportSource IsNot Nothing Then CType(CrystalReportViewer1.ReportSource, IDisposable).Dispose()
            CrystalReportViewer1.ReportSource = oReportDocument
        Catch ex As Exception
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Event handlers"

    Private Sub ctlReportRecoAccuracyGrouped_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Colorize.RefreshUltraLabel(lblHeader)

        ' Setting the start and end to the current month makes the first report cover just this
        ' month.
        CtlMonthYearSelection1.ToYear = Now.Year
        CtlMonthYearSelection1.ToMonth = Now.Month
        CtlMonthYearSelection1.FromYear = Now.Year
        CtlMonthYearSelection1.FromMonth = Now.Month
    End Sub

    Private Sub ctlReportRecoAccuracyGrouped_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        Colorize.RefreshUltraLabel(lblHeader)
    End Sub

#End Region

#Region "IRefresh Members"

    ''' <summary>
    ''' Reloads the viewer's current document without rebuilding the SQL, so a new date range needs
    ''' DisplayReport.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        CrystalReportViewer1.RefreshReport()
    End Sub

#End Region

    ''' <summary>
    ''' Every range change rebuilds and replaces the whole report document.
    ''' </summary>
    Private Sub CtlMonthYearSelection1_MonthYearChanged() Handles CtlMonthYearSelection1.MonthYearChanged
        DisplayReport()
    End Sub

End Class
