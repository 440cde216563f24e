-- A few sample rows for a StatDB.mdb made from StatDB.sql (the StatViewer tests read them too):
-- batch B1 (2 Mar 2026) holds documents 1 (group North) and 2 (South), batch B2 (6 Apr 2026) document 3 (North).
INSERT INTO T_BatchClass VALUES (1, 'Invoices');
INSERT INTO T_Batch VALUES (1, 'B1', '2026-03-02 10:00:00', 1), (2, 'B2', '2026-04-06 11:00:00', 1);
INSERT INTO T_Doc VALUES (1, 1, 'North', 2, 3000, 1500), (2, 1, 'South', 2, 5000, 2500), (3, 2, 'North', 1, 1000, 500);
INSERT INTO T_ProjectField VALUES (1, 'Amount'), (2, 'Cust''No');
INSERT INTO T_DocField VALUES (1, 1, 'correct'), (1, 2, 'rejected'), (2, 1, 'incorrect'), (2, 2, 'correct'), (3, 1, 'correct'), (3, 2, 'correct');
INSERT INTO T_AvgDoc VALUES ('2026-03-02', 1, 2, 4, 2000, 2000, 2, 1, 1), ('2026-04-06', 1, 1, 1, 1000, 500, 2, 0, 0);
INSERT INTO T_AvgField VALUES ('2026-03-02', 1, 1, 2, 1, 0, 1), ('2026-03-02', 1, 2, 2, 1, 1, 0), ('2026-04-06', 1, 1, 1, 1, 0, 0), ('2026-04-06', 1, 2, 1, 1, 0, 0);
INSERT INTO T_AvgDocGrp VALUES ('North', 3, 2026, 1, 1, 2, 1500, 1500, 1, 1, 0), ('South', 3, 2026, 1, 1, 2, 2500, 2500, 1, 0, 1), ('North', 4, 2026, 1, 1, 1, 1000, 500, 2, 0, 0);
INSERT INTO T_AvgFieldGrp VALUES ('North', 3, 2026, 1, 1, 1, 1, 0, 0), ('North', 3, 2026, 1, 2, 1, 0, 1, 0), ('South', 3, 2026, 1, 1, 1, 0, 0, 1), ('South', 3, 2026, 1, 2, 1, 1, 0, 0), ('North', 4, 2026, 1, 1, 1, 1, 0, 0), ('North', 4, 2026, 1, 2, 1, 1, 0, 0);
