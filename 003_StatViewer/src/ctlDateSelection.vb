''' <summary>
''' Date range filter of the per-day reports, built like ctlMonthYearSelection: checking the box
''' opens dlgDateSelection, and DateChanged is raised after a range is accepted or the box is
''' unchecked. A cancelled dialog unchecks the box again and raises nothing.
''' </summary>
Public Class ctlDateSelection

    Public Event DateChanged()

    Private m_dtFrom As Date = Today
    Private m_dtTo As Date = Today
    Private m_bSkipEvents As Boolean = False

    Public Property DateFrom() As Date
        Get
            Return m_dtFrom
        End Get
        Set(ByVal Value As Date)
            m_dtFrom = Value
            txtFrom.Text = Value.ToShortDateString()
        End Set
    End Property

    Public Property DateTo() As Date
        Get
            Return m_dtTo
        End Get
        Set(ByVal Value As Date)
            m_dtTo = Value
            txtTo.Text = Value.ToShortDateString()
        End Set
    End Property

    Public ReadOnly Property UseDateSelection() As Boolean
        Get
            Return chkDate.Checked
        End Get
    End Property

    Private Sub chkDate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDate.CheckedChanged
        lblFrom.Enabled = chkDate.Checked
        txtFrom.Enabled = chkDate.Checked
        lblTo.Enabled = chkDate.Checked
        txtTo.Enabled = chkDate.Checked
        If m_bSkipEvents Then
            Exit Sub
        End If
        If chkDate.Checked Then
            Dim dtFrom As Date = m_dtFrom
            Dim dtTo As Date = m_dtTo
            Dim eResult As DialogResult
            dlgDateSelection.GetDateSelection(ParentForm, dtFrom, dtTo, eResult)
            If eResult = DialogResult.Cancel Then
                m_bSkipEvents = True
                chkDate.Checked = False
                m_bSkipEvents = False
                Exit Sub
            End If
            DateFrom = dtFrom
            DateTo = dtTo
        End If
        RaiseEvent DateChanged()
    End Sub

End Class
