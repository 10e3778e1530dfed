-- Admin database BrilaRix.mdb (data source BrilaRix): the administrator, the active season and the
-- seasons. S2025 is the opened (current, Status 2) and active season; its data lies in GCURRENTPATH.
-- Other seasons' data lies in Path\Code.
CREATE TABLE Config (Administrator varchar(10) COLLATE NOCASE, Password varchar(10) COLLATE NOCASE, ActiveSeason varchar(10) COLLATE NOCASE);
CREATE TABLE Season (Code varchar(10) COLLATE NOCASE NOT NULL PRIMARY KEY, Label varchar(50) COLLATE NOCASE, StartDate datetime, EndDate datetime,
  Path varchar(255) COLLATE NOCASE, Zipped bit NOT NULL DEFAULT 0, Status integer NOT NULL DEFAULT 3);
INSERT INTO Config (Administrator, Password, ActiveSeason) VALUES ('ADMIN', 'admin', 'S2025');
INSERT INTO Season (Code, Label, StartDate, EndDate, Path, Zipped, Status) VALUES
('S2025', 'Season 2025', '2025-11-01 00:00:00', '2026-04-30 23:59:59', '@INSTALL@/Data', 0, 2);
