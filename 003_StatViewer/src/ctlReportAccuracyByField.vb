' Shows a Crystal report of accuracy by field in a viewer and lets the user narrow it to one field
' name picked from a combo box. SetupDatabase keeps the connection and fills the combo from
' T_ProjectField. It then either blanks the viewer or builds the report, and later combo changes
' rebuild it through DisplayReport. The m_bOnInit flag is raised during setup so that the
' selection change caused by filling the combo does not build the report a second time.
#Region "Imports"
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports System.Data.OleDb
Imports Galtarix.Mailroom.Statistic
Imports Galtarix.Shared.Colorize
#End Region

Public Class ctlReportAccuracyByField
    Implements IRefresh, IReport

    Private Const m_eReportType As eReportType = modStatistics.eReportType.ReportH_AccuracyByField

    Dim m_bInitialized As Boolean = False
    Dim m_oResMgr As New Resources.ResourceManager("StatViewer.ctlReportAccuracyByField_lng", _
                                                                  GetType(ctlReportAccuracyByField).Module.Assembly)

    ''' <summary>
    ''' Localized label that is both the first combo entry and the marker meaning no field filter.
    ''' </summary>
    Dim m_sAll As String = m_oResMgr.GetString("CBO_All")
    Dim m_bOnInit As Boolean = False
    Dim m_oConnection As OleDbConnection

#Region "Contsructor/Destructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "IReport"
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
            Return Not CrystalReportViewer1.ReportSource Is Nothing
        End Get
    End Property

    Public Sub SetupDatabase(ByVal oConnection As System.Data.OleDb.OleDbConnection) Implements IReport.SetupDatabase

        ' Held up while the combo is refilled so cboField_SelectionChanged skips DisplayReport;
        ' with no connection it stays set, so selection changes do nothing until a connection is
        ' supplied.
        m_bOnInit = True
        m_oConnection = oConnection

        InitCombo(oConnection)

        If oConnection Is Nothing Then
            Me.lblHeader.Enabled = False
            Me.lblField.Enabled = False
            Me.cboField.Enabled = False

            ' Clearing the source and refreshing empties the viewer rather than leaving an earlier
            ' report on screen.
            CrystalReportViewer1.ReportSource = Nothing
            CrystalReportViewer1.RefreshReport()
        Else
            Me.lblHeader.Enabled = True
            Me.lblField.Enabled = True
            Me.cboField.Enabled = True

            DisplayReport()
            m_bOnInit = False
        End If
    End Sub

    Private Sub DisplayReport()
        Try
            Dim sSql As String = GetSQL(eReportType.ReportH_AccuracyByField)
            Dim sField As String = Me.cboField.Text
            sField = StatisticDatabase.InternalStringParsed(sField)
            Dim sHaving As String = Nothing
            ' A HAVING clause is added only for a real field name; the all entry or empty text
            ' leaves sHaving Nothing, which String.Format below inserts as an empty string.
            If (sField <> m_sAll) And Len(sField) > 0 Then
                ' Single quotes are doubled for the SQL literal, so a field named O'Brien becomes
                ' 'O''Brien'.
                sHaving = " HAVING [T_ProjectField].[FieldName] = '" + sField.Replace("'", "''") + "'"
            End If

            sSql = String.Format(sSql, sHaving) 'substitute with passed value before add to report

            Dim rptDoc As ReportDocument
            ' A SetupReport failure is shown and ends the method, leaving the previous report in
            ' the viewer.
            Try
                rptDoc = SetupReport(m_oConnection, eReportType.ReportH_AccuracyByField, sSql)
            Catch Ex As Exception
                MessageBox.Show(Ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

            If rptDoc Is Nothing = False Then
                ' The old report document is disposed before being replaced, so its resources are
                ' released rather than kept by the viewer.
                If Me.CrystalReportViewer1.ReportSource IsNot Nothing Then CType(Me.CrystalReportViewer1.ReportSource, IDisposable).Dispose()
                Me.CrystalReportViewer1.ReportSource = rptDoc
            End If

        Catch Ex As Exception
            MessageBox.Show(Ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Methods"

    Private Sub ctlReportAccuracyByField_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RefreshUltraLabel(Me.lblHeader)
    End Sub

    Private Sub ctlReportAccuracyByField_SystemColorsChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        RefreshUltraLabel(Me.lblHeader)
    End Sub

    Private Sub InitCombo(ByVal oConnection As System.Data.OleDb.OleDbConnection)
        cboField.Items.Clear()

        If oConnection Is Nothing = False Then


            ' The all entry goes in first so index 0, selected below, means no filter.
            cboField.Items.Add(m_sAll)

            Dim oCommand As New OleDbCommand
            Dim sSQL As String = "SELECT [T_ProjectField].[FieldName] FROM [T_ProjectField];"
            oCommand.CommandText = sSQL
            oCommand.Connection = oConnection
            ' Errors from opening the reader reach the caller; errors while reading are shown
            ' and leave a partial list.
            Dim oReader As OleDbDataReader = oCommand.ExecuteReader(CommandBehavior.Default)

            Try
                If oReader.HasRows Then
                    Do While oReader.Read()
                        cboField.Items.Add(oReader.GetString(0)) 'no parsing required for report
                    Loop
                End If
            Catch Ex As Exception
                MessageBox.Show(Ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                oReader.Close()
            End Try

            ' Selecting the all entry raises SelectionChanged, which m_bOnInit suppresses during
            ' setup; SetupDatabase then builds the report itself.
            cboField.SelectedIndex = 0
        End If
    End Sub

#End Region

#Region "IRefresh"
    ''' <summary>
    ''' Re-runs the report already assigned to the viewer without rebuilding its SQL from the combo.
    ''' </summary>
    Sub Refresh() Implements IRefresh.Refresh
        CrystalReportViewer1.RefreshReport()
    End Sub

    Private Sub cboField_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectionChanged

        If m_bOnInit = False Then
            DisplayReport()
        End If

    End Sub
#End Region

End Class
