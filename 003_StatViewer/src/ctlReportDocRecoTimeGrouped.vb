' A user control that shows a Crystal report of the ReportH_DocRecoTimeGrouped type, filtered by a
' month/year range. SetupDatabase stores the connection and enables the controls, then calls
' DisplayReport. DisplayReport fills the report's SQL template with the range condition, builds a
' document through SetupReport and swaps it into the viewer. Each change to the range rebuilds the
' report, while Refresh only re-renders the document already loaded.
Imports System.Data.OleDb
Imports System.Resources
Imports StatViewer.modStatistics
Imports Galtarix.Shared

Public Class ctlReportDocRecoTimeGrouped
    Inherits System.Windows.Forms.UserControl
    Implements IReport 'Needed to reassure, that basic report functions needed are implemented
    Implements IRefresh

    Private m_bInitialized As Boolean = False
    Private m_oResMgr As New ResourceManager("StatViewer.ctlReportDocRecoTimeGrouped_lng", GetType(ctlReportDocRecoTimeGrouped).Module.Assembly)
    Private m_bOnInit As Boolean = False
    Private m_oConnection As OleDbConnection
    Private Const m_eReportType As eReportType = eReportType.ReportH_DocRecoTimeGrouped


    Public Property Initialized() As Boolean Implements IReport.Initialized
        Get
            Return m_bInitialized
        End Get
        Set(ByVal Value As Boolean)
            m_bInitialized = Value
        End Set
    End Property

    Public ReadOnly Property ReportLoaded() As Boolean Implements IReport.ReportLoaded
        Get
            ' True once DisplayReport has assigned a document, and false again after SetupDatabase
            ' receives Nothing.
            Return (Not System.Object.ReferenceEquals(CrystalReportViewer1.ReportSource, Nothing))
        End Get
    End Property

    'Set the connection to the database here
    Public Sub SetupDatabase(ByVal oConnection As OleDbConnection) Implements IReport.SetupDatabase

        ' Sets the _Initialized flag to prevent recursive updates
        m_bOnInit = True

        m_oConnection = oConnection

        ' Without a connection the viewer is emptied and the range selector disabled, so no range
        ' change can trigger a query against a missing connection.
        If oConnection Is Nothing Then
            lblHeader.Enabled = False
            CtlMonthYearSelection1.Enabled = False
            CrystalReportViewer1.ReportSource = Nothing
            CrystalReportViewer1.RefreshReport()
            Exit Sub

        Else
            CtlMonthYearSelection1.Enabled = True
            lblHeader.Enabled = True
            DisplayReport()
        End If

        m_bOnInit = False

    End Sub


    Private Sub DisplayReport()
        Dim sSQL As String = Nothing
        Try
            'the sql statement with condition
            sSQL = GetSQL(eReportType.ReportH_DocRecoTimeGrouped)
            ' The condition limits the month and year columns of T_AvgDocGrp to the selected range
            ' and is substituted into the template's format placeholder on the next line.
            Dim sCondition As String = CtlMonthYearSelection1.GetCondition("[T_AvgDocGrp].[Month]", "[T_AvgDocGrp].[Year]")

            sSQL = String.Format(sSQL, sCondition)

            'setup the report with the sql
            Dim report As CrystalDecisions.CrystalReports.Engine.ReportDocument = SetupReport(m_oConnection, eReportType.ReportH_DocRecoTimeGrouped, sSQL)
            ' The previous document is disposed only after the new one is built, so a failure in
            ' SetupReport leaves the old report on screen.
            If CrystalReportViewer1.ReportSource IsNot Nothing Then CType(CrystalReportViewer1.ReportSource, IDisposable).Dispose()
            ' assign the document to the viewer
            CrystalReportViewer1.ReportSource = report

        Catch ex As Exception
            'Error"Displaying the report failed."
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ctlReportDocRecoTimeGrouped_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Colorize.RefreshUltraLabel(lblHeader)

        ' Both ends of the range start at the current month, so the first report covers only that
        ' month.
        CtlMonthYearSelection1.ToYear = Now.Year
        CtlMonthYearSelection1.ToMonth = Now.Month
        CtlMonthYearSelection1.FromYear = Now.Year
        CtlMonthYearSelection1.FromMonth = Now.Month

        Colorize.RefreshUltraLabel(lblHeader)

    End Sub

    Private Sub ctlReportDocRecoTimeGrouped_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged

        Colorize.RefreshUltraLabel(lblHeader)

    End Sub

    ''' <summary>
    ''' Redraws the current document without rebuilding its SQL, so a new range needs DisplayReport
    ''' instead.
    ''' </summary>
    Public Shadows Sub Refresh() Implements IRefresh.Refresh

        CrystalReportViewer1.RefreshReport()

    End Sub

    ''' <summary>
    ''' Every range change rebuilds the SQL and the whole report document.
    ''' </summary>
    Private Sub CtlMonthYearSelection1_MonthYearChanged() Handles CtlMonthYearSelection1.MonthYearChanged
        DisplayReport()

    End Sub

End Class
