''' <summary>
''' Shows an accuracy-by-batch report in a Crystal Reports viewer, optionally filtered to one field
''' name picked in a combo box. SetupDatabase has to be called first. It stores the connection,
''' fills the combo from T_ProjectField with the localized "all" entry on top, enables or disables
''' the controls and builds the first report. Later combo selections rebuild the report through
''' DisplayReport, which inserts a WHERE clause into the report-type SQL template and passes it to
''' modStatistics.SetupReport. The m_bOnInit flag keeps the combo's selection event from starting a
''' report build while setup is running.
''' </summary>
Public Class ctlReportAccuracyByBatch

    Inherits System.Windows.Forms.UserControl
    Implements modMain.IRefresh
    Implements modMain.IReport

#Region "Constants declarations"

    ' Report type
    Private Const m_eReportType As modStatistics.eReportType = modStatistics.eReportType.ReportA_AccuracyByBatch

#End Region

#Region "Member declarations"

    Private m_bInitialized As Boolean = False
    Dim m_oResMgr As New System.Resources.ResourceManager("StatViewer.ctlReportAccuracyByBatch_lng", GetType(ctlReportAccuracyByBatch).Module.Assembly)

    ''' <summary>
    ''' Localized label of the "all fields" combo entry; DisplayReport treats this text as "no
    ''' filter".
    ''' </summary>
    Dim m_sAll As String = m_oResMgr.GetString("CBO_All")
    ''' <summary>
    ''' Set during SetupDatabase so the SelectionChanged raised when InitCombo selects index 0 does
    ''' not trigger DisplayReport.
    ''' </summary>
    Private m_bOnInit As Boolean = False

    ' Current connection
    Private m_oConnection As OleDb.OleDbConnection

#End Region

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
            ' Any report source in the viewer counts as loaded; setup with no connection clears
            ' it.
            Return (Me.CrystalReportViewer1.ReportSource IsNot Nothing)
        End Get
    End Property

    Public Sub SetupDatabase(ByVal oConnection As OleDb.OleDbConnection) Implements modMain.IReport.SetupDatabase
        m_bOnInit = True
        m_oConnection = oConnection

        ' The combo is rebuilt before branching, so a missing connection simply leaves it empty.
        InitCombo(oConnection)
        If oConnection Is Nothing Then
            ' Disable controls
            lblHeader.Enabled = False
            Me.lblField.Enabled = False
            Me.cboField.Enabled = False

            Me.CrystalReportViewer1.ReportSource = Nothing
            Me.CrystalReportViewer1.RefreshReport()
            Exit Sub
        Else
            ' Enable controls
            Me.lblHeader.Enabled = True
            Me.lblField.Enabled = True
            Me.cboField.Enabled = True

            Call Me.DisplayReport()

        End If
        m_bOnInit = False
    End Sub

    Private Sub DisplayReport()
        ' Execute the SQL command on the selected database
        Dim sSQL As String
        Dim sField As String
        Dim sWhere As String

        Try
            ' The WHERE clause built below replaces the template's {0} format item.
            sSQL = modStatistics.GetSQL(m_eReportType)
            sField = Me.cboField.Text
            sWhere = ""

            ' Check if a search needs to be done
            sField = Galtarix.Mailroom.Statistic.StatisticDatabase.InternalStringParsed(sField)
            ' Empty text or the "all" label leaves sWhere empty, giving the unfiltered report.
            ' Single quotes are doubled: a field named O'Neil becomes FieldName = 'O''Neil'.
            If ((sField <> m_sAll) And Len(sField) > 0) Then
                sWhere = " WHERE V_REP_BatchAccuracyFieldCount.FieldName = '" & Replace(sField, "'", "''") & "'"
            End If

            ' Add the where filter
            sSQL = String.Format(sSQL, sWhere)

            Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument

            Try
                oReport = modStatistics.SetupReport(m_oConnection, m_eReportType, sSQL)
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            If Not oReport Is Nothing Then
                ' The previous report document is disposed before it is replaced, so each rebuild
                ' releases the old one. If SetupReport returns Nothing, the old report stays on
                ' screen.
                If Me.CrystalReportViewer1.ReportSource IsNot Nothing Then CType(Me.CrystalReportViewer1.ReportSource, IDisposable).Dispose()
                Me.CrystalReportViewer1.ReportSource = oReport
            End If

        Catch e As Exception
            MessageBox.Show(e.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    Private Sub ctlReportAccuracyByBatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Galtarix.[Shared].Colorize.RefreshUltraLabel(Me.lblHeader)
    End Sub

    Private Sub ctlReportAccuracyByBatch_SystemColorsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        Galtarix.[Shared].Colorize.RefreshUltraLabel(Me.lblHeader)
    End Sub

    Private Sub InitCombo(ByVal oConnection As OleDb.OleDbConnection)
        Me.cboField.Items.Clear()

        If oConnection IsNot Nothing Then
            Me.cboField.Items.Add(m_sAll)

            Dim oCommand As OleDb.OleDbCommand
            Dim oReader As OleDb.OleDbDataReader
            Dim sSql As String

            oCommand = New OleDb.OleDbCommand
            sSql = "SELECT [T_ProjectField].[FieldName] FROM [T_ProjectField];"
            oCommand.CommandText = sSql
            oCommand.Connection = oConnection

            ' ExecuteReader needs the shared connection to be open already. The reader is closed
            ' in Finally so the connection is free again for report queries.
            oReader = oCommand.ExecuteReader(CommandBehavior.Default)
            Try
                If oReader.HasRows Then
                    While oReader.Read
                        Me.cboField.Items.Add(oReader.GetString(0))
                    End While
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                oReader.Close()
            End Try

            ' Selects the "all" entry, so the first report built by SetupDatabase is unfiltered.
            Me.cboField.SelectedIndex = 0

        End If
    End Sub

    ''' <summary>
    ''' Re-renders the viewer's current report without rebuilding the SQL or the combo.
    ''' </summary>
    Public Shadows Sub Refresh() Implements modMain.IRefresh.Refresh
        Me.CrystalReportViewer1.RefreshReport()
    End Sub

    Private Sub cboField_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboField.SelectionChanged
        ' Ignores selection changes made by SetupDatabase itself, which builds its own report.
        If m_bOnInit Then
            Exit Sub
        End If

        Call Me.DisplayReport()
    End Sub

End Class
