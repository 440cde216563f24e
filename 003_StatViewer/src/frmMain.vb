''' <summary>
''' Main window: the report list on the left, the chosen report control on the right, and the
''' database commands in the menu. The window settings come from and go back to modMain.
''' </summary>
Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Topic id the F1 entry of the main window passes to ShowHelp.
    ''' </summary>
    Private Const HELP_CONTEXT_ID As Integer = 1

    Private WithEvents lstReports As New ListBox
    Private ReadOnly pnlReport As New Panel
    ''' <summary>
    ''' List position i shows m_aReports(i), so this order is the order of the report list. The
    ''' casts further down need every element to implement IReport, and RefreshReport additionally
    ''' needs IRefresh.
    ''' </summary>
    Private ReadOnly m_aReports As Control() = {New ctlReportAccuracyByBatch, New ctlReportAccuracyByGroup,
        New ctlReportAccuracyByField, New ctlReportFieldRecoAccuracyGrouped, New ctlReportFieldRecoAccuracyPerDay,
        New ctlReportDocRecoTimeGrouped, New ctlReportRecoAccuracyGrouped, New ctlReportDocRecoTimePerDay,
        New ctlReportRecoAccuracyPerDay, New ctlReportDocumentVolumeByGroup, New ctlReportRecoTimingByBatch}
    ''' <summary>
    ''' Nothing while no database is open; SetupShownReport then does nothing.
    ''' </summary>
    Private m_oConnection As OleDb.OleDbConnection

    Public Sub New()
        ' The title comes from m_IOEM, so that object has to exist before this form is built.
        Text = m_IOEM.MsgBoxTitle
        Dim oFile As New ToolStripMenuItem("&File")
        oFile.DropDownItems.Add("&Open database folder...", Nothing, AddressOf OpenFolder)
        oFile.DropDownItems.Add("&Connect with connection string...", Nothing, AddressOf OpenConnectionString)
        oFile.DropDownItems.Add("C&lose database", Nothing, AddressOf CloseDatabase)
        oFile.DropDownItems.Add("E&xit", Nothing, Sub() Close())
        Dim oView As New ToolStripMenuItem("&View")
        ' DropDownItems.Add returns a ToolStripItem, while ShortcutKeys belongs to
        ' ToolStripMenuItem, hence the cast.
        CType(oView.DropDownItems.Add("&Refresh", Nothing, AddressOf RefreshReport), ToolStripMenuItem).ShortcutKeys = Keys.F5
        Dim oHelp As New ToolStripMenuItem("&Help")
        CType(oHelp.DropDownItems.Add("&Help", Nothing, Sub() ShowHelp(HELP_CONTEXT_ID)), ToolStripMenuItem).ShortcutKeys = Keys.F1
        Dim oMenu As New MenuStrip
        oMenu.Items.AddRange({oFile, oView, oHelp})
        MainMenuStrip = oMenu

        lstReports.Dock = DockStyle.Left
        lstReports.Width = m_nExplorerbarWidth
        pnlReport.Dock = DockStyle.Fill
        For Each oReport As Control In m_aReports
            oReport.Dock = DockStyle.Fill
            oReport.Visible = False
            pnlReport.Controls.Add(oReport)
            ' Each report needs a child named lblHeader. Its caption becomes the list text, and
            ' StartTests compares the two.
            lstReports.Items.Add(oReport.Controls("lblHeader").Text)
        Next
        ' Docking runs from the last control added to the first: menu, list, splitter, report.
        Controls.AddRange({pnlReport, New Splitter With {.Dock = DockStyle.Left}, lstReports, oMenu})

        ' A stored width or height of 0 or less counts as unsaved and falls back to 1000 by 700.
        Size = New Size(If(m_nWidth > 0, m_nWidth, 1000), If(m_nHeight > 0, m_nHeight, 700))
        ' -1 in either coordinate means no saved position, so the default start position stays.
        If m_nXPos <> -1 AndAlso m_nYPos <> -1 Then
            StartPosition = FormStartPosition.Manual
            Location = New Point(m_nXPos, m_nYPos)
        End If
        ' Minimized is never applied, so the window cannot open minimized; FormClosing stores
        ' Minimized as Normal anyway.
        If m_eWindowState <> FormWindowState.Minimized Then WindowState = m_eWindowState
    End Sub

    ''' <summary>
    ''' The dialogs hand their Help button and F1 here.
    ''' </summary>
    Public Shared Sub ShowHelp(ByVal topicId As Integer)
        MessageBox.Show(String.Format("StatViewer help, topic {0}: choose a report on the left; open a statistics database with File.", topicId),
                        m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ResumeStartUp()
        ' Setting the index raises SelectedIndexChanged, which makes the first report visible.
        lstReports.SelectedIndex = 0
        ' Only a last folder whose StatDB.mdb still exists is reopened; a last connection string
        ' is not.
        If IO.File.Exists(IO.Path.Combine(m_LastDBPath, "StatDB.mdb")) Then
            OpenDatabase(Sub() LoadStatDB(m_LastDBPath))
        End If
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        g_ClosingApplication = True
        ' While maximized or minimized, Bounds is not the normal size, so RestoreBounds supplies
        ' the place the window returns to.
        Dim oBounds As Rectangle = If(WindowState = FormWindowState.Normal, Bounds, RestoreBounds)
        m_nXPos = oBounds.X
        m_nYPos = oBounds.Y
        m_nWidth = oBounds.Width
        m_nHeight = oBounds.Height
        m_eWindowState = If(WindowState = FormWindowState.Minimized, FormWindowState.Normal, WindowState)
        m_nExplorerbarWidth = lstReports.Width
        CloseConnection()
        UnloadStatDB()
    End Sub

    Private Sub lstReports_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstReports.SelectedIndexChanged
        ' The index is -1 when nothing is selected.
        If lstReports.SelectedIndex < 0 Then Return
        For Each oReport As Control In m_aReports
            ' All reports fill the same panel, so exactly one is made visible.
            oReport.Visible = oReport Is m_aReports(lstReports.SelectedIndex)
        Next
        SetupShownReport()
    End Sub

    ''' <summary>
    ''' A report gets the open database the first time it is shown after the database changed.
    ''' </summary>
    Private Sub SetupShownReport()
        If lstReports.SelectedIndex < 0 OrElse m_oConnection Is Nothing Then Return
        Dim oReport As IReport = CType(m_aReports(lstReports.SelectedIndex), IReport)
        ' Reports are set up lazily: OpenDatabase sets up only the shown one, others at their
        ' first selection. A failed setup leaves Initialized False, so the next selection tries
        ' again.
        If oReport.Initialized Then Return
        Try
            oReport.SetupDatabase(m_oConnection)
            oReport.Initialized = True
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub OpenFolder(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New FolderBrowserDialog
            dlg.SelectedPath = m_LastDBPath
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim sPath As String = dlg.SelectedPath
            ' The folder is remembered only when loading and connecting succeeded.
            If OpenDatabase(Sub() LoadStatDB(sPath)) Then m_LastDBPath = sPath
        End Using
    End Sub

    Private Sub OpenConnectionString(ByVal sender As Object, ByVal e As EventArgs)
        Dim sConnStr As String = InputBox("Connection string:", Text, m_LastSqlConnStr)
        ' InputBox returns an empty string on Cancel as well as for empty input.
        If sConnStr = "" Then Return
        If OpenDatabase(Sub() LoadStatDBSql(sConnStr)) Then m_LastSqlConnStr = sConnStr
    End Sub

    ''' <summary>
    ''' Loads a database, connects the reports to it and shows the chosen one again.
    ''' </summary>
    Private Function OpenDatabase(ByVal oLoad As Action) As Boolean
        Try
            ' oLoad runs first. If it throws, the previous connection stays open and the reports
            ' keep it. The new connection is built from StatDB.ConnectionString after the load.
            oLoad()
            CloseConnection()
            m_oConnection = New OleDb.OleDbConnection(StatDB.ConnectionString)
            m_oConnection.Open()
        Catch ex As Exception
            ShowError(ex)
            Return False
        End Try
        ' Every report is marked so that it binds to the new connection when it is next shown.
        For Each oReport As IReport In m_aReports
            oReport.Initialized = False
        Next
        SetupShownReport()
        Return True
    End Function

    Private Sub CloseDatabase(ByVal sender As Object, ByVal e As EventArgs)
        UnloadStatDB()
        CloseConnection()
        For Each oReport As IReport In m_aReports
            Try
                ' A report failing to unbind shows its error without stopping the others.
                oReport.SetupDatabase(Nothing)
            Catch ex As Exception
                ShowError(ex)
            End Try
            oReport.Initialized = False
        Next
    End Sub

    Private Sub CloseConnection()
        If m_oConnection IsNot Nothing Then m_oConnection.Close()
        ' Cleared so SetupShownReport skips setup until a database is opened again.
        m_oConnection = Nothing
    End Sub

    Private Sub RefreshReport(ByVal sender As Object, ByVal e As EventArgs)
        If lstReports.SelectedIndex >= 0 Then CType(m_aReports(lstReports.SelectedIndex), IRefresh).Refresh()
    End Sub

    Private Sub ShowError(ByVal ex As Exception)
        MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
