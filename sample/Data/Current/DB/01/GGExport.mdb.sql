-- Export database of company 01 (data source GGExport01): the export engine's definitions. Batch EXP1
-- (automatic, dates needed, last run 14.01.2025) runs export SALES: the sales (limit SALE: sale operations)
-- of the accounting (table SaleOperation of data source GAccount01) in the days asked, one line each (date,
-- ticket translated by TCK, amount), into Export\Sales<counter>.txt under GPath, counter N1. Batch MAN is
-- not run unattended.
CREATE TABLE TableExp (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), SourceTable varchar(50), DateColumn varchar(50), DataSource varchar(50));
CREATE TABLE ExportLine (ExportCode varchar(10) COLLATE NOCASE NOT NULL, Position integer NOT NULL, SourceColumn varchar(50), Width integer, Format varchar(20), TranslationCode varchar(10), PRIMARY KEY (ExportCode, Position));
CREATE TABLE ExportDef (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), FileName varchar(255), TableExpCode varchar(10), Separator varchar(5), LimitCode varchar(10), CounterCode varchar(10));
CREATE TABLE Translation (Code varchar(10) COLLATE NOCASE NOT NULL, SourceValue varchar(50) NOT NULL, TargetValue varchar(50), PRIMARY KEY (Code, SourceValue));
CREATE TABLE ExportLimit (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), ColumnName varchar(50), Value varchar(50));
CREATE TABLE NumCounter (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), Value integer NOT NULL DEFAULT 0);
CREATE TABLE ExportBatch (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), AllowAutomatic bit NOT NULL DEFAULT 0, NeedDates bit NOT NULL DEFAULT 0, LastRun datetime, Exports varchar(255));
INSERT INTO TableExp VALUES ('SALE', 'Sales', 'SaleOperation', 'OperationDate', 'GAccount01');
INSERT INTO ExportLine VALUES ('SALES', 1, 'OperationDate', 8, 'yyyyMMdd', NULL), ('SALES', 2, 'TicketCode', 6, NULL, 'TCK'), ('SALES', 3, 'Amount', 10, '0.00', NULL);
INSERT INTO ExportDef VALUES ('SALES', 'Sales', 'Export\Sales{counter}.txt', 'SALE', ';', 'SALE', 'N1');
INSERT INTO Translation VALUES ('TCK', 'DAY', 'D01'), ('TCK', 'WEEK', 'W01');
INSERT INTO ExportLimit VALUES ('SALE', 'Sale operations only', 'OperationType', '0');
INSERT INTO NumCounter VALUES ('N1', 'Sales files', 0);
INSERT INTO ExportBatch VALUES ('EXP1', 'Daily sales', 1, 1, '2025-01-14 00:00:00', 'SALES'), ('MAN', 'Sales on demand', 0, 0, NULL, 'SALES');
