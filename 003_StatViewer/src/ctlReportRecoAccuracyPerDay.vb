' Shows the per-day recognition accuracy Crystal report in a Windows Forms user control, read
' through an OLE DB connection. SetupDatabase receives the connection, enables or disables the
' header and date selector, and builds the report. A change in the date selector rebuilds it as
' well. DisplayReport takes the SQL template for this report type and fills its placeholder with a
' HAVING clause for the chosen date range, in Access or SQL Server syntax. It then passes the SQL
' to SetupReport and puts the result in the viewer, disposing the report it replaces.
Imports Infragistics.Win
Imports Galtarix.Mailroom.Statistic
Imports CrystalDecisions.ReportSource
Imports Galtarix.OEM
Imports Galtarix.Shared
Imports System.ComponentModel
Imports Infragistics
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Public Class ctlReportRecoAccuracyPerDay
	Inherits System.Windows.Forms.UserControl
    Implements IRefresh
    Implements IReport

    Private Const m_eReportType As eReportType = eReportType.ReportH_RecoAccuracyPerDay
    Private m_bInitialized As Boolean = False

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
            ' True once the viewer holds a report; a call to SetupDatabase with Nothing clears it
            ' again.
            Return Not (CrystalReportViewer1.ReportSource Is Nothing)
        End Get
    End Property


#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
        CtlDateSelection1.DateFrom = Now
        CtlDateSelection1.DateTo = Now
	End Sub

#End Region
    Private m_oResMgr As New System.Resources.ResourceManager("StatViewer.ctlReportRecoAccuracyPerDay_lng", GetType(ctlReportRecoAccuracyPerDay).Module.Assembly)
    Private m_sAll As String = m_oResMgr.GetString("CBO_All")

    Private m_bOnInit As Boolean = False
    Private m_oConnection As OleDbConnection

	Public Sub SetupDatabase(ByVal oConnection As OleDbConnection) Implements IReport.SetupDatabase
		' While this flag is set, the combo selection handlers return early instead of rebuilding
		' the report.
		m_bOnInit = True
        m_oConnection = oConnection
		' Without a connection, the inputs are disabled and the viewer is emptied so no stale
		' report stays visible.
		If oConnection Is Nothing Then
			Me.lblHeader.Enabled = False
            CtlDateSelection1.Enabled = False
			Me.CrystalReportViewer1.ReportSource = Nothing
			Me.CrystalReportViewer1.RefreshReport()
			Exit Sub
		Else
			Me.lblHeader.Enabled = True
            CtlDateSelection1.Enabled = True
            DisplayReport()
		End If
		m_bOnInit = False
	End Sub

    Private Sub DisplayReport()
		Try
            Dim oReport As ReportDocument
            Dim sWhere As String = Nothing
            Dim sSQL As String = GetSQL(eReportType.ReportH_RecoAccuracyPerDay)

            If CtlDateSelection1.UseDateSelection Then
                Dim dtFrom As DateTime = CtlDateSelection1.DateFrom
                Dim dtTo As DateTime = CtlDateSelection1.DateTo
                Dim sFromDate As String = Galtarix.Mailroom.Statistic.StatisticDatabase.DateToInternalString(dtFrom)
                Dim sToDate As String = Galtarix.Mailroom.Statistic.StatisticDatabase.DateToInternalString(dtTo)
                'MSACCESS 
                If String.IsNullOrEmpty(m_oConnection.Database) Then
                    sWhere = " HAVING ([T_AvgDoc].[Date]>= #" + sFromDate + "# AND [T_AvgDoc].[Date]<= #" + sToDate + "#)"

                Else   'MSSQL
                    sWhere = String.Format(" HAVING ({0}.{1}>=CONVERT(DATETIME,'{2}',101) AND {0}.{1}<=CONVERT(DATETIME,'{3}',101))", "[T_AvgDoc]", "[Date]", sFromDate, sToDate)
                End If
            End If
            ' The template's {0} receives the clause. When date selection is off, sWhere is
            ' Nothing, which String.Format renders as empty, so the report has no date filter.
            sSQL = String.Format(sSQL, sWhere)
            ' A SetupReport failure is shown to the user and the current report stays in the
            ' viewer.
            Try
                oReport = SetupReport(m_oConnection, eReportType.ReportH_RecoAccuracyPerDay, sSQL)
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            If Not oReport Is Nothing Then
                ' The previous report is disposed before it is replaced. If SetupReport returns
                ' Nothing, the old report stays.
                If Me.CrystalReportViewer1.ReportSource IsNot Nothing Then CType(Me.CrystalReportViewer1.ReportSource, IDisposable).Dispose()
                Me.CrystalReportViewer1.ReportSource = oReport
            End If

		Catch ex As Exception
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub ctlReportRecoAccuracyPerDay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Colorize.RefreshUltraLabel(lblHeader)
	End Sub

	Private Sub ctlReportRecoAccuracyPerDay_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
		Colorize.RefreshUltraLabel(lblHeader)
	End Sub

	''' <summary>
	''' Re-renders the current report source only; the SQL is not rebuilt with new dates.
	''' </summary>
	Public Sub Refresh() Implements IRefresh.Refresh
		Me.CrystalReportViewer1.RefreshReport()
	End Sub

	''' <summary>
	''' Skipped while SetupDatabase is running, so the report is not built twice.
	''' </summary>
	Private Sub cboField_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		If m_bOnInit = True Then Exit Sub
		DisplayReport()
	End Sub

	Private Sub cboFieldState_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		If m_bOnInit = True Then Exit Sub
		DisplayReport()
	End Sub

	''' <summary>
	''' Rebuilds the report on every date change; m_bOnInit is not checked here.
	''' </summary>
	Private Sub CtlDateSelection1_DateChanged() Handles CtlDateSelection1.DateChanged
		Me.DisplayReport()
	End Sub

End Class
