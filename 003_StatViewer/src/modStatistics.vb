' Builds the SQL for each statistics report, finds and loads its Crystal report file, and binds
' queried data to it. It also holds the single statistics database the viewer works with.
' LoadStatDB or LoadStatDBSql opens that database and records its kind in m_iDbType, which the
' private NULL helpers read while GetSQL assembles query text, so GetSQL gives the right dialect
' only after a load. GetReportFileName is the one map from eReportType to a .rpt name, and
' GetXMLReportName, GetReportDataSetName and GetReportFile derive from it. SetupReport runs a
' query on an OLE DB connection and binds the result to the loaded report.
#Region "Imports/Option Directives"

Option Strict On
Option Explicit On 

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports Galtarix.Mailroom.Statistic

#End Region

Module modStatistics

#Region "Functions"

    ''' <summary>
    ''' Returns the proper SQL for the given report type
    ''' </summary>
    ''' <param name="ReportType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetSQL(ByVal ReportType As eReportType) As String

        ' Most cases leave {0} unfilled, and the caller must replace it before the query can run.
        ' The DocumentVolume and RecoTimingByBatch cases carry no placeholder. Values with no case
        ' fall through to the exception at the end.
        Select Case ReportType

            Case eReportType.ReportA_AccuracyByBatch
                ' The LEFT JOINs keep every batch and field row from the FieldCount view even when
                ' a batch has no correct, rejected or incorrect rows. Those missing counts come
                ' back NULL, and NullAwareAs turns them into 0. {0} sits after the joins and
                ' before ORDER BY, where a filter clause fits.
                Return "SELECT V_REP_BatchAccuracyFieldCount.BatchName, " & _
                       "V_REP_BatchAccuracyFieldCount.FieldName, " & _
                       NullAwareAs("V_REP_BatchAccuracyFieldCount", "FieldCount") & ", " & _
                       NullAwareAs("V_REP_BatchAccuracyFieldsCorrect", "Correct") & ", " & _
                       NullAwareAs("V_REP_BatchAccuracyFieldsRejected", "Rejected") & ", " & _
                       NullAwareAs("V_REP_BatchAccuracyFieldsIncorrect", "Incorrect") & _
                       " FROM ((V_REP_BatchAccuracyFieldCount LEFT JOIN V_REP_BatchAccuracyFieldsCorrect ON " & _
                       "(V_REP_BatchAccuracyFieldCount.FieldID =  V_REP_BatchAccuracyFieldsCorrect.FieldID) " & _
                       " AND (V_REP_BatchAccuracyFieldCount.BatchName = " & _
                       "V_REP_BatchAccuracyFieldsCorrect.BatchName)) LEFT JOIN V_REP_BatchAccuracyFieldsRejected " & _
                       "ON (V_REP_BatchAccuracyFieldCount.FieldID = V_REP_BatchAccuracyFieldsRejected.FieldID) " & _
                       " AND (V_REP_BatchAccuracyFieldCount.BatchName = V_REP_BatchAccuracyFieldsRejected.BatchName)) " & _
                       "LEFT JOIN V_REP_BatchAccuracyFieldsIncorrect " & _
                       "ON (V_REP_BatchAccuracyFieldCount.FieldID = V_REP_BatchAccuracyFieldsIncorrect.FieldID) " & _
                       " AND (V_REP_BatchAccuracyFieldCount.BatchName = V_REP_BatchAccuracyFieldsIncorrect.BatchName) " & _
                       "{0} " & _
                       "ORDER BY V_REP_BatchAccuracyFieldCount.BatchName;"

            Case eReportType.ReportA_AccuracyByGroup
                ' Same pattern keyed on GroupValue and FieldID, with the three outcome views
                ' joined in the opposite order. No ORDER BY follows {0}, so row order is left to
                ' the database.
                Return "SELECT V_REP_GroupAccuracyFieldCount.FieldName, " & _
                       "V_REP_GroupAccuracyFieldCount.GroupValue, " & _
                       NullAwareAs("V_REP_GroupAccuracyFieldsCorrect", "Correct") & ", " & _
                       NullAwareAs("V_REP_GroupAccuracyFieldsRejected", "Rejected") & ", " & _
                       NullAwareAs("V_REP_GroupAccuracyFieldsIncorrect", "Incorrect") & ", " & _
                       NullAwareAs("V_REP_GroupAccuracyFieldCount", "FieldCount") & _
                       " FROM ((V_REP_GroupAccuracyFieldCount LEFT JOIN V_REP_GroupAccuracyFieldsIncorrect " & _
                       "ON (V_REP_GroupAccuracyFieldCount.GroupValue = V_REP_GroupAccuracyFieldsIncorrect.GroupValue) " & _
                       "AND (V_REP_GroupAccuracyFieldCount.FieldID = V_REP_GroupAccuracyFieldsIncorrect.FieldID))  " & _
                       "LEFT JOIN V_REP_GroupAccuracyFieldsRejected " & _
                       "ON (V_REP_GroupAccuracyFieldCount.GroupValue = V_REP_GroupAccuracyFieldsRejected.GroupValue) " & _
                       "AND (V_REP_GroupAccuracyFieldCount.FieldID = V_REP_GroupAccuracyFieldsRejected.FieldID))  " & _
                       "LEFT JOIN V_REP_GroupAccuracyFieldsCorrect " & _
                       "ON (V_REP_GroupAccuracyFieldCount.GroupValue = V_REP_GroupAccuracyFieldsCorrect.GroupValue) " & _
                       "AND (V_REP_GroupAccuracyFieldCount.FieldID = V_REP_GroupAccuracyFieldsCorrect.FieldID) " & _
                       "{0};"

            Case eReportType.ReportA_DocumentVolumeByBatch
                ' The INNER JOIN drops batches that have no documents. Grouping by BatchID as well
                ' as name and date keeps two batches with equal name and date apart.
                Return "SELECT [T_Batch].[Name] AS BatchName, " & _
                       "[T_Batch].[DateProcessed] AS BatchDate, " & _
                       "COUNT(" & NullAware("[T_Doc]", "[ID]") & ") AS DocumentCount, " & _
                       "SUM(" & NullAware("[T_Doc]", "[PageCount]") & ") AS PageCount " & _
                       "FROM [T_Batch] " & _
                       "INNER JOIN [T_Doc] ON [T_Batch].[ID] = [T_Doc].[BatchID] " & _
                       "GROUP BY [T_Doc].[BatchID], [T_Batch].[DateProcessed], " & _
                       "[T_Batch].[Name];"
            Case eReportType.ReportA_DocumentVolumeByGroup
                ' Same as the batch volume query with GroupValue added to the output and to the
                ' grouping, giving one row per batch and group value.
                Return "SELECT [T_Batch].[Name] AS BatchName, " & _
                       "[T_Batch].[DateProcessed] AS BatchDate, " & _
                       "COUNT(" & NullAware("[T_Doc]", "[ID]") & ") AS DocumentCount, " & _
                       "SUM(" & NullAware("[T_Doc]", "[PageCount]") & ") AS PageCount," & _
                       "[T_Doc].[GroupValue] " & _
                       "FROM [T_Batch] " & _
                       "INNER JOIN [T_Doc] ON [T_Batch].[ID] = [T_Doc].[BatchID] " & _
                       "GROUP BY [T_Doc].[BatchID], [T_Batch].[DateProcessed], " & _
                       "[T_Batch].[Name], [T_Doc].[GroupValue];"

            Case eReportType.ReportA_RecoTimingByBatch
                ' Per batch, total OCR time is divided by total pages and total extraction time by
                ' document count, each then by 1000. For example, TimeOCR summing to 6000 over 3
                ' pages gives 6000 / 3 / 1000 = 2.
                Return "SELECT [T_Batch].[DateProcessed] AS BatchDate, " & _
                       "[T_Batch].[Name] AS BatchName, " & _
                       "COUNT(" & NullAware("[T_Doc]", "[ID]") & ") AS DocumentCount, " & _
                       "SUM(" & FloatAware("[T_Doc]", "[TimeOCR]") & ") / SUM([T_Doc].[PageCount]) / 1000 " & _
                       "AS TimeOCRPerPage, " & _
                       "SUM(" & FloatAware("[T_Doc]", "[TimeExtracted]") & ") / COUNT([T_Doc].[ID]) / 1000 " & _
                       "AS TimeExtrPerDoc  " & _
                       "FROM [T_Batch] " & _
                       "INNER JOIN [T_Doc] " & _
                       "ON [T_Batch].[ID] = [T_Doc].[BatchID] " & _
                       "GROUP BY [T_Batch].[DateProcessed], " & _
                       "[T_Batch].[Name];"

            Case eReportType.ReportH_AccuracyByField
                ' Percentages are summed outcome counts over summed FieldCount per field name and
                ' batch class: 45 correct of 50 fields gives 45 * 100 / 50 = 90. {0} follows GROUP
                ' BY, so substituted text there acts on grouped rows.
                Return "SELECT [T_ProjectField].[FieldName],  " & _
                       "SUM(" & FloatAware("[T_AvgField]", "[SumCorrect]") & ") * 100 /  " & _
                       "SUM([T_AvgField].[FieldCount]) AS Correct,  " & _
                       "SUM(" & FloatAware("[T_AvgField]", "[SumRejected]") & ") * 100 /  " & _
                       "SUM([T_AvgField].[FieldCount]) AS Rejected,  " & _
                       "SUM(" & FloatAware("[T_AvgField]", "[SumIncorrect]") & ") * 100/ " & _
                       "SUM([T_AvgField].[FieldCount]) AS Incorrect,  " & _
                       "SUM(" & NullAware("[T_AvgField]", "[FieldCount]") & ") AS FieldCount, " & _
                       "[T_BatchClass].[Name] AS BatchClassName " & _
                       "FROM [T_ProjectField] INNER JOIN ([T_BatchClass] INNER JOIN [T_AvgField] " & _
                       "ON [T_BatchClass].[ID] = [T_AvgField].[BatchClsID]) " & _
                       "ON [T_ProjectField].[ID] = [T_AvgField].[FieldID] " & _
                       "GROUP BY [T_ProjectField].[FieldName], [T_BatchClass].[Name] " & _
                       "{0};"

            Case eReportType.ReportH_DocRecoTimePerDay
                ' Reads pre-aggregated per-day rows without grouping. The average times are
                ' divided by 1000, and the counts default to 0 when NULL.
                Return "SELECT [T_AvgDoc].[Date], " & _
                       FloatAware("[T_AvgDoc]", "[AvgTimeOCR]") & "/1000 AS [AvgTimeOCR], " & _
                       FloatAware("[T_AvgDoc]", "[AvgTimeExtr]") & "/1000 AS [AvgTimeExtr], " & _
                       NullAwareAs("[T_AvgDoc]", "[DocCount]") & ", " & _
                       NullAwareAs("[T_AvgDoc]", "[PageCount]") & ", " & _
                       "[T_BatchClass].[Name] AS BatchClassName " & _
                       " FROM [T_AvgDoc] INNER JOIN [T_BatchClass] ON [T_BatchClass].[ID] = " & _
                       "[T_AvgDoc].[BatchClsID] " & _
                       "{0};"

            Case eReportType.ReportH_RecoAccuracyPerDay
                ' Each share is one outcome over the sum of all three, times 100: 30 correct, 5
                ' rejected and 15 incorrect give 30 * 100 / 50 = 60 correct. Joining T_AvgField on
                ' date and batch class lets SUM total the field counts. Because of that aggregate,
                ' every non-aggregated select expression, the three percentage formulas included,
                ' is repeated in GROUP BY.
                Return "SELECT T_AvgDoc.Date, T_AvgDoc.DocCount, T_AvgDoc.PageCount, " & _
                       FloatAware("[T_AvgDoc]", "[SumCorrect]") & "*100/([T_AvgDoc].[SumCorrect]+[T_AvgDoc].[SumRejected]+[T_AvgDoc].[SumIncorrect]) AS Correct, " & _
                       FloatAware("[T_AvgDoc]", "[SumRejected]") & "*100/([T_AvgDoc].[SumCorrect]+[T_AvgDoc].[SumRejected]+[T_AvgDoc].[SumIncorrect]) AS Rejected, " & _
                       FloatAware("[T_AvgDoc]", "[SumIncorrect]") & "*100/([T_AvgDoc].[SumCorrect]+[T_AvgDoc].[SumRejected]+[T_AvgDoc].[SumIncorrect]) AS Incorrect, " & _
                       "SUM(" & NullAware("[T_AvgField]", "[FieldCount]") & ") AS TotalFieldCount, " & _
                       "[T_BatchClass].[Name] AS BatchClassName  " & _
                       "FROM ([T_AvgDoc] INNER JOIN [T_BatchClass] ON [T_BatchClass].[ID] = [T_AvgDoc].[BatchClsID]) " & _
                       "INNER JOIN [T_AvgField] ON ([T_AvgDoc].[Date] = [T_AvgField].[Date]) AND ([T_AvgDoc].[BatchClsID] = [T_AvgField].[BatchClsID]) " & _
                       "GROUP BY [T_AvgDoc].[Date], [T_AvgDoc].[DocCount], [T_AvgDoc].[PageCount], [T_BatchClass].[Name], " & _
                       FloatAware("[T_AvgDoc]", "[SumCorrect]") & "*100/( [T_AvgDoc].[SumCorrect]+[T_AvgDoc].[SumRejected]+[T_AvgDoc].[SumIncorrect]), " & _
                       FloatAware("[T_AvgDoc]", "[SumRejected]") & "*100/([T_AvgDoc].[SumCorrect]+[T_AvgDoc].[SumRejected]+[T_AvgDoc].[SumIncorrect]), " & _
                       FloatAware("[T_AvgDoc]", "[SumIncorrect]") & "*100/([T_AvgDoc].[SumCorrect]+[T_AvgDoc].[SumRejected]+[T_AvgDoc].[SumIncorrect]) " & _
                       " {0};"

            Case eReportType.ReportH_FieldRecoAccuracyPerDay
                ' Per-row percentages of FieldCount with no grouping, so each date, field and
                ' batch class row stands on its own.
                Return "SELECT [T_AvgField].[Date], [T_ProjectField].FieldName, " & _
                       FloatAware("[T_AvgField]", "[SumCorrect]") & "*100/[T_AvgField].[FieldCount] AS Correct, " & _
                       FloatAware("[T_AvgField]", "[SumRejected]") & "*100/[T_AvgField].[FieldCount] AS Rejected, " & _
                       FloatAware("[T_AvgField]", "[SumIncorrect]") & "*100/[T_AvgField].[FieldCount] AS Incorrect, " & _
                       NullAware("[T_AvgField]", "[FieldCount]") & " AS FieldCount, " & _
                       "[T_BatchClass].[Name] AS BatchClassName  " & _
                       "FROM [T_BatchClass] INNER JOIN ([T_ProjectField] INNER JOIN [T_AvgField] " & _
                       "ON [T_ProjectField].[ID] = [T_AvgField].[FieldID]) " & _
                       "ON [T_BatchClass].[ID] = [T_AvgField].[BatchClsID] " & _
                       "{0};"

            Case eReportType.ReportH_DocRecoTimeGrouped
                ' No space precedes {0} here, so substituted text must begin with whitespace to
                ' stay apart from the BatchClsID column name.
                Return "SELECT [T_AvgDocGrp].GroupValue, " & _
                       FloatAware("[T_AvgDocGrp]", "[AvgTimeOCR]") & "/1000 AS TimeOCRPerPage, " & _
                       FloatAware("[T_AvgDocGrp]", "[AvgTimeExtr]") & "/1000 AS TimeExtrPerDoc, " & _
                       NullAwareAs("[T_AvgDocGrp]", "[DocCount]") & ", " & _
                       NullAwareAs("[T_AvgDocGrp]", "[PageCount]") & ", " & _
                       "[T_BatchClass].[Name]AS BatchClassName, " & _
                       "[T_AvgDocGrp].[Month], [T_AvgDocGrp].[Year] " & _
                       "FROM [T_AvgDocGrp] INNER JOIN [T_BatchClass] ON [T_BatchClass].[ID] = " & _
                       "[T_AvgDocGrp].[BatchClsID]" & _
                       "{0};"

            Case eReportType.ReportH_RecoAccuracyGrouped
                ' Uses the same share formula as the per-day accuracy query, read from the grouped
                ' table. FieldCountTotal adds the three NULL-defaulted sums, exposing the
                ' divisor's total as a column.
                Return "SELECT [T_AvgDocGrp].GroupValue, " & _
                       FloatAware("[T_AvgDocGrp]", "[SumCorrect]") & " *100/([T_AvgDocGrp].[SumCorrect]+[T_AvgDocGrp].[SumRejected]+[T_AvgDocGrp].[SumIncorrect]) As Correct, " & _
                       FloatAware("[T_AvgDocGrp]", "[SumRejected]") & " *100/([T_AvgDocGrp].[SumCorrect]+[T_AvgDocGrp].[SumRejected]+[T_AvgDocGrp].[SumIncorrect]) As Rejected, " & _
                       FloatAware("[T_AvgDocGrp]", "[SumIncorrect]") & "*100/([T_AvgDocGrp].[SumCorrect]+[T_AvgDocGrp].[SumRejected]+[T_AvgDocGrp].[SumIncorrect]) As Incorrect, " & _
                       NullAwareAs("[T_AvgDocGrp]", "[PageCount]") & ", " & _
                       NullAwareAs("[T_AvgDocGrp]", "[DocCount]") & ", " & _
                       "[T_AvgDocGrp].[Month], [T_AvgDocGrp].[Year], " & _
                       NullAware("[T_AvgDocGrp]", "[SumCorrect]") & "+" & _
                       NullAware("[T_AvgDocGrp]", "[SumRejected]") & "+" & _
                       NullAware("[T_AvgDocGrp]", "[SumIncorrect]") & " AS FieldCountTotal, " & _
                       "[T_BatchClass].[Name] AS BatchClassName  " & _
                       "FROM [T_AvgDocGrp] INNER JOIN [T_BatchClass] ON [T_BatchClass].[ID] = [T_AvgDocGrp].[BatchClsID] " & _
                       "{0};"

            Case eReportType.ReportH_FieldRecoAccuracyGrouped
                ' Grouped counterpart of the per-day field accuracy query, adding the Month and
                ' Year columns.
                Return "SELECT [T_AvgFieldGrp].[GroupValue],[T_ProjectField].[FieldName], " & _
                       FloatAware("[T_AvgFieldGrp]", "[SumCorrect]") & "*100/[T_AvgFieldGrp].[FieldCount] AS Correct, " & _
                       FloatAware("[T_AvgFieldGrp]", "[SumRejected]") & "*100/[T_AvgFieldGrp].[FieldCount] AS Rejected, " & _
                       FloatAware("[T_AvgFieldGrp]", "[SumIncorrect]") & "*100/[T_AvgFieldGrp].[FieldCount] AS Incorrect, " & _
                       NullAwareAs("[T_AvgFieldGrp]", "[FieldCount]") & ", " & _
                       "[T_AvgFieldGrp].[Month], [T_AvgFieldGrp].[Year], " & _
                       "[T_BatchClass].[Name] AS BatchClassName " & _
                       "FROM [T_BatchClass] INNER JOIN ([T_ProjectField] INNER JOIN [T_AvgFieldGrp] " & _
                       "ON [T_ProjectField].[ID] = [T_AvgFieldGrp].[FieldID]) " & _
                       "ON [T_BatchClass].[ID] = [T_AvgFieldGrp].[BatchClsID] " & _
                       "{0};"

        End Select

        ' Reached for eReportType values with no case above, such as ReportNothing and
        ' ReportA_Today.
        Throw New Exception("No SQL defined for : " & ReportType.ToString)
    End Function

    Friend Function GetXMLReportName(ByVal ReportType As eReportType) As String
        Dim sFileName As String = GetReportFileName(ReportType)
        If sFileName IsNot Nothing Then
            ' Swaps the last three characters, the rpt extension, for xml: AccuracyByBatch.rpt
            ' becomes AccuracyByBatch.xml.
            Return sFileName.Substring(0, sFileName.Length - 3) & "xml"
        End If
        Return Nothing
    End Function

    Friend Function GetReportFileName(ByVal ReportType As eReportType) As String

        ' Unmapped values throw instead of returning Nothing, so every function built on this one
        ' also raises an exception for them.
        Select Case ReportType

            Case eReportType.ReportA_AccuracyByBatch
                Return REPFILE_A_ACCURACY_BY_BATCH

            Case eReportType.ReportA_DocumentVolumeByBatch
                Return REPFILE_A_DOCUMENT_VOLUME_BY_BATCH

            Case eReportType.ReportA_RecoTimingByBatch
                Return REPFILE_A_RECO_TIMING_BY_BATCH

            Case eReportType.ReportA_AccuracyByGroup
                Return REPFILE_A_ACCURACY_BY_GROUP

            Case eReportType.ReportA_DocumentVolumeByGroup
                Return REPFILE_A_DOCUMENT_VOLUME_BY_GROUP

            Case eReportType.ReportH_AccuracyByField
                Return REPFILE_H_ACCURACY_BY_FIELD

            Case eReportType.ReportH_DocRecoTimeGrouped
                Return REPFILE_H_DOC_RECO_TIMING_GROUPED

            Case eReportType.ReportH_DocRecoTimePerDay
                Return REPFILE_H_DOC_RECO_TIMING_PER_DAY

            Case eReportType.ReportH_FieldRecoAccuracyGrouped
                Return REPFILE_H_FIELD_RECO_ACCURACY_GROUPED

            Case eReportType.ReportH_FieldRecoAccuracyPerDay
                Return REPFILE_H_FIELD_RECO_ACCURACY_PER_DAY

            Case eReportType.ReportH_RecoAccuracyGrouped
                Return REPFILE_H_RECO_ACCURACY_GROUPED

            Case eReportType.ReportH_RecoAccuracyPerDay
                Return REPFILE_H_RECO_ACCURACY_PER_DAY

            Case Else
                Throw New Exception("Report filename is missing in function GetReportFilename")
        End Select
    End Function

    Friend Function GetReportDataSetName(ByVal ReportType As eReportType) As String
        Dim repFile As String = GetReportFileName(ReportType)
        ' Drops the four-character .rpt suffix, giving AccuracyByBatch for AccuracyByBatch.rpt.
        ' SetupReport uses this as the DataSet name the report binds to.
        Return repFile.Substring(0, repFile.Length - 4)
    End Function

    ''' <summary>
    ''' Returns the current StatDB object
    ''' </summary>
    ''' <remarks>If the object is given, then it is completely initialized</remarks>
    Friend ReadOnly Property StatDB() As StatisticDatabase
        Get
            Return m_oStatDB
        End Get
    End Property

    ''' <summary>
    ''' Checks if a database is properly loaded.
    ''' </summary>
    ''' <returns>True, the database is loaded, otherwise false</returns>
    ''' <remarks></remarks>
    Friend Function IsDBValid() As Boolean
        ' Only checks that a database object is held. Both load routines leave it Nothing when
        ' Open fails, so a held object is one that opened.
        If m_oStatDB Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Loads a StatDB database
    ''' </summary>
    ''' <param name="sFolderPath">String containing the Path sFolderPath to the StatDB database</param>
    ''' <remarks>if the database file is not present, exceptions are thrown</remarks>
    Friend Sub LoadStatDB(ByVal sFolderPath As String)
        ' The file is always StatDB.mdb directly inside the given folder, joined with a backslash:
        ' C:\Stats becomes C:\Stats\StatDB.mdb.
        If System.IO.File.Exists(sFolderPath & "\StatDB.mdb") = False Then
            Throw New Exception(String.Format(m_oResMgr.GetString("Error_NoDatabasePresent"), sFolderPath))
        Else
            If Not m_oStatDB Is Nothing Then
                ' Asking again for the file already open keeps the open object and m_iDbType
                ' untouched. Only a different path closes it and opens the new file.
                If m_oStatDB.DBFilename <> sFolderPath & "\StatDB.mdb" Then
                    m_oStatDB.Close()
                    ' Kept only once opened, so a file that cannot be opened leaves none loaded.
                    m_oStatDB = Nothing
                    Dim oStatDB As New StatisticDatabase(StatisticDatabase.eDBType.MSAccess)
                    oStatDB.Open(sFolderPath & "\StatDB.mdb")
                    m_oStatDB = oStatDB
                    m_iDbType = StatisticDatabase.eDBType.MSAccess
                End If
            Else
                ' With no database held yet, the file is opened first, then stored and marked as
                ' MS Access, which switches the NULL helpers to IIF/ISNULL syntax.
                Dim oStatDB As New StatisticDatabase(StatisticDatabase.eDBType.MSAccess)
                oStatDB.Open(sFolderPath & "\StatDB.mdb")
                m_oStatDB = oStatDB
                m_iDbType = StatisticDatabase.eDBType.MSAccess
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any current database is closed first. If Open then throws, no database stays loaded.
    ''' </summary>
    Friend Sub LoadStatDBSql(ByVal sConnectionString As String)
        Try
            If (Not m_oStatDB Is Nothing) Then
                ' Closes even when the connection string matches the current one, so every call
                ' reopens.
                m_oStatDB.Close()
            End If

            m_oStatDB = New StatisticDatabase(StatisticDatabase.eDBType.OLEDB)
            m_oStatDB.Open(sConnectionString)
            ' Set only after Open returns. If Open throws, m_iDbType keeps whatever the previous
            ' load set, while m_oStatDB is cleared below.
            m_iDbType = StatisticDatabase.eDBType.OLEDB
        Catch ex As Exception
            m_oStatDB = Nothing
            ' Rethrown as a plain Exception carrying only the message text.
            Throw New Exception(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Unloads the current StatDB Database
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub UnloadStatDB()
        If Not m_oStatDB Is Nothing Then
            m_oStatDB.Close()
            m_oStatDB = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the correct Report document for the given report type
    ''' </summary>
    ''' <param name="ReportType">Enum value giving the requested report</param>
    ''' <returns>A ReportDocument object</returns>
    ''' <remarks></remarks>
    Friend Function GetReportFile(ByVal ReportType As eReportType) As ReportDocument
        Dim crReport As New ReportDocument
        ' Report files are looked up beside the running assembly. For an assembly in C:\App and a
        ' German culture, the first candidate is C:\App\Reports\de\AccuracyByBatch.rpt.
        Dim sFilePath As String = System.Reflection.Assembly.GetExecutingAssembly().Location

        'Now we have to cut off the Filename so that we have just the path left
        sFilePath = sFilePath.Substring(0, sFilePath.LastIndexOfAny({"\"c, "/"c}) + 1)
        Dim language As String = Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName

        'Append the path where we can find the Report files, cut off the .exe
        sFilePath = sFilePath & "Reports\" & language & "\" & GetReportFileName(ReportType)

        'Then try if a file exists, if not try in the old way
        If Not IO.File.Exists(sFilePath) Then
            ' If there is no language folder, removing the \de segment (language length plus one
            ' characters) leaves C:\App\Reports\AccuracyByBatch.rpt as the fallback.
            sFilePath = sFilePath.Remove(sFilePath.LastIndexOf("\" & language & "\"), language.Length + 1)
        End If

        'If we have a file to open then open it
        If System.IO.File.Exists(sFilePath) Then
            ' OpenReportByTempCopy makes the engine work from a temporary copy of the .rpt rather
            ' than from the file itself.
            crReport.Load(sFilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
            Return crReport
        Else
            ' Neither the language-specific nor the fallback file exists. The message names only
            ' the report file, not the folders tried.
            Throw New Exception(String.Format(m_oResMgr.GetString("Error_NoReportFileFound"), GetReportFileName(ReportType)))
        End If
    End Function

    ''' <summary>
    ''' A procedure that basically encapsulates report generation.
    ''' </summary>
    ''' <param name="oConnection">A valid OLEDB Connection object</param>
    ''' <param name="eReport">The kind of report we want to generate. It's one of the ENUM values
    ''' found above</param>
    ''' <returns>A ReportDocument object. If an error occures Nothing will be returned.</returns>
    ''' <remarks>Exceptions are caught, yet a messagebox will be displayed with the ExceptionText.</remarks>
    Public Function SetupReport(ByVal oConnection As OleDbConnection, ByVal eReport As eReportType, ByVal sSQL As String) As ReportDocument
        Dim sServer As String = ""
        Dim sPassword As String = ""

        If oConnection Is Nothing = True Then
            Return Nothing
        End If
        'Now decode the connection String
        Dim sConnectionString As String = oConnection.ConnectionString
        ' The connection string is split on semicolons and scanned for the server and password
        ' parts. A segment Data Source=C:\db\StatDB.mdb yields C:\db\StatDB.mdb. The password
        ' segment loses both its Database Password= and Jet OLEDB: prefixes, leaving only the
        ' value. With no such segments, both values stay empty. An empty connection string returns
        ' Nothing before any report is loaded.
        If Len(sConnectionString) > 0 Then
            Dim aStringSplit As String() = sConnectionString.Split(";"c)

            For I As Integer = aStringSplit.GetLowerBound(0) To aStringSplit.GetUpperBound(0)
                If aStringSplit(I).LastIndexOf("Data Source=") >= 0 Then
                    sServer = aStringSplit(I).Replace("Data Source=", "")
                    sServer = sServer.Replace("Jet OLEDB:", "")
                End If
                If aStringSplit(I).LastIndexOf("Database Password=") >= 0 Then
                    sPassword = aStringSplit(I).Replace("Database Password=", "")
                    sPassword = sPassword.Replace("Jet OLEDB:", "")
                End If
            Next


            ' Declared outside the Try so the handler can dispose a report that was loaded before
            ' a later step failed.
            Dim oReport As ReportDocument = Nothing
            Try
                oReport = GetReportFile(eReport)

                'Setup the Report
                Dim dataAdapter As OleDbDataAdapter = New OleDbDataAdapter()
                ' sSQL runs exactly as given and is never matched against eReport. The caller must
                ' pass GetSQL's query for the same report type, with its placeholder already
                ' filled.
                dataAdapter.SelectCommand = New OleDbCommand(sSQL, oConnection)

                'Create the Dataset to fill
                Dim dataSet As DataSet = New DataSet()
                dataAdapter.Fill(dataSet)

                ' The DataSet is named after the report file, for example AccuracyByBatch, before
                ' SetDataSource binds it.
                dataSet.DataSetName = GetReportDataSetName(eReport)

                oReport.SetDataSource(dataSet)
                ' Logon uses an empty user name and passes the parsed data source as both the
                ' server and the database name.
                oReport.SetDatabaseLogon("", sPassword, sServer, sServer)

                Return oReport
            Catch ex As Exception
                If oReport IsNot Nothing Then oReport.Dispose()
                ' Errors are shown to the user here and not propagated, so callers see only a
                ' Nothing return.
                MessageBox.Show(ex.Message, m_IOEM.MsgBoxTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Enum & Consts"

    ''' <summary>
    ''' Values 2 to 13 each have both a query in GetSQL and a file name in GetReportFileName. The
    ''' remaining two do not.
    ''' </summary>
    Friend Enum eReportType
        ReportNothing = 0

        ReportA_Today = 1
        ReportA_AccuracyByBatch = 2
        ReportA_AccuracyByGroup = 3
        ReportA_DocumentVolumeByBatch = 4
        ReportA_RecoTimingByBatch = 5
        ReportA_DocumentVolumeByGroup = 6

        ReportH_AccuracyByField = 7
        ReportH_DocRecoTimeGrouped = 8
        ReportH_DocRecoTimePerDay = 9
        ReportH_RecoAccuracyGrouped = 10
        ReportH_RecoAccuracyPerDay = 11
        ReportH_FieldRecoAccuracyGrouped = 12
        ReportH_FieldRecoAccuracyPerDay = 13

    End Enum

    ''' <summary>
    ''' Every name ends in .rpt, which GetXMLReportName and GetReportDataSetName rely on when they
    ''' cut three and four trailing characters.
    ''' </summary>
    Friend Const REPFILE_A_ACCURACY_BY_BATCH As String = "AccuracyByBatch.rpt"
    Friend Const REPFILE_A_ACCURACY_BY_GROUP As String = "AccuracyByGroup.rpt"
    Friend Const REPFILE_A_DOCUMENT_VOLUME_BY_BATCH As String = "DocumentVolumeByBatch.rpt"
    Friend Const REPFILE_A_DOCUMENT_VOLUME_BY_GROUP As String = "DocumentVolumeByGroup.rpt"
    Friend Const REPFILE_A_RECO_TIMING_BY_BATCH As String = "RecoTimingByBatch.rpt"

    Friend Const REPFILE_H_ACCURACY_BY_FIELD As String = "AccuracyByField.rpt"
    Friend Const REPFILE_H_DOC_RECO_TIMING_GROUPED As String = "DocRecoTimingGrouped.rpt"
    Friend Const REPFILE_H_DOC_RECO_TIMING_PER_DAY As String = "DocRecoTimingPerDay.rpt"
    Friend Const REPFILE_H_RECO_ACCURACY_GROUPED As String = "RecoAccuracyGrouped.rpt"
    Friend Const REPFILE_H_RECO_ACCURACY_PER_DAY As String = "RecoAccuracyPerDay.rpt"
    Friend Const REPFILE_H_FIELD_RECO_ACCURACY_GROUPED As String = "FieldRecoAccuracyGrouped.rpt"
    Friend Const REPFILE_H_FIELD_RECO_ACCURACY_PER_DAY As String = "FieldRecoAccuracyPerDay.rpt"
#End Region

#Region "Member variables"

    ''' <summary>
    ''' Localised message formats such as Error_NoDatabasePresent come from the
    ''' StatViewer.modStatistics_lng resources in the assembly that contains modMain.
    ''' </summary>
    Private m_oResMgr As Resources.ResourceManager = New Resources.ResourceManager("StatViewer.modStatistics_lng", GetType(modMain).Module.Assembly)
    Private m_oStatDB As StatisticDatabase
    ''' <summary>
    ''' Set by the last load that reached its assignment. Before any load it holds the enum's
    ''' default value, which the NULL helpers compare against MSAccess.
    ''' </summary>
    Private m_iDbType As StatisticDatabase.eDBType

#End Region

#Region "NULL helper functions"

    Private Function NullAware(ByVal tableName As String, ByVal fieldName As String) As String
        ' Access gets IIF(ISNULL(x), 0, x), because its ISNULL takes one argument. Other databases
        ' get ISNULL(x, 0). For [T_Doc] and [ID] that is IIF(ISNULL([T_Doc].[ID]), 0,
        ' [T_Doc].[ID]) or ISNULL([T_Doc].[ID], 0).
        If (m_iDbType = StatisticDatabase.eDBType.MSAccess) Then
            Return "IIF(ISNULL(" + tableName + "." + fieldName + "), 0, " + tableName + "." + fieldName + ")"
        End If
        Return "ISNULL(" + tableName + "." + fieldName + ", 0)"
    End Function

    Private Function NullAwareAs(ByVal tableName As String, ByVal fieldName As String) As String
        ' The alias is the field name exactly as passed, brackets included, so [DocCount] produces
        ' AS [DocCount].
        Return NullAware(tableName, fieldName) & " AS " & fieldName
    End Function

    Private Function FloatAware(ByVal tableName As String, ByVal fieldName As String) As String
        If (m_iDbType = StatisticDatabase.eDBType.MSAccess) Then
            Return NullAware(tableName, fieldName)
        End If
        ' Non-Access values are cast to FLOAT so that later division does not truncate: 1 * 100 /
        ' 3 gives 33 with integers but about 33.33 after the cast. Access gets only the NULL
        ' default.
        Return "CAST(" & NullAware(tableName, fieldName) & " AS FLOAT)"
    End Function

#End Region

End Module
