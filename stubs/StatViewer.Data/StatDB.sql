-- The statistics database (StatDB.mdb) in its plainest working form, as SQLite reads it through the
-- OLE DB stand-in. Dates are text 'yyyy-MM-dd' or 'yyyy-MM-dd HH:mm:ss'; times are milliseconds.
CREATE TABLE T_BatchClass (ID INTEGER PRIMARY KEY, Name TEXT);
CREATE TABLE T_Batch (ID INTEGER PRIMARY KEY, Name TEXT, DateProcessed DATETIME, BatchClsID INTEGER);
CREATE TABLE T_Doc (ID INTEGER PRIMARY KEY, BatchID INTEGER, GroupValue TEXT, PageCount INTEGER,
    TimeOCR DOUBLE, TimeExtracted DOUBLE);
CREATE TABLE T_ProjectField (ID INTEGER PRIMARY KEY, FieldName TEXT);
-- One row per field of a document with its result: Status is 'correct', 'rejected' or 'incorrect'.
CREATE TABLE T_DocField (DocID INTEGER, FieldID INTEGER, Status TEXT);
-- Per day, per month and group, per batch class.
CREATE TABLE T_AvgDoc ([Date] DATETIME, BatchClsID INTEGER, DocCount INTEGER, PageCount INTEGER,
    AvgTimeOCR DOUBLE, AvgTimeExtr DOUBLE, SumCorrect DOUBLE, SumRejected DOUBLE, SumIncorrect DOUBLE);
CREATE TABLE T_AvgField ([Date] DATETIME, BatchClsID INTEGER, FieldID INTEGER, FieldCount INTEGER,
    SumCorrect DOUBLE, SumRejected DOUBLE, SumIncorrect DOUBLE);
CREATE TABLE T_AvgDocGrp (GroupValue TEXT, [Month] INTEGER, [Year] INTEGER, BatchClsID INTEGER,
    DocCount INTEGER, PageCount INTEGER, AvgTimeOCR DOUBLE, AvgTimeExtr DOUBLE,
    SumCorrect DOUBLE, SumRejected DOUBLE, SumIncorrect DOUBLE);
CREATE TABLE T_AvgFieldGrp (GroupValue TEXT, [Month] INTEGER, [Year] INTEGER, BatchClsID INTEGER,
    FieldID INTEGER, FieldCount INTEGER, SumCorrect DOUBLE, SumRejected DOUBLE, SumIncorrect DOUBLE);

CREATE VIEW V_DocField AS SELECT T_Batch.Name AS BatchName, T_Doc.GroupValue, T_DocField.FieldID,
    T_ProjectField.FieldName, T_DocField.Status FROM T_DocField
    INNER JOIN T_Doc ON T_Doc.ID = T_DocField.DocID INNER JOIN T_Batch ON T_Batch.ID = T_Doc.BatchID
    INNER JOIN T_ProjectField ON T_ProjectField.ID = T_DocField.FieldID;
CREATE VIEW V_REP_BatchAccuracyFieldCount AS SELECT BatchName, FieldID, FieldName, COUNT(*) AS FieldCount
    FROM V_DocField GROUP BY BatchName, FieldID, FieldName;
CREATE VIEW V_REP_BatchAccuracyFieldsCorrect AS SELECT BatchName, FieldID, COUNT(*) AS Correct
    FROM V_DocField WHERE Status = 'correct' GROUP BY BatchName, FieldID;
CREATE VIEW V_REP_BatchAccuracyFieldsRejected AS SELECT BatchName, FieldID, COUNT(*) AS Rejected
    FROM V_DocField WHERE Status = 'rejected' GROUP BY BatchName, FieldID;
CREATE VIEW V_REP_BatchAccuracyFieldsIncorrect AS SELECT BatchName, FieldID, COUNT(*) AS Incorrect
    FROM V_DocField WHERE Status = 'incorrect' GROUP BY BatchName, FieldID;
CREATE VIEW V_REP_GroupAccuracyFieldCount AS SELECT GroupValue, FieldID, FieldName, COUNT(*) AS FieldCount
    FROM V_DocField GROUP BY GroupValue, FieldID, FieldName;
CREATE VIEW V_REP_GroupAccuracyFieldsCorrect AS SELECT GroupValue, FieldID, COUNT(*) AS Correct
    FROM V_DocField WHERE Status = 'correct' GROUP BY GroupValue, FieldID;
CREATE VIEW V_REP_GroupAccuracyFieldsRejected AS SELECT GroupValue, FieldID, COUNT(*) AS Rejected
    FROM V_DocField WHERE Status = 'rejected' GROUP BY GroupValue, FieldID;
CREATE VIEW V_REP_GroupAccuracyFieldsIncorrect AS SELECT GroupValue, FieldID, COUNT(*) AS Incorrect
    FROM V_DocField WHERE Status = 'incorrect' GROUP BY GroupValue, FieldID;
