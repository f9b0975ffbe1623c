-- Shop database: the tables and columns that the export jobs read and write.
CREATE TABLE PayType (TypeID INT PRIMARY KEY, DisplayName VARCHAR(100), IsSale TINYINT NOT NULL DEFAULT 1, IsVAT TINYINT NOT NULL DEFAULT 0, IsOtherReceipt TINYINT NOT NULL DEFAULT 0, IsAvailable TINYINT NOT NULL DEFAULT 1, Deleted TINYINT NOT NULL DEFAULT 0);
CREATE TABLE Export_AutoExportToCenterDBLog (DataType INT NOT NULL, ShopID INT NOT NULL, LastExportDateTime DATETIME);
CREATE TABLE ErrorDetail (ErrorDateTime DATETIME, ErrorDetail TEXT);
CREATE TABLE Property (YearSetting INT NOT NULL DEFAULT 1);
