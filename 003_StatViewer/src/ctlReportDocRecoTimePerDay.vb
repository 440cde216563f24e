' A user control that shows a document-recognition-time-per-day report for a chosen date range.
' SetupDatabase stores the OleDb connection and enables or disables the controls. It then calls
' DisplayReport, which builds the query, loads the report through SetupReport and hands it to the
' viewer. Each date change runs DisplayReport again, so SetupDatabase must have supplied a
' connection first.
Imports System.Resources
Imports System.Windows.Forms
Imports Galtarix.Mailroom.Statistic
Imports Galtarix.Shared

Public Class ctlReportDocRecoTimePerDay
    Implements IRefresh
    Implements IReport


    Dim m_bInitialized As Boolean = False

    Dim m_oResMgr As ResourceManager = New ResourceManager("StatViewer.ctlReportDocRecoTimePerDay_lng", GetType(ctlReportDocRecoTimePerDay).Module.Assembly)

    ''' <summary>
    ''' Field initializers run in declaration order, so m_oResMgr has to be declared above this line
    ''' for the lookup to work.
    ''' </summary>
    Dim m_sAll As String = m_oResMgr.GetString("CBO_All")

    ''' <summary>
    ''' Set only while SetupDatabase runs; the Nothing-connection path returns before resetting it
    ''' to False.
    ''' </summary>
    Private m_bOnInit As Boolean = False

    Private m_oConnection As System.Data.OleDb.OleDbConnection
    Const m_eReportType As eReportType = eReportType.ReportH_DocRecoTimePerDay

#Region " Public Properties "
    Public Property Initialized() As Boolean Implements IReport.Initialized
        Get
            Return m_bInitialized
        End Get
        Set(Value As Boolean)
            m_bInitialized = Value
        End Set
    End Property
    ''' <summary>
    ''' True once DisplayReport has put a report in the viewer; a Nothing connection in
    ''' SetupDatabase clears it back to False.
    ''' </summary>
    Public ReadOnly Property ReportLoaded() As Boolean Implements IReport.ReportLoaded
        Get
            Return (CrystalReportViewer1.ReportSource IsNot Nothing)
        End Get
    End Property
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        CtlDateSelection1.DateFrom = Now
        CtlDateSelection1.DateTo = Now

    End Sub

    '----------------SetupDatabase-------------
    Public Sub SetupDatabase(ByVal oConnection As System.Data.OleDb.OleDbConnection) Implements IReport.SetupDatabase
        m_bOnInit = True

        'Save connection string
        m_oConnection = oConnection

        ' With no connection the report is cleared and DisplayReport is skipped, because the date
        ' query needs m_oConnection.
        If oConnection Is Nothing Then
            lblHeader.Enabled = False
            CtlDateSelection1.Enabled = False
            CrystalReportViewer1.ReportSource = Nothing
            CrystalReportViewer1.RefreshReport()
            Return
        Else
            lblHeader.Enabled = True
            CtlDateSelection1.Enabled = True
        End If

        DisplayReport()

        m_bOnInit = False
    End Sub

    Private Sub DisplayReport()
        Try
            Dim sSQL As String = GetSQL(eReportType.ReportH_DocRecoTimePerDay)

            '''''''''''''''''''''''''''''''''''''''''''
            ' the date selection
            Dim sDateCriteria As String = ""

            If CtlDateSelection1.UseDateSelection Then
                Dim dtFrom As DateTime = CtlDateSelection1.DateFrom
                Dim dtTo As DateTime = CtlDateSelection1.DateTo
                'DateFormat of the Database and the DataAccess Component is different
                'Therefore we use here a different function to get the correct Date-Representation
                Dim sFrom As String = StatisticDatabase.DateToInternalString(dtFrom)
                Dim sTo As String = StatisticDatabase.DateToInternalString(dtTo)

                ' An empty Database name is taken as MS-Access, which needs #-delimited dates.
                ' Otherwise CONVERT style 101 (mm/dd/yyyy) is used. Both bounds are inclusive.
                If String.IsNullOrEmpty(m_oConnection.Database) = True Then
                    'MS-Access
                    sDateCriteria = " WHERE (" & "[T_AvgDoc]" & "." & "[Date]" & ">= #" & sFrom & "# AND " & _
                                     "[T_AvgDoc]" & "." & "[Date]" & "<= #" & sTo & "#)"
                Else
                    'MSDE
                    sDateCriteria = _
                    String.Format(" WHERE ({0}.{1}>=CONVERT(DATETIME,'{2}',101) AND {0}.{1}<=CONVERT(DATETIME,'{3}',101))", _
                                    "[T_AvgDoc]", "[Date]", sFrom, sTo)
                End If
            End If

            sSQL = String.Format(sSQL, sDateCriteria)

            Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
            ' If SetupReport fails, the error is shown and the viewer keeps its previous report.
            Try
                oReport = SetupReport(m_oConnection, eReportType.ReportH_DocRecoTimePerDay, sSQL)
            Catch e As Exception
                MessageBox.Show(e.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try

            If oReport IsNot Nothing Then
                ' The old report is disposed only when a new one replaces it.
                If CrystalReportViewer1.ReportSource IsNot Nothing Then CType(CrystalReportViewer1.ReportSource, IDisposable).Dispose()
                CrystalReportViewer1.ReportSource = oReport
            End If
        Catch e As Exception
            MessageBox.Show(e.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub ctlReportDocRecoTimePerDay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub ctlReportDocRecoTimePerDay_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        Colorize.RefreshUltraLabel(lblHeader)
    End Sub
#Region " IRefresh "
    ''' <summary>
    ''' Re-renders the current report source without rebuilding the SQL; new dates go through
    ''' DisplayReport instead.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        CrystalReportViewer1.RefreshReport()
    End Sub
#End Region

    ''' <summary>
    ''' Every date change rebuilds the query and reloads the whole report.
    ''' </summary>
    Private Sub CtlDateSelection1_DateChanged() Handles CtlDateSelection1.DateChanged
        DisplayReport()
    End Sub

End Class
