Public Class dlgMonthYearSelection

#Region "Methods"


    Public Shared Sub GetMonthYearSelection(ByVal oParent As Form, ByRef nMonth As Integer, ByRef nYear As Integer, _
        ByVal nFirstYear As Integer, ByVal nLastYear As Integer, ByRef eDialogResult As System.Windows.Forms.DialogResult)

        m_nMonth = nMonth
        m_nYear = nYear
        m_nFirstYear = nFirstYear
        m_nLastYear = nLastYear
        Dim dlg As New dlgMonthYearSelection
        ' The help event is wired only for the modal call and unwired once ShowDialog returns, so
        ' pressing F1 or the help button reaches frmMain.ShowHelp.
        AddHandler dlg.ShowHelp, AddressOf frmMain.ShowHelp
        eDialogResult = dlg.ShowDialog(oParent)
        RemoveHandler dlg.ShowHelp, AddressOf frmMain.ShowHelp
        nMonth = m_nMonth
        nYear = m_nYear
        dlg.Dispose()
        dlg = Nothing

    End Sub

    Private Sub dlgMonthYearSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' While this flag is set, the ValueChanged handlers skip writing the shared fields, so
        ' filling the controls here cannot change the stored month and year.
        m_bOnInit = True
        ' The year range is set before the year text is assigned.
        uneYear.MinValue = m_nFirstYear
        uneYear.MaxValue = m_nLastYear

        uneMonth.Text = CStr(m_nMonth)
        uneYear.Text = CStr(m_nYear)

        m_bOnInit = False
    End Sub

#End Region

#Region "Class Declarations"

    Private Shared m_nMonth As Integer

    Private Shared m_nYear As Integer

    Private Shared m_nFirstYear As Integer

    Private Shared m_nLastYear As Integer

    Private m_bOnInit As Boolean = False

    Private Const HELP_CONTEXT_ID As Integer = 101

#End Region

#Region "Events"

    Public Event ShowHelp(ByVal topicId As Integer)

    Private Sub uneMonth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles uneMonth.ValueChanged
        If Not m_bOnInit Then
            ' Each change is stored at once, and GetMonthYearSelection copies it back whatever the
            ' dialog result.
            m_nMonth = CInt(uneMonth.Value)
        End If

    End Sub

    Private Sub uneYear_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles uneYear.ValueChanged
        If Not m_bOnInit Then
            m_nYear = CInt(uneYear.Value)
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        InternalShowHelp()
    End Sub

    Private Sub dlgMonthYearSelection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            InternalShowHelp()
        End If
    End Sub

#End Region

    Private Sub InternalShowHelp()
        ' Any subscriber receives topic 101. In this class, only GetMonthYearSelection subscribes.
        RaiseEvent ShowHelp(HELP_CONTEXT_ID)
    End Sub

End Class
