' Shows a Crystal Reports view of per-day field recognition accuracy, filtered by a field name
' picked in a combo and by an optional date range. SetupDatabase is the entry point: it stores the
' connection, fills the combo from T_ProjectField, enables or disables the inputs and then calls
' DisplayReport. DisplayReport builds a WHERE clause from the current inputs, puts it into the SQL
' template from GetSQL and hands the result to SetupReport for the viewer. Changes to the combo or
' to the dates rebuild the report, and m_bOnInit keeps the combo from doing so while SetupDatabase
' is filling it.
#Region " Imports "

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Imports System.Data.OleDb
Imports Galtarix.Mailroom.Statistic.StatisticDatabase
Imports Galtarix.Shared

#End Region


''' <summary>
''' Field recognition accuracy per day
''' </summary>
''' <remarks>UserControl, implements IReport and IRefresh</remarks>
Public Class ctlReportFieldRecoAccuracyPerDay
    Inherits System.Windows.Forms.UserControl
    Implements IRefresh, IReport

#Region "Variables"


    ''' <summary>
    ''' Only read and written through the Initialized property; nothing in this control sets it.
    ''' </summary>
    Private m_bInitialized As Boolean = False
    Private m_oResMgr As System.Resources.ResourceManager
    ''' <summary>
    ''' Localized text of the first combo entry; when it is selected, DisplayReport adds no field
    ''' filter.
    ''' </summary>
    Private m_sAll As String
    ''' <summary>
    ''' True while SetupDatabase runs, so that setting SelectedIndex in InitCombo does not trigger a
    ''' report build before the controls are enabled.
    ''' </summary>
    Private m_bOnInit As Boolean = False

    ''' <summary>
    ''' Kept for DisplayReport, which also reads its Database name to choose between the Access and
    ''' SQL Server date syntax.
    ''' </summary>
    Private m_oConnection As OleDbConnection

    Private Const m_eReportType As eReportType = eReportType.ReportH_FieldRecoAccuracyPerDay

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initialize control
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_oResMgr = New System.Resources.ResourceManager("StatViewer.ctlReportFieldRecoAccuracyPerDay_lng", GetType(ctlReportFieldRecoAccuracyPerDay).Module.Assembly)
        m_sAll = m_oResMgr.GetString("CBO_All")

        ' The date control only exists after InitializeComponent, so the default dates must be set
        ' after it.
        Me.InitializeComponent()

        'Default the date range to today
        Me.CtlDateSelection1.DateFrom = Now
        Me.CtlDateSelection1.DateTo = Now

    End Sub

#End Region

#Region "ReportLevel Implementation"

    'Runtime properties

    ''' <summary>
    ''' Is the component correctly initialized?
    ''' </summary>
    ''' <value>True, if the report is correctly initialized</value>
    ''' <returns>True, if the report is correctly initialized</returns>
    Public Property Initialized() As Boolean Implements IReport.Initialized
        Get
            Return m_bInitialized
        End Get
        Set(ByVal Value As Boolean)
            m_bInitialized = Value
        End Set
    End Property

    ''' <summary>
    ''' Has report been loaded into ReportControl?
    ''' </summary>
    ''' <value>True, if report has been loaded into ReportControl</value>
    ''' <returns>True, if report has been loaded into ReportControl</returns>
    ReadOnly Property ReportLoaded() As Boolean Implements IReport.ReportLoaded
        Get
            ' The viewer's ReportSource is set to Nothing when SetupDatabase receives no
            ' connection, so this then reports False.
            Return Not Me.CrystalReportViewer1.ReportSource Is Nothing
        End Get
    End Property


    ''' <summary>
    ''' Setup the report and display it
    ''' </summary>
    ''' <param name="oConnection">Current data connection</param>
    Public Sub SetupDatabase(ByVal oConnection As System.Data.OleDb.OleDbConnection) Implements IReport.SetupDatabase

        m_bOnInit = True


        m_oConnection = oConnection

        ' Runs before the connection check; with Nothing it only clears the combo.
        InitCombo(oConnection)


        If oConnection Is Nothing Then
            Me.lblHeader.Enabled = False
            Me.lblField.Enabled = False
            Me.cboField.Enabled = False
            Me.CtlDateSelection1.Enabled = False
            Me.CrystalReportViewer1.ReportSource = Nothing
            Me.CrystalReportViewer1.RefreshReport()
            Exit Sub
        Else
            Me.lblHeader.Enabled = True
            Me.lblField.Enabled = True
            Me.cboField.Enabled = True
            Me.CtlDateSelection1.Enabled = True

            DisplayReport()
        End If

        m_bOnInit = False
    End Sub

    ''' <summary>
    ''' Builds the WHERE clause, or leaves it Nothing when there are no filters, and formats it into
    ''' the {0} placeholder of the template. String.Format writes Nothing as an empty string, so an
    ''' unfiltered query gets no WHERE at all.
    ''' </summary>
    Private Sub DisplayReport()
        Try
            Dim sSQL As String = GetSQL(eReportType.ReportH_FieldRecoAccuracyPerDay)

            Dim sArgument As String

            sArgument = Me.cboField.Text
            ' The selection is passed through InternalStringParsed before it is compared with
            ' m_sAll.
            sArgument = InternalStringParsed(sArgument)

            Dim strWhere As String

            strWhere = Nothing
            If sArgument <> m_sAll And Len(sArgument) > 0 Then

                ' Single quotes are doubled for the SQL literal, so O'Neil becomes 'O''Neil'.
                strWhere = " WHERE " & "[T_ProjectField].[FieldName] = '" & Replace(sArgument, "'", "''") & "'"
            End If

            ' The date condition joins an existing field filter with AND, or starts its own WHERE.
            ' Both bounds are inclusive.
            If Me.CtlDateSelection1.UseDateSelection Then
                If Len(strWhere) > 0 Then
                    strWhere = strWhere & " AND "
                Else
                    strWhere = " WHERE "
                End If

                Dim DateFrom As Date
                Dim DateTo As Date

                DateFrom = Me.CtlDateSelection1.DateFrom
                DateTo = Me.CtlDateSelection1.DateTo

                Dim strFrom As String
                Dim strTo As String

                strFrom = DateToInternalString(DateFrom)
                strTo = DateToInternalString(DateTo)

                ' An empty Database name is taken to mean Access, which uses #...# date literals.
                ' Otherwise CONVERT with style 101 reads the strings as mm/dd/yyyy.
                If String.IsNullOrEmpty(m_oConnection.Database) Then
                    ' MS Access
                    strWhere = strWhere & "([T_AvgField].[Date]>= #" & strFrom & "# AND " & _
                        "[T_AvgField].[Date]<= #" & strTo & "#)"
                Else
                    ' MS SQL Server
                    ' Date comparison between SQL table datetime column and date/time value given as a parameter can only be done if
                    ' the value is given in the explicit format. See IV-47085
                    strWhere = strWhere & String.Format("({0}.{1}>=CONVERT(DATETIME,'{2}',101) AND {0}.{1}<=CONVERT(DATETIME,'{3}',101))",
                        "[T_AvgField]", "[Date]", strFrom, strTo)
                End If

            End If

            sSQL = String.Format(sSQL, strWhere)


            Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument

            Try
                ' When this throws, the message is shown and the report already in the viewer
                ' stays.
                oReport = SetupReport(m_oConnection, eReportType.ReportH_FieldRecoAccuracyPerDay, sSQL)

            Catch ex As Exception

                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub

            End Try


            If Not oReport Is Nothing Then
                ' The previous ReportDocument is disposed only when a new one is ready to replace
                ' it.
                If Me.CrystalReportViewer1.ReportSource IsNot Nothing Then CType(Me.CrystalReportViewer1.ReportSource, IDisposable).Dispose()
                Me.CrystalReportViewer1.ReportSource = oReport
            End If

        Catch ex As Exception

            MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub ctlReportFieldRecoAccuracyPerDay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The header label is recolored on load and again whenever the system colors change.
        Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    Private Sub ctlReportFieldRecoAccuracyPerDay_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SystemColorsChanged
        Colorize.RefreshUltraLabel(lblHeader)
    End Sub

    ''' <summary>
    ''' Fills the combo with the "all" entry followed by every FieldName row, with duplicates kept
    ''' as they come.
    ''' </summary>
    Private Sub InitCombo(ByVal oConnection As OleDbConnection)

        'Clear the combo
        cboField.Items.Clear()

        If Not oConnection Is Nothing Then
            Me.cboField.Items.Add(Me.m_sAll)

            'Get the field names and add to combo
            Dim oCommand As OleDbCommand
            Dim oReader As OleDbDataReader

            oCommand = New System.Data.OleDb.OleDbCommand()

            Dim sSQL As String
            sSQL = "SELECT " & _
                        "[T_ProjectField].[FieldName]" & _
                          " FROM [T_ProjectField];"

            oCommand.CommandText = sSQL
            oCommand.Connection = oConnection

            ' An error while reading is shown, and the combo keeps the names read before it.
            oReader = oCommand.ExecuteReader(System.Data.CommandBehavior.Default)

            Try
                If oReader.HasRows Then

                    While oReader.Read()
                        cboField.Items.Add(oReader.GetString(0))
                    End While

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                oReader.Close()
            End Try

            ' Selecting the first entry raises SelectionChanged. During SetupDatabase, m_bOnInit
            ' stops that from rebuilding the report.
            cboField.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Refresh the report
    ''' </summary>
    Public Sub Refresh() Implements modMain.IRefresh.Refresh

        ' Only re-renders the current ReportSource; it does not rebuild the SQL from the combo or
        ' the dates.
        Me.CrystalReportViewer1.RefreshReport()

    End Sub

    Private Sub cboField_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectionChanged
        If Not m_bOnInit Then
            DisplayReport()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same m_bOnInit guard as the cboField handler.
    ''' </summary>
    Private Sub cboFieldState_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not m_bOnInit Then
            DisplayReport()
        End If
    End Sub

    ''' <summary>
    ''' Has no m_bOnInit check, so every date change rebuilds the report at once.
    ''' </summary>
    Private Sub CtlDateSelection1_DateChanged() Handles CtlDateSelection1.DateChanged
        DisplayReport()
    End Sub

#End Region
End Class
