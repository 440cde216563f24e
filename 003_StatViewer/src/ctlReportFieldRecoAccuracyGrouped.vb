' Shows a Crystal report of grouped field recognition accuracy, filtered by a month/year range and
' optionally by one field name. SetupDatabase is the entry point: it stores the connection, fills
' the field combo from T_ProjectField, enables or disables the inputs and builds the first report.
' DisplayReport turns the range and the chosen field into a condition, formats it into the report
' SQL and gives the built document to the viewer. Changing the combo or the range rebuilds the
' report, and m_bOnInit keeps combo events from doing so during setup.
Option Strict On
Option Explicit On 

Imports System.Resources
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Galtarix.Shared
Imports Galtarix.OEM
Imports Galtarix.Mailroom.Statistic

Public Class ctlReportFieldRecoAccuracyGrouped
    Inherits System.Windows.Forms.UserControl
    Implements IRefresh, IReport

#Region "Member Vars"

    Private m_bInitialized As Boolean = False
    Private m_oResMgr As ResourceManager = New ResourceManager("StatViewer.ctlReportFieldRecoAccuracyGrouped_lng", GetType(ctlReportFieldRecoAccuracyGrouped).Module.Assembly)
    ''' <summary>
    ''' Localized text of the first combo entry; when it is selected, no field filter is added.
    ''' </summary>
    Private m_sAll As String = m_oResMgr.GetString("CBO_All")
    Private m_bOnInit As Boolean = False
    Private m_oConnection As OleDbConnection

    Private Const m_eReportType As eReportType = eReportType.ReportH_FieldRecoAccuracyGrouped

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
    End Sub

#End Region

#Region "IReport"

    Public Property Initialized() As Boolean _
    Implements IReport.Initialized
        Get
            Return m_bInitialized
        End Get
        Set(ByVal Value As Boolean)
            m_bInitialized = Value
        End Set
    End Property

    Public ReadOnly Property ReportLoaded() As Boolean _
    Implements IReport.ReportLoaded
        Get
            Return CrystalReportViewer1.ReportSource IsNot Nothing
        End Get
    End Property

    Public Sub SetupDatabase(ByVal oConnection As OleDbConnection) _
    Implements IReport.SetupDatabase
        ' Set before InitCombo so that refilling and selecting the combo does not start a report
        ' build; the single build comes from DisplayReport below.
        m_bOnInit = True
        m_oConnection = oConnection
        InitCombo(oConnection)

        ' Without a connection, all inputs are disabled and the viewer is emptied.
        If oConnection Is Nothing Then
            lblHeader.Enabled = False
            lblField.Enabled = False
            cboField.Enabled = False
            CtlMonthYearSelection1.Enabled = False
            CrystalReportViewer1.ReportSource = Nothing
            CrystalReportViewer1.RefreshReport()
        Else
            lblHeader.Enabled = True
            lblField.Enabled = True
            cboField.Enabled = True
            CtlMonthYearSelection1.Enabled = True
            DisplayReport()
            m_bOnInit = False
        End If
    End Sub

    Private Sub DisplayReport()
        Dim oReportDocument As ReportDocument
        Dim sSQL As String = Nothing
        Dim sCBOField As String
        Dim sCondition As String

        Try
            sSQL = GetSQL(eReportType.ReportH_FieldRecoAccuracyGrouped)
        Catch ex As Exception
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        sCBOField = cboField.Text
        sCBOField = StatisticDatabase.InternalStringParsed(sCBOField)
        ' The range condition and the field filter are joined here. For example, with an empty
        ' range condition and the field Zip'Code, the result is " WHERE [FieldName] = 'Zip''Code'
        ' ". With a non-empty range condition, " AND " is appended instead, followed by the same
        ' field test.
        sCondition = CtlMonthYearSelection1.GetCondition("[T_AvgFieldGrp].[Month]", "[T_AvgFieldGrp].[Year]")

        If sCBOField <> m_sAll And Len(sCBOField) > 0 Then
            If Len(sCondition) > 0 Then
                sCondition &= " AND "
            Else
                sCondition = " WHERE "
            End If

            ' Single quotes are doubled so the name stays inside the SQL string literal.
            sCondition &= "[FieldName] = '" & Replace(sCBOField, "'", "''") & "' "
        End If

        ' The condition fills any {0} placeholder in the SQL text returned by GetSQL.
        sSQL = String.Format(sSQL, sCondition)

        Try
            oReportDocument = SetupReport(m_oConnection, eReportType.ReportH_FieldRecoAccuracyGrouped, sSQL)
        Catch ex As Exception
            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If oReportDocument IsNot Nothing Then
            ' The previous document is disposed before it is replaced. If SetupReport returns
            ' Nothing, the old report stays on screen.
            If CrystalReportViewer1.ReportSource IsNot Nothing Then CType(CrystalReportViewer1.ReportSource, IDisposable).Dispose()
            CrystalReportViewer1.ReportSource = oReportDocument
        End If
    End Sub

#End Region

#Region "Form Handling"

    ' post: form variables are colorized
    Private Sub ctlReportFieldRecoAccuracyGrouped_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Colorize.RefreshUltraLabel(lblHeader)

        ' Both ends of the range start at the current month, so the first report covers one month.
        CtlMonthYearSelection1.ToYear = Now.Year
        CtlMonthYearSelection1.ToMonth = Now.Month
        CtlMonthYearSelection1.FromYear = Now.Year
        CtlMonthYearSelection1.FromMonth = Now.Month

        Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub ctlReportFieldRecoAccuracyGrouped_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub InitCombo(ByVal oConnection As OleDbConnection)
        Dim oCommand As OleDbCommand
        Dim oReader As OleDbDataReader
        Dim sSQL As String

        cboField.Items.Clear()

        If oConnection IsNot Nothing Then
            ' The "all" entry is always at index 0, ahead of the field names.
            cboField.Items.Add(m_sAll)

            oCommand = New OleDbCommand()
            sSQL = "SELECT [T_ProjectField].[FieldName] FROM [T_ProjectField];"
            oCommand.CommandText = sSQL
            oCommand.Connection = oConnection

            ' The reader is opened outside the Try, so a failure here is not caught in this
            ' method. Once it is open, the Finally closes it.
            oReader = oCommand.ExecuteReader(CommandBehavior.Default)
            ' A failure while reading is shown and leaves the names read so far in the list.
            Try
                If oReader.HasRows = True Then
                    Do While oReader.Read()
                        cboField.Items.Add(oReader.GetString(0))
                    Loop
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                oReader.Close()
            End Try
            ' Selecting index 0 defaults the filter to all fields.
            cboField.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Redraws the current report without rebuilding its SQL. Filter changes go through
    ''' DisplayReport instead.
    ''' </summary>
    Public Sub Refresh() Implements IRefresh.Refresh
        Me.CrystalReportViewer1.RefreshReport()
    End Sub

    Private Sub cboField_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectionChanged
        ' Skips rebuilding while SetupDatabase is refilling the combo.
        If m_bOnInit = True Then
            Exit Sub
        End If

        DisplayReport()
    End Sub


    ' POST: The report is redisplayed.
    Private Sub CtlMonthYearSelection1_MonthYearChanged() Handles CtlMonthYearSelection1.MonthYearChanged
        DisplayReport()
    End Sub

#End Region

End Class
