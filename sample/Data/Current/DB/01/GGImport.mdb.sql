-- Import database of company 01 (data source GGImport01): the import engine's definitions and the
-- table the sample import writes. Batch B1 runs import TARIFF: Import\Tariff.csv (under GPath, fields
-- separated by ;) into Tariff, its category translated by CAT, its label built from fields 1 and 2.
CREATE TABLE ImportBatch (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), Imports varchar(255));
CREATE TABLE ImportDef (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50), SourceFile varchar(255), Format varchar(5), Separator varchar(5), TargetTable varchar(50));
CREATE TABLE ImportLine (ImportCode varchar(10) COLLATE NOCASE NOT NULL, Field integer NOT NULL, TargetColumn varchar(50), Start integer, Length integer, Type varchar(10), TranslationCode varchar(10), PRIMARY KEY (ImportCode, Field));
CREATE TABLE Translation (Code varchar(10) COLLATE NOCASE NOT NULL, SourceValue varchar(50) NOT NULL, TargetValue varchar(50), PRIMARY KEY (Code, SourceValue));
CREATE TABLE Builder (ImportCode varchar(10) COLLATE NOCASE NOT NULL, TargetColumn varchar(50) NOT NULL, Pattern varchar(255), PRIMARY KEY (ImportCode, TargetColumn));
CREATE TABLE Tariff (TicketCode varchar(5), PriceGroupCode varchar(5), Price double, Category varchar(20), Label varchar(50));
INSERT INTO ImportBatch VALUES ('B1', 'Tariffs', 'TARIFF');
INSERT INTO ImportDef VALUES ('TARIFF', 'Tariff file', 'Import\Tariff.csv', 'CSV', ';', 'Tariff');
INSERT INTO ImportLine VALUES ('TARIFF', 1, 'TicketCode', NULL, NULL, 'TEXT', NULL), ('TARIFF', 2, 'PriceGroupCode', NULL, NULL, 'TEXT', NULL),
  ('TARIFF', 3, 'Price', NULL, NULL, 'NUMBER', NULL), ('TARIFF', 4, 'Category', NULL, NULL, 'TEXT', 'CAT');
INSERT INTO Translation VALUES ('CAT', 'A', 'Adult'), ('CAT', 'C', 'Child');
INSERT INTO Builder VALUES ('TARIFF', 'Label', '{1} {2}');
