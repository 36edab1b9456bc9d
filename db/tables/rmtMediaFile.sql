-- A bank remittance media-file layout. rmfYearFormat: 0 not set (ROC 3-digit year), 1 ROC 2-digit,
-- 2 ROC 3-digit, 3 ROC 4-digit, 4 Western (MyEnumTools.EnumFun.YearFormat).
CREATE TABLE rmtMediaFile (
    rmfNo int NOT NULL,
    rmfFileName nvarchar(50) NULL,
    rmfFileExtension varchar(10) NULL,
    rmfYearFormat int NULL,
    mfnNo int NULL,
    CONSTRAINT PK_rmtMediaFile PRIMARY KEY (rmfNo)
)
GO
