Imports System.Drawing
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Starts the program twice through modMain.Main, checking the report list in the first run and
''' that the window's place and size survive into the second.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Runs modMain.Main as the program starts, on a thread of its own, and hands the main window
    ''' to oCheck once it is shown; oCheck closes it, and Main then saves the settings.
    ''' </summary>
    Private Shared Sub RunMain(ByVal oCheck As Action(Of Form))
        Dim oFailure As Exception = Nothing
        Dim oThread As New Thread(
            Sub()
                ' The timer is created on the STA thread before Main, so it ticks through the
                ' message loop Main runs.
                Dim oTimer As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler oTimer.Tick,
                    Sub()
                        For Each oForm As Form In Application.OpenForms
                            ' Waits for the visible main window; other open forms are passed over.
                            If TypeOf oForm Is frmMain AndAlso oForm.Visible Then
                                oTimer.Stop()
                                Try
                                    oCheck(oForm)
                                Catch ex As Exception
                                    oFailure = ex
                                End Try
                                ' The window is closed even after a failed check, so Main returns
                                ' and the thread ends. The failure is rethrown after Join.
                                oForm.Close()
                                Exit For
                            End If
                        Next
                    End Sub
                oTimer.Start()
                modMain.Main()
            End Sub)
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.Start()
        Assert.True(oThread.Join(60000), "the main window did not close")
        If oFailure IsNot Nothing Then Throw oFailure
    End Sub

    <Fact>
    Public Sub MainShowsTheReportListAndKeepsTheWindowPlace()
        ' Removes the stored settings under the current user so the first run starts from
        ' defaults. False means no error if they are absent.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Galtarix", False)

        RunMain(Sub(oForm)
                    Dim oList As ListBox = oForm.Controls.OfType(Of ListBox)().Single()
                    ' One item per element of m_aReports.
                    Assert.Equal(11, oList.Items.Count)
                    Assert.Equal(0, oList.SelectedIndex)
                    For i As Integer = 0 To oList.Items.Count - 1
                        oList.SelectedIndex = i
                        ' Single fails unless exactly one report in the panel is visible after
                        ' each selection.
                        Dim oShown As Control = oForm.Controls.OfType(Of Panel)().Single().Controls.Cast(Of Control)().Single(Function(c) c.Visible)
                        Assert.Equal(oList.Items(i), oShown.Controls("lblHeader").Text)
                    Next
                    ' Set in the first run and stored on closing; the second run expects them
                    ' back.
                    oForm.Location = New Point(40, 50)
                    oForm.Size = New Size(820, 610)
                End Sub)

        RunMain(Sub(oForm)
                    ' Holds because a saved position makes the form start at that location.
                    Assert.Equal(New Point(40, 50), oForm.Location)
                    Assert.Equal(New Size(820, 610), oForm.Size)
                End Sub)
    End Sub

End Class
