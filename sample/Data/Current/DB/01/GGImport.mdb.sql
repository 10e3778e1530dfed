-- Import database of company 01 (data source GGImport01): the import engine's definitions. Batch B1 runs
-- import TICKET: Import\Ticket.csv (under GPath, fields separated by ;: code, usage, label) into the table
-- Ticket of data source GData, the company code built by the builder.
CREATE TABLE ImportBatch (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), Imports varchar(255));
CREATE TABLE ImportDef (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), SourceFile varchar(255), Format varchar(5), Separator varchar(5), TargetTable varchar(50), DataSource varchar(50));
CREATE TABLE ImportLine (ImportCode varchar(10) COLLATE NOCASE NOT NULL, Field integer NOT NULL, TargetColumn varchar(50), Start integer, Length integer, Type varchar(10), TranslationCode varchar(10), PRIMARY KEY (ImportCode, Field));
CREATE TABLE Translation (Code varchar(10) COLLATE NOCASE NOT NULL, SourceValue varchar(50) NOT NULL, TargetValue varchar(50), PRIMARY KEY (Code, SourceValue));
CREATE TABLE Builder (ImportCode varchar(10) COLLATE NOCASE NOT NULL, TargetColumn varchar(50) NOT NULL, Pattern varchar(255), PRIMARY KEY (ImportCode, TargetColumn));
INSERT INTO ImportBatch VALUES ('B1', 'Tickets', 'TICKET');
INSERT INTO ImportDef VALUES ('TICKET', 'Ticket file', 'Import\Ticket.csv', 'CSV', ';', 'Ticket', 'GData');
INSERT INTO ImportLine VALUES ('TICKET', 1, 'Code', NULL, NULL, 'TEXT', NULL), ('TICKET', 2, 'Usage', NULL, NULL, 'INTEGER', NULL),
  ('TICKET', 3, 'Label', NULL, NULL, 'TEXT', NULL);
INSERT INTO Builder VALUES ('TICKET', 'CompanyCode', '01');
