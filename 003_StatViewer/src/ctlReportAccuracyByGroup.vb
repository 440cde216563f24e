''' <summary>
''' Shows an accuracy-by-group Crystal report for an OLE DB connection, optionally filtered by one
''' project field picked in a combo box. SetupDatabase stores the connection and fills the combo
''' from T_ProjectField, with the "all" entry first. It then either enables the controls and builds
''' the report, or blanks the viewer when the connection is Nothing. DisplayReport turns the current
''' combo choice into a WHERE clause, formats it into the report's SQL and swaps the viewer's
''' source. m_bOnInit keeps the combo's selection handler from building a report while SetupDatabase
''' refills the list.
''' </summary>
Public Class ctlReportAccuracyByGroup
    Implements IRefresh
    Implements IReport

    Private m_bInitialized As Boolean = False
    Private m_oResMgr As System.Resources.ResourceManager = New System.Resources.ResourceManager("StatViewer.ctlReportAccuracyByGroup_lng", GetType(ctlReportAccuracyByGroup).Module.Assembly)
    ''' <summary>
    ''' Localized text of the first combo entry; choosing it means no field filter.
    ''' </summary>
    Private m_sAll As String = m_oResMgr.GetString("CBO_All")
    Private m_bOnInit As Boolean = False
    Private m_oConnection As OleDb.OleDbConnection
    Private Const m_eReportType As eReportType = eReportType.ReportA_AccuracyByGroup

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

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
            Return (CrystalReportViewer1.ReportSource IsNot Nothing)
        End Get
    End Property

    Public Sub SetupDatabase(ByVal oConnection As OleDb.OleDbConnection) Implements IReport.SetupDatabase
        ' Set before InitCombo because setting SelectedIndex there raises SelectionChanged, and
        ' the report should be built only by the explicit call below.
        m_bOnInit = True
        m_oConnection = oConnection
        InitCombo(oConnection)
        If oConnection Is Nothing Then
            lblHeader.Enabled = False
            lblField.Enabled = False
            cboField.Enabled = False
            ' Dropping the source and refreshing blanks the viewer when there is no database.
            CrystalReportViewer1.ReportSource = Nothing
            CrystalReportViewer1.RefreshReport()
            Exit Sub
        Else
            lblHeader.Enabled = True
            lblField.Enabled = True
            cboField.Enabled = True
            DisplayReport()
        End If
        m_bOnInit = False
    End Sub

    Private Sub DisplayReport()
        Dim sSQL As String
        Dim sSQLFormat As String
        Dim sFieldName As String

        Dim sWhere As String = Nothing

        Try
            sSQLFormat = GetSQL(m_eReportType)
            sFieldName = String.Empty
            ' With no selection, sFieldName stays empty and no filter is added.
            If cboField.SelectedIndex >= 0 AndAlso cboField.SelectedIndex < cboField.Items.Count Then
                sFieldName = cboField.Items(cboField.SelectedIndex).DisplayText
            End If
            sFieldName = Galtarix.Mailroom.Statistic.StatisticDatabase.InternalStringParsed(sFieldName)
            ' Quotes are doubled for the SQL literal, so a field named Zip'Code gives FieldName =
            ' 'Zip''Code'; for the "all" entry or an empty name sWhere stays Nothing, which
            ' String.Format inserts as an empty string.
            If sFieldName <> m_sAll And Len(sFieldName) > 0 Then
                sWhere = " WHERE V_REP_GroupAccuracyFieldCount.FieldName = '" + Replace(sFieldName, "'", "''") + "'"
            End If
            ' The WHERE clause lands wherever the report's format string places {0}.
            sSQL = String.Format(sSQLFormat, sWhere)

            Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
            Try
                oReport = SetupReport(m_oConnection, m_eReportType, sSQL)
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' On failure the previously shown report stays in the viewer.
                Exit Sub
            End Try
            ' The old source is disposed only when a new report exists, so a Nothing result keeps
            ' the current one displayed.
            If Not (oReport Is Nothing) AndAlso CrystalReportViewer1.ReportSource IsNot Nothing Then CType(CrystalReportViewer1.ReportSource, IDisposable).Dispose()
            If Not (oReport Is Nothing) Then CrystalReportViewer1.ReportSource = oReport

        Catch ex As Exception
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ctlReportAccuracyByGroup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Galtarix.Shared.Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub ctlReportAccuracyByGroup_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        Galtarix.Shared.Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub InitCombo(ByVal oConnection As OleDb.OleDbConnection)
        cboField.Items.Clear()
        If Not oConnection Is Nothing Then
            cboField.Items.Add(m_sAll)

            ' Select all fields.
            Dim oCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand
            Dim sSQL As String

            ' Each name is added after m_sAll, so index 0 is the "all" entry.
            sSQL = "SELECT [T_ProjectField].[FieldName] FROM [T_ProjectField];"
            oCommand.CommandText = sSQL
            oCommand.Connection = oConnection
            Dim oReader As OleDb.OleDbDataReader = oCommand.ExecuteReader(CommandBehavior.Default)

            Try
                ' Initialize the combobox.
                If (oReader.HasRows) Then
                    Do While oReader.Read
                        cboField.Items.Add(oReader.GetString(0))
                    Loop
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Closing the reader frees the connection for later commands. Read errors are
                ' shown and keep the names added so far.
                oReader.Close()
            End Try

            ' Selects the first item
            cboField.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Re-renders the current report source without rebuilding the SQL from the combo.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        CrystalReportViewer1.RefreshReport()
    End Sub

    ''' <summary>
    ''' User selections rebuild the report, except while SetupDatabase has m_bOnInit set.
    ''' </summary>
    Private Sub cboField_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectionChanged
        If Not m_bOnInit Then
            DisplayReport()
        End If
    End Sub
End Class
