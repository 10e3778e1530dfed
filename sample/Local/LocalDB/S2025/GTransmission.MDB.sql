-- This machine's transmission database of season S2025 (data source GTransmission): the shifts the central
-- site has received (AccountState), the state of each shift's transmission (SCTransmissionState) and of each
-- transmission (TransmissionState). The sample shift 01D120250115080000 has been received.
CREATE TABLE AccountState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL, PositionNumber smallint NOT NULL DEFAULT 0,
  AccountingDate datetime, PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SCTransmissionState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, Status smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, SCashState_InternalRef));
CREATE TABLE TransmissionState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, TransmissionDate datetime NOT NULL, Status smallint NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, TransmissionDate));
INSERT INTO AccountState VALUES ('01', '01D120250115080000', 1, '2025-01-15 00:00:00');
INSERT INTO SCTransmissionState VALUES ('01', '01D120250115080000', 4);
INSERT INTO TransmissionState VALUES ('01', '2025-01-15 18:00:00', 4);
