-- Central database: the tables and columns that the export jobs write and the dashboard reads.
CREATE TABLE ExporttoCenterDB_Log (DataType INT NOT NULL, StartExportDateTime DATETIME, EndExportDateTime DATETIME, Remark TEXT, Success TINYINT NOT NULL);
CREATE TABLE MasterData_PaymentType (PayTypeID INT NOT NULL, PayTypeName VARCHAR(100), IsAvailable TINYINT, IsSale TINYINT, IsVAT TINYINT, IsStockOnly TINYINT, SyncDateTime DATETIME);
