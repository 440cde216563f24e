''' <summary>
''' Each report control on a database opened from a folder: the rows its viewer shows, with the values
''' computed from the sample rows, and the narrowing by its filter.
''' </summary>
Public Class ReportTests

    ''' <summary>Sets the report up, checks the rows shown, applies the filter and checks the rows again.</summary>
    Private Shared Sub Check(Of T As {Control, IReport})(ByVal ctl As T, ByVal aColumns() As String, ByVal aAll() As String,
                                                      Optional ByVal oFilter As Action(Of T) = Nothing, Optional ByVal aFiltered() As String = Nothing)
        ' Using disposes the control even when an assertion fails. Each call gets a freshly made
        ' database from OpenStatDB.
        Using ctl
            ctl.SetupDatabase(OpenStatDB())
            ' Shown sorts rows ordinally, so the expected arrays are written in that order, e.g.
            ' "B1 Amount" before "B1 Cust'No".
            Assert.Equal(aAll, Shown(ctl, aColumns))
            ' Without a filter the rows are checked only once, and aFiltered is ignored.
            If oFilter Is Nothing Then Return
            oFilter(ctl)
            Assert.Equal(aFiltered, Shown(ctl, aColumns))
        End Using
    End Sub

    <Fact>
    Public Sub AccuracyByBatchCountsResultsPerBatchAndField()
        ' Summed over both batches, Amount has 3 results: 2 correct and 1 incorrect.
        ' AccuracyByField turns these into 66.67, 0 and 33.33. Field index 2 keeps the Cust'No
        ' rows.
        Check(New ctlReportAccuracyByBatch, {"BatchName", "FieldName", "FieldCount", "Correct", "Rejected", "Incorrect"},
              {"B1 Amount 2 1 0 1", "B1 Cust'No 2 1 1 0", "B2 Amount 1 1 0 0", "B2 Cust'No 1 1 0 0"},
              Sub(c) c.cboField.SelectedIndex = 2, {"B1 Cust'No 2 1 1 0", "B2 Cust'No 1 1 0 0"})
    End Sub

    ''' <summary>
    ''' Per field, the counts add across groups, e.g. Amount North 2 correct plus South 1 incorrect
    ''' gives 3 results.
    ''' </summary>
    <Fact>
    Public Sub AccuracyByGroupCountsResultsPerGroupAndField()
        ' The field name holds a quote.
        Check(New ctlReportAccuracyByGroup, {"FieldName", "GroupValue", "Correct", "Rejected", "Incorrect", "FieldCount"},
              {"Amount North 2 0 0 2", "Amount South 0 0 1 1", "Cust'No North 1 1 0 2", "Cust'No South 1 0 0 1"},
              Sub(c) c.cboField.SelectedIndex = 2, {"Cust'No North 1 1 0 2", "Cust'No South 1 0 0 1"})
    End Sub

    <Fact>
    Public Sub AccuracyByFieldGivesPercentagesPerField()
        ' 2 of 3 correct is 66.67 once Text formats with at most two decimals. Cust'No's one
        ' rejected result gives 33.33. Field index 1 keeps Amount.
        Check(New ctlReportAccuracyByField, {"FieldName", "Correct", "Rejected", "Incorrect", "FieldCount", "BatchClassName"},
              {"Amount 66.67 0 33.33 3 Invoices", "Cust'No 66.67 33.33 0 3 Invoices"},
              Sub(c) c.cboField.SelectedIndex = 1, {"Amount 66.67 0 33.33 3 Invoices"})
    End Sub

    <Fact>
    Public Sub FieldRecoAccuracyGroupedGivesPercentagesPerMonthGroupAndField()
        ' The field name holds a quote; the field and the month narrow together.
        Check(New ctlReportFieldRecoAccuracyGrouped, {"Month", "Year", "GroupValue", "FieldName", "Correct", "Rejected", "Incorrect", "FieldCount"},
              {"3 2026 North Amount 100 0 0 1", "3 2026 North Cust'No 0 100 0 1", "3 2026 South Amount 0 0 100 1",
               "3 2026 South Cust'No 100 0 0 1", "4 2026 North Amount 100 0 0 1", "4 2026 North Cust'No 100 0 0 1"},
              Sub(c)
                  ' Field and month apply together, so only the one Cust'No row of the later month
                  ' remains.
                  c.cboField.SelectedIndex = 2
                  SelectMonth(c.CtlMonthYearSelection1, True, 4, 2026)
              End Sub, {"4 2026 North Cust'No 100 0 0 1"})
    End Sub

    <Fact>
    Public Sub FieldRecoAccuracyPerDayGivesPercentagesPerDayAndField()
        ' On the first day Amount has 2 results, 1 correct and 1 incorrect, giving 50, 0 and 50.
        Check(New ctlReportFieldRecoAccuracyPerDay, {"Date", "FieldName", "Correct", "Rejected", "Incorrect", "FieldCount"},
              {"2026-03-02 Amount 50 0 50 2", "2026-03-02 Cust'No 50 50 0 2", "2026-04-06 Amount 100 0 0 1", "2026-04-06 Cust'No 100 0 0 1"},
              Sub(c)
                  c.cboField.SelectedIndex = 1
                  ' The range covers only the first day's month, which combined with field index 1
                  ' leaves one row.
                  SelectDates(c.CtlDateSelection1, #3/1/2026#, #3/31/2026#)
              End Sub, {"2026-03-02 Amount 50 0 50 2"})
    End Sub

    <Fact>
    Public Sub DocRecoTimeGroupedGivesSecondsPerMonthAndGroup()
        ' Per-page and per-document seconds are averages within a group, e.g. North in the first
        ' month has 1 document of 2 pages.
        Check(New ctlReportDocRecoTimeGrouped, {"Month", "Year", "GroupValue", "TimeOCRPerPage", "TimeExtrPerDoc", "DocCount", "PageCount"},
              {"3 2026 North 1.5 1.5 1 2", "3 2026 South 2.5 2.5 1 2", "4 2026 North 1 0.5 1 1"},
              Sub(c) SelectMonth(c.CtlMonthYearSelection1, True, 4, 2026), {"4 2026 North 1 0.5 1 1"})
    End Sub

    <Fact>
    Public Sub RecoAccuracyGroupedGivesPercentagesPerMonthAndGroup()
        ' Each group has 2 field results in the first month. A To bound on that month keeps its
        ' two rows and drops the later one.
        Check(New ctlReportRecoAccuracyGrouped, {"Month", "Year", "GroupValue", "Correct", "Rejected", "Incorrect", "FieldCountTotal", "DocCount"},
              {"3 2026 North 50 50 0 2 1", "3 2026 South 50 0 50 2 1", "4 2026 North 100 0 0 2 1"},
              Sub(c) SelectMonth(c.CtlMonthYearSelection1, False, 3, 2026), {"3 2026 North 50 50 0 2 1", "3 2026 South 50 0 50 2 1"})
    End Sub

    <Fact>
    Public Sub DocRecoTimePerDayGivesSecondsPerDay()
        ' The first day joins North and South. OCR time is 1.5×2 + 2.5×2 = 8 seconds over 4 pages,
        ' giving 2 per page. Extraction time is 1.5 + 2.5 = 4 over 2 documents, giving 2 per
        ' document.
        Check(New ctlReportDocRecoTimePerDay, {"Date", "AvgTimeOCR", "AvgTimeExtr", "DocCount", "PageCount", "BatchClassName"},
              {"2026-03-02 2 2 2 4 Invoices", "2026-04-06 1 0.5 1 1 Invoices"},
              Sub(c) SelectDates(c.CtlDateSelection1, #4/1/2026#, #4/30/2026#), {"2026-04-06 1 0.5 1 1 Invoices"})
    End Sub

    ''' <summary>
    ''' The first day's 4 field results are 2 correct, 1 rejected and 1 incorrect, giving 50, 25 and
    ''' 25. These are the two groups of RecoAccuracyGrouped merged.
    ''' </summary>
    <Fact>
    Public Sub RecoAccuracyPerDayGivesPercentagesPerDay()
        ' Both ends of the range are taken in.
        Check(New ctlReportRecoAccuracyPerDay, {"Date", "Correct", "Rejected", "Incorrect", "TotalFieldCount", "DocCount", "PageCount"},
              {"2026-03-02 50 25 25 4 2 4", "2026-04-06 100 0 0 2 1 1"},
              Sub(c) SelectDates(c.CtlDateSelection1, #3/2/2026#, #3/2/2026#), {"2026-03-02 50 25 25 4 2 4"})
    End Sub

    <Fact>
    Public Sub DocumentVolumeByGroupCountsDocumentsAndPagesPerBatchAndGroup()
        ' No filter is applied, so only the unfiltered rows are checked.
        Check(New ctlReportDocumentVolumeByGroup, {"BatchName", "GroupValue", "DocumentCount", "PageCount", "BatchDate"},
              {"B1 North 1 2 2026-03-02", "B1 South 1 2 2026-03-02", "B2 North 1 1 2026-04-06"})
    End Sub

    <Fact>
    Public Sub RecoTimingByBatchGivesSecondsPerPageAndDocument()
        ' B1's 2 and 2 are the same totals as the first day in DocRecoTimePerDay, since B1 holds
        ' that day's two documents.
        Check(New ctlReportRecoTimingByBatch, {"BatchName", "DocumentCount", "TimeOCRPerPage", "TimeExtrPerDoc"}, {"B1 2 2 2", "B2 1 1 0.5"})
    End Sub

End Class
