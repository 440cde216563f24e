Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Mono.Data.Sqlite

' The report controls share modStatistics' one open database, and WinForms dialogs answer on the test's thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes a StatDB.mdb from StatDB.sql with a few rows, opens it as the program does, and reads back
''' what a report's viewer shows.
''' </summary>
Friend Module TestDatabase

    ''' <summary>A new folder holding a StatDB.mdb made from the schema and the sample rows in stubs/StatViewer.Data.</summary>
    Friend Function MakeStatDBFolder(<CallerFilePath> Optional ByVal sHere As String = "") As String
        Dim sData As String = Path.Combine(Path.GetDirectoryName(sHere), "..", "..", "stubs", "StatViewer.Data")
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "statdb-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Using oConnection As New SqliteConnection("Data Source=" & Path.Combine(sFolder, "StatDB.mdb"))
            oConnection.Open()
            Using oCommand As New SqliteCommand(File.ReadAllText(Path.Combine(sData, "StatDB.sql")) & File.ReadAllText(Path.Combine(sData, "StatDB.sample.sql")), oConnection)
                oCommand.ExecuteNonQuery()
            End Using
        End Using
        Return sFolder
    End Function

    ''' <summary>
    ''' Loads a new database as frmMain does (a folder, or a server connection string naming it) and
    ''' returns the open OleDbConnection the report controls take.
    ''' </summary>
    Friend Function OpenStatDB(Optional ByVal bServer As Boolean = False) As Object
        Dim sFolder As String = MakeStatDBFolder()
        If bServer Then
            LoadStatDBSql("Provider=SQLOLEDB;Data Source=" & sFolder & ";Initial Catalog=StatDB")
        Else
            LoadStatDB(sFolder)
        End If
        ' The stand-in's OleDbConnection, by the type SetupDatabase takes (System.Data has one by the same name).
        Dim oConnection As Object = Activator.CreateInstance(GetType(IReport).GetMethod("SetupDatabase").GetParameters()(0).ParameterType, StatDB.ConnectionString)
        oConnection.Open()
        Return oConnection
    End Function

    ''' <summary>The rows a report's viewer shows, each as the given columns' values joined by blanks, sorted.</summary>
    Friend Function Shown(ByVal oReport As Control, ByVal ParamArray aColumns() As String) As String()
        Dim oGrid As DataGridView = oReport.Controls.Find("CrystalReportViewer1", True)(0).Controls.OfType(Of DataGridView)().Single()
        Return oGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", aColumns.Select(Function(c) Text(r.Cells(c).Value)))).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    Private Function Text(ByVal oValue As Object) As String
        If TypeOf oValue Is Double Then Return CDbl(oValue).ToString("0.##", CultureInfo.InvariantCulture)
        If TypeOf oValue Is Date Then Return CDate(oValue).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return Convert.ToString(oValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Runs oAct; the dialog of type T it opens gets oAnswer, then OK.</summary>
    Friend Sub Answer(Of T As Form)(ByVal oAnswer As Action(Of T), ByVal oAct As Action)
        Using oTimer As New Timer With {.Interval = 50}
            AddHandler oTimer.Tick,
                Sub()
                    Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                    If dlg Is Nothing OrElse Not dlg.Visible Then Return
                    oTimer.Stop()
                    oAnswer(dlg)
                    dlg.DialogResult = DialogResult.OK
                End Sub
            oTimer.Start()
            oAct()
        End Using
    End Sub

    ''' <summary>Runs oAct and answers OK to the message box it shows.</summary>
    Friend Sub AnswerMessage(ByVal oAct As Action)
        If m_IOEM Is Nothing Then m_IOEM = New Galtarix.OEM.OemInfo().InitStatisticalViewerResources(Path.GetTempPath())
        Using oTimer As New Timer With {.Interval = 50}
            AddHandler oTimer.Tick,
                Sub()
                    Dim oBox As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm")
                    If oBox Is Nothing Then Return
                    oTimer.Stop()
                    oBox.DialogResult = DialogResult.OK
                End Sub
            oTimer.Start()
            oAct()
        End Using
    End Sub

    ''' <summary>Checks a date selection's box and accepts the range in dlgDateSelection.</summary>
    Friend Sub SelectDates(ByVal oSelection As ctlDateSelection, ByVal dtFrom As Date, ByVal dtTo As Date)
        Answer(Of dlgDateSelection)(Sub(d)
                                        d.udtFrom.Value = dtFrom
                                        d.udtTo.Value = dtTo
                                    End Sub, Sub() oSelection.chkDate.Checked = True)
    End Sub

    ''' <summary>Checks a month/year selection's From or To box and accepts the month in dlgMonthYearSelection.</summary>
    Friend Sub SelectMonth(ByVal oSelection As ctlMonthYearSelection, ByVal bFrom As Boolean, ByVal nMonth As Integer, ByVal nYear As Integer)
        ' The dialog offers the five years around the stored one.
        If bFrom Then oSelection.FromYear = nYear Else oSelection.ToYear = nYear
        Dim oBox As CheckBox = If(bFrom, oSelection.chkFrom, oSelection.chkTo)
        Answer(Of dlgMonthYearSelection)(Sub(d)
                                             d.uneYear.Value = nYear
                                             d.uneMonth.Value = nMonth
                                         End Sub, Sub() oBox.Checked = True)
    End Sub

End Module
