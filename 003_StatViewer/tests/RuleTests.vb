Imports System.IO

''' <summary>
''' The rules the reports rest on: opening a statistics database, the month/year condition and the
''' server's date syntax.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub LoadingRefusesWhatIsNoStatisticsDatabase()
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "statdb-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() LoadStatDB(sFolder))
        Dim sNoDatabase As String = New Resources.ResourceManager("StatViewer.modStatistics_lng", GetType(modMain).Assembly).GetString("Error_NoDatabasePresent")
        Assert.Equal(String.Format(sNoDatabase, sFolder), ex.Message)

        ' A StatDB.mdb without the statistics tables.
        File.WriteAllText(Path.Combine(sFolder, "StatDB.mdb"), "")
        Assert.Contains("T_Batch", Assert.Throws(Of Exception)(Sub() LoadStatDB(sFolder)).Message)

        ' A server connection string whose catalog does not exist.
        Dim sConnectionString As String = "Provider=SQLOLEDB;Data Source=" & MakeStatDBFolder() & ";Initial Catalog=Missing"
        Assert.Contains(sConnectionString, Assert.Throws(Of Exception)(Sub() LoadStatDBSql(sConnectionString)).Message)
        ' No database stays loaded after a refused one.
        Assert.False(IsDBValid())
    End Sub

    <Fact>
    Public Sub MonthYearConditionTakesInBothBoundMonths()
        Using ctl As New ctlReportDocRecoTimeGrouped
            ctl.SetupDatabase(OpenStatDB())
            Dim oSelection As ctlMonthYearSelection = ctl.CtlMonthYearSelection1
            SelectMonth(oSelection, False, 3, 2026)
            Assert.Equal({"3 2026", "3 2026"}, Shown(ctl, "Month", "Year"))
            ' Any month of a later year than From's is taken in.
            SelectMonth(oSelection, True, 12, 2025)
            Assert.Equal({"3 2026", "3 2026"}, Shown(ctl, "Month", "Year"))
            oSelection.chkTo.Checked = False
            Assert.Equal({"3 2026", "3 2026", "4 2026"}, Shown(ctl, "Month", "Year"))
            oSelection.chkFrom.Checked = False
            SelectMonth(oSelection, True, 4, 2026)
            Assert.Equal({"4 2026"}, Shown(ctl, "Month", "Year"))
        End Using
    End Sub

    <Fact>
    Public Sub MonthYearDialogShowsTheStoredMonthAndKeepsItOnOK()
        Using oSelection As New ctlMonthYearSelection
            Dim sShown As String = Nothing
            Answer(Of dlgMonthYearSelection)(Sub(d) sShown = d.uneMonth.Text & "/" & d.uneYear.Text, Sub() oSelection.chkFrom.Checked = True)
            Assert.Equal(Now.Month & "/" & Now.Year, sShown)
            Assert.Equal({Now.Month, Now.Year}, {oSelection.FromMonth, oSelection.FromYear})
        End Using
    End Sub

    <Fact>
    Public Sub MonthYearSelectionUnchecksARefusedBound()
        ' A bound on the wrong side of the other is refused and its box unchecked, so only the other bound filters.
        Using oSelection As New ctlMonthYearSelection
            SelectMonth(oSelection, False, 3, 2026)
            AnswerMessage(Sub() SelectMonth(oSelection, True, 5, 2026))
            Assert.Equal(" WHERE (Y < 2026 OR (Y = 2026 AND M <= 3))", oSelection.GetCondition("M", "Y"))
            oSelection.chkTo.Checked = False
            SelectMonth(oSelection, True, 5, 2026)
            AnswerMessage(Sub() SelectMonth(oSelection, False, 4, 2026))
            Assert.Equal(" WHERE ((Y > 2026 OR (Y = 2026 AND M >= 5)))", oSelection.GetCondition("M", "Y"))
        End Using
    End Sub

    <Fact>
    Public Sub ServerDatabaseFiltersDatesInItsOwnSyntax()
        ' The folder reports take the Access syntax (#...#), a database with a catalog CONVERT(DATETIME, ..., 101).
        Dim oConnection As Object = OpenStatDB(True)
        Assert.Equal("StatDB", oConnection.Database)
        Using ctl As New ctlReportDocRecoTimePerDay
            ctl.SetupDatabase(oConnection)
            SelectDates(ctl.CtlDateSelection1, #4/1/2026#, #4/30/2026#)
            Assert.Equal({"2026-04-06 1 0.5"}, Shown(ctl, "Date", "AvgTimeOCR", "AvgTimeExtr"))
        End Using
        Using ctl As New ctlReportRecoAccuracyPerDay
            ctl.SetupDatabase(oConnection)
            SelectDates(ctl.CtlDateSelection1, #3/2/2026#, #3/2/2026#)
            Assert.Equal({"2026-03-02 50 25 25"}, Shown(ctl, "Date", "Correct", "Rejected", "Incorrect"))
        End Using
        Using ctl As New ctlReportFieldRecoAccuracyPerDay
            ctl.SetupDatabase(oConnection)
            SelectDates(ctl.CtlDateSelection1, #4/1/2026#, #4/30/2026#)
            Assert.Equal({"2026-04-06 Amount 100", "2026-04-06 Cust'No 100"}, Shown(ctl, "Date", "FieldName", "Correct"))
        End Using
    End Sub

End Class
