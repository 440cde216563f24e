' Lets the user pick a From and To date in a modal dialog and returns them through the caller's
' ByRef arguments. GetDateSelection passes the caller's dates to the dialog through shared fields,
' because the instance is created inside it. Load copies those fields into the two pickers.
' Closing validates the pickers and writes the accepted values back to the fields. After
' ShowDialog returns, the fields are copied back out to the caller. The help button and F1 both
' open help topic CONTEXTID through frmMain.ShowHelp.
Imports System.ComponentModel

Public Class dlgDateSelection

#Region "Methods"


    ''' <summary>
    ''' The dates are copied back after ShowDialog returns whatever the dialog result, because
    ''' Closing has already updated the shared fields on every close.
    ''' </summary>
    Public Shared Sub GetDateSelection(ByVal oParent As Form, ByRef dtFrom As Date, ByRef dtTo As Date, ByRef eDialogResult As System.Windows.Forms.DialogResult)

        m_dtFrom = dtFrom
        m_dtTo = dtTo
        Dim dlg As New dlgDateSelection
        eDialogResult = dlg.ShowDialog(oParent)
        dtFrom = m_dtFrom
        dtTo = m_dtTo
        dlg.Dispose()
        dlg = Nothing

    End Sub
    Private Sub dlgDateSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_bOnInit = True
        ' 
        ' Ensure that dates are inside the acceptable range.
        '
        If m_dtFrom < udtFrom.MinDate Then
            udtFrom.Value = udtFrom.MinDate
        Else
            udtFrom.Value = m_dtFrom
        End If
        If m_dtTo < udtTo.MinDate Then
            udtTo.Value = udtTo.MinDate
        Else
            udtTo.Value = m_dtTo
        End If
        m_bOnInit = False
    End Sub

#End Region

#Region "Class Declarations"

    Private Shared m_dtFrom As Date

    Private Shared m_dtTo As Date

    Private Shared m_DialogResult As DialogResult

    Private m_bOnInit As Boolean = False

    Private Const CONTEXTID As Integer = 100

#End Region

    Private Sub InternalShowHelp()
        frmMain.ShowHelp(CONTEXTID)
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Me.InternalShowHelp()
    End Sub
    Private Sub dlgDateSelection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            Me.InternalShowHelp()
        End If
    End Sub

    ''' <summary>
    ''' UpdateFrom runs first, so UpdateTo compares against a From value that may already have been
    ''' reverted.
    ''' </summary>
    Private Sub dlgDateSelection_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        UpdateFrom()
        UpdateTo()
    End Sub
    Private Sub UpdateFrom()
        ' This ensures that if the user removes invalid text, a viable date will always be present.

        If CDate(udtFrom.Value) < udtFrom.MinDate Then
            udtFrom.Value = udtFrom.MinDate
        End If

        ' This ensures that the fromDate is never greater than the toDate
        If CDate(udtFrom.Value) > CDate(udtTo.Value) Then
            udtFrom.Value = m_dtFrom
            Exit Sub
        End If
        m_dtFrom = CDate(udtFrom.Value)

    End Sub
    Private Sub UpdateTo()
        ' This ensures that if the user removes invalid text, a viable date will still 
        ' remain.
        '
        If CDate(udtTo.Value) < udtTo.MinDate Then
            udtTo.Value = udtTo.MinDate
        End If
        ' A To value earlier than From is undone in the same way, keeping the last accepted To.
        If CDate(udtTo.Value) < CDate(udtFrom.Value) Then
            udtTo.Value = m_dtTo
            Exit Sub
        End If
        m_dtTo = CDate(udtTo.Value)

    End Sub

End Class
