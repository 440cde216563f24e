Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Galtarix.Cascade.Project
Imports Xunit

''' <summary>
''' Drives the late-bound lookup dialog against a four-record customer file and checks what
''' ShowDialog hands back after its OK or its Cancel button is pressed.
''' </summary>
Public Class DBLookupFuzzyTests

    ' Calls ShowDialog as a script does, on an STA thread; a timer on that thread presses OK or Cancel
    ' on the open dialog.
    Private Shared Function ShowDialogAndPress(pressOk As Boolean) As String()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllLines(file, {"No;Name;City", "1;Anna Johnson;Berlin", "2;Peter Jansen;Hamburg",
                                     "3;Maria Johansson;Munich", "4;Karl Schmidt;Berlin"})
        Dim database As New CscDatabase()
        database.Load(file)
        IO.File.Delete(file)
        Dim result As String() = Nothing
        Dim failure As Exception = Nothing
        Dim thread As New Thread(
            Sub()
                Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
                ' The timer is stopped before the click, so a later tick cannot press a button on
                ' another form. Only the first open form is pressed.
                AddHandler timer.Tick, Sub()
                                           For Each form As Form In Application.OpenForms
                                               timer.Stop()
                                               CType(If(pressOk, form.AcceptButton, form.CancelButton), Button).PerformClick()
                                               Exit For
                                           Next
                                       End Sub
                Try
                    ' This Windows Forms timer ticks through this thread's message loop, which
                    ' keeps running while ShowDialog's modal dialog is open, so a tick can reach
                    ' the dialog.
                    timer.Start()
                    Dim lookup = CreateObject("DatabaseDialog.DBLookupFuzzy")
                    lookup.QueryEvalMode = CscQueryEvalMode.ALL_TOKENS
                    lookup.SearchImmediately = True
                    lookup.InitialQueryVals = New String() {"Johanson", "Munch"}
                    result = lookup.ShowDialog(database, 10)
                Catch ex As Exception
                    ' An exception here is kept and rethrown on the test's thread after Join, so
                    ' it fails the test rather than ending this thread unseen.
                    failure = ex
                Finally
                    timer.Dispose()
                End Try
            End Sub) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ' A dialog left open fails the test after 30 seconds instead of hanging it. IsBackground
        ' keeps that thread from holding the process open.
        Assert.True(thread.Join(30000), "the dialog did not close")
        If failure IsNot Nothing Then Throw failure
        Return result
    End Function

    <Fact>
    Public Sub ShowDialog_OK_ReturnsBestMatchingRecord()
        ' Both query values are misspelled. With all tokens evaluated, record 3 is expected as the
        ' nearest match, returned field by field in column order.
        Assert.Equal(New String() {"3", "Maria Johansson", "Munich"}, ShowDialogAndPress(True))
    End Sub

    <Fact>
    Public Sub ShowDialog_Cancel_ReturnsEmptyArray()
        ' Cancel must yield an empty array, not Nothing.
        Assert.Empty(ShowDialogAndPress(False))
    End Sub

End Class
