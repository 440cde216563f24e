''' <summary>
''' Lets the user set optional From and To month/year bounds, each switched on by a checkbox, and
''' turns them into a SQL-style WHERE clause. Ticking a box opens a month/year dialog seeded with
''' the stored value. The choice is kept only if From stays no later than To; otherwise the box is
''' unticked again. MonthYearChanged is raised after an accepted choice or when a box is unticked by
''' the user, and m_bSkipEvents stops the handlers from reacting when the code unticks a box itself.
''' </summary>
Public Class ctlMonthYearSelection

    Public Event MonthYearChanged()

    ''' <summary>
    ''' All four bounds start at the current month and year, which the constructor shows in the text
    ''' boxes.
    ''' </summary>
    Private m_nFromMonth As Integer = Now.Month
    Private m_nFromYear As Integer = Now.Year
    Private m_nToMonth As Integer = Now.Month
    Private m_nToYear As Integer = Now.Year
    Private m_oResMgr As Resources.ResourceManager = New Resources.ResourceManager("StatViewer.ctlMonthYearSelection_lng", GetType(ctlMonthYearSelection).Module.Assembly)

    ''' <summary>
    ''' Set to True only around code that changes a checkbox, so the re-entered handler neither
    ''' reopens the dialog nor raises MonthYearChanged.
    ''' </summary>
    Private m_bSkipEvents As Boolean = False

    Public Property FromMonth() As Integer
        Get
            Return m_nFromMonth
        End Get
        Set(ByVal Value As Integer)
            m_nFromMonth = Value
        End Set
    End Property

    Public Property FromYear() As Integer
        Get
            Return m_nFromYear
        End Get
        Set(ByVal Value As Integer)
            m_nFromYear = Value
        End Set
    End Property

    ''' <summary>
    ''' Read live from the checkbox, so GetCondition and CheckMonthYear follow the box state and not
    ''' just the stored values.
    ''' </summary>
    Public ReadOnly Property UseFrom() As Boolean
        Get
            Return chkFrom.Checked
        End Get
    End Property

    Public Property ToMonth() As Integer
        Get
            Return m_nToMonth
        End Get
        Set(ByVal Value As Integer)
            m_nToMonth = Value
        End Set
    End Property

    Public Property ToYear() As Integer
        Get
            Return m_nToYear
        End Get
        Set(ByVal Value As Integer)
            m_nToYear = Value
        End Set
    End Property

    Public ReadOnly Property UseTo() As Boolean
        Get
            Return chkTo.Checked
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

        txtFrom.Text = GetTimeString(m_nFromMonth, m_nFromYear)
        txtTo.Text = GetTimeString(m_nToMonth, m_nToYear)

    End Sub

    ''' <summary>
    ''' With both bounds on, From 3/2020, To 6/2021 and fields "M" and "Y", this gives " WHERE ((Y
    ''' &gt; 2020 OR (Y = 2020 AND M &gt;= 3)) AND (Y &lt; 2021 OR (Y = 2021 AND M &lt;= 6)))". With
    ''' neither box ticked it returns an empty string. The leading space lets callers append it
    ''' straight to a query.
    ''' </summary>
    Public Function GetCondition(ByVal sMonthField As String, ByVal sYearField As String) As String
        Dim sCondition As String = ""

        If UseFrom Then
            sCondition = " WHERE ((" & sYearField & " > " & FromYear.ToString() & " OR (" & sYearField & " = " & FromYear.ToString() & " AND " & sMonthField & " >= " & FromMonth.ToString() & "))"
            If UseTo Then
                sCondition = sCondition & " AND (" & sYearField & " < " & ToYear.ToString() & " OR (" & sYearField & " = " & ToYear.ToString() & " AND " & sMonthField & " <= " & ToMonth.ToString() & "))"
            End If
            ' Closes the outer parenthesis opened at the start of the From clause, whether or not
            ' the To part was added.
            sCondition = sCondition & ")"
        ElseIf UseTo Then
            sCondition = " WHERE (" & sYearField & " < " & ToYear.ToString() & " OR (" & sYearField & " = " & ToYear.ToString() & " AND " & sMonthField & " <= " & ToMonth.ToString() & "))"
        End If

        Return sCondition
    End Function

    Private Sub chkFrom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFrom.CheckedChanged
        ' Done before the guard test, so even changes made by the code keep the label and text box
        ' in step with the box.
        lblFrom.Enabled = chkFrom.Checked
        txtFrom.Enabled = chkFrom.Checked
        If m_bSkipEvents Then
        Else
            If chkFrom.Checked Then
                Dim nMonth As Integer = m_nFromMonth
                Dim nYear As Integer = m_nFromYear
                Dim eResult As DialogResult
                ' Works on local copies of the values, so the fields change only after the order
                ' check passes. The dialog offers years from five before to five after the stored
                ' year.
                dlgMonthYearSelection.GetMonthYearSelection(ParentForm, _
                    nMonth, nYear, m_nFromYear - 5, m_nFromYear + 5, eResult)
                If eResult = DialogResult.Cancel Then
                    m_bSkipEvents = True
                    chkFrom.Checked = False
                    lblFrom.Enabled = chkFrom.Checked
                    txtFrom.Enabled = chkFrom.Checked
                    m_bSkipEvents = False
                Else
                    ' chkFrom is already checked here, so the order is tested only when To is also
                    ' in use. On rejection the box is unchecked again, as on Cancel, and the
                    ' previous From value is kept.
                    If CheckMonthYear(nMonth, nYear, m_nToMonth, m_nToYear) Then
                        m_nFromYear = nYear
                        m_nFromMonth = nMonth
                        txtFrom.Text = GetTimeString(nMonth, nYear)
                        ' Listeners are told only once the new bound has been stored and
                        ' displayed.
                        RaiseEvent MonthYearChanged()
                    Else
                        MessageBox.Show(m_oResMgr.GetString("Msg_Info_FromDateBeforeToDate"), m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        m_bSkipEvents = True
                        ' No explicit disabling is needed here, because the re-entered handler
                        ' disables the label and text box before it reaches the guard.
                        chkFrom.Checked = False
                        m_bSkipEvents = False
                    End If
                End If
            Else
                ' Unticking needs no dialog; listeners rebuild their condition without the From
                ' bound.
                RaiseEvent MonthYearChanged()
            End If
        End If
    End Sub

    Private Sub chkTo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTo.CheckedChanged
        lblTo.Enabled = chkTo.Checked
        txtTo.Enabled = chkTo.Checked
        If m_bSkipEvents Then
        Else
            If chkTo.Checked Then
                Dim nMonth As Integer = m_nToMonth
                Dim nYear As Integer = m_nToYear
                Dim eResult As DialogResult
                dlgMonthYearSelection.GetMonthYearSelection(ParentForm, _
                    nMonth, nYear, m_nToYear - 5, m_nToYear + 5, eResult)
                If eResult = DialogResult.Cancel Then
                    m_bSkipEvents = True
                    chkTo.Checked = False
                    lblTo.Enabled = chkTo.Checked
                    txtTo.Enabled = chkTo.Checked
                    m_bSkipEvents = False
                Else
                    ' chkTo is already ticked here, so the order is tested only when From is also
                    ' in use.
                    If CheckMonthYear(m_nFromMonth, m_nFromYear, nMonth, nYear) Then
                        m_nToYear = nYear
                        m_nToMonth = nMonth
                        txtTo.Text = GetTimeString(nMonth, nYear)
                        RaiseEvent MonthYearChanged()
                    Else
                        MessageBox.Show(m_oResMgr.GetString("Msg_Info_ToDateBeforeFromDate"), m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        m_bSkipEvents = True
                        chkTo.Checked = False
                        m_bSkipEvents = False
                    End If
                End If
            Else
                RaiseEvent MonthYearChanged()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever either bound is off. Example: From 5/2021 and To 3/2021 have the same
    ''' year, and 5 &gt; 3, so the result is False.
    ''' </summary>
    Private Function CheckMonthYear(ByVal nFromMonth As Integer, ByVal nFromYear As Integer, _
        ByVal nToMonth As Integer, ByVal nToYear As Integer) As Boolean
        If UseFrom Then
            If UseTo Then
                If nFromYear > nToYear Then
                    Return False
                ElseIf nFromYear < nToYear Then
                    Return True
                Else
                    If nFromMonth <= nToMonth Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    Private Shared Function GetTimeString(ByVal nMonth As Integer, ByVal nYear As Integer) As String
        ' Month 3 and year 2021 give "3/2021", with no zero padding.
        Return nMonth.ToString() + "/" + nYear.ToString()
    End Function

End Class
