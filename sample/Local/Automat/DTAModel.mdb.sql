-- Model of the vending machine (GAutomat.GDTAConfigurator, in GLOCALPATH\Automat): the sale channel and point of
-- sale of the last import with the channel's stamp then, the point of sale's settings, the device configuration,
-- the catalogs with their enabled-for-sale flag. Empty until the first import.
CREATE TABLE SaleChannel (ShortName varchar(50), UserName varchar(50), [Password] varchar(50), BaseURL varchar(255),
  PointOfSaleName varchar(50), WorkingClient varchar(50), EncodeAtReader integer, ReadSerialNumberOnly integer,
  Deposit integer, Stamp varchar(50));
CREATE TABLE PointOfSaleConfig (Name varchar(50) PRIMARY KEY, [Value] varchar(255));
CREATE TABLE DeviceConfig (PrinterType integer, SerialPort integer, RotatePrint integer, Stack1 integer, Stack2 integer,
  KDModel integer, KDGateExt integer, ReadSerialNumberOnly integer);
CREATE TABLE Catalog (Id varchar(20) PRIMARY KEY, Name varchar(100), SaleEnabled integer);
