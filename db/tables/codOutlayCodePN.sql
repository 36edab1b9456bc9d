-- PN outlay codes (the same shape as codOutlayCode), one set per code version (codCodeVer, the ROC year).
CREATE TABLE codOutlayCodePN (
    codCodeVer int NOT NULL,
    oulOutlayCode varchar(20) NOT NULL,
    oulOutlayName nvarchar(100) NULL,
    oulLevel int NULL,
    oulLevelEnd int NULL,
    oulAccKind varchar(10) NULL,
    oulCodeKind varchar(10) NULL,
    oulCodeFinal char(1) NULL,
    oulMapMainCode varchar(20) NULL,
    oulMapPlanCode varchar(20) NULL,
    oulMapWorkCode varchar(20) NULL,
    oulCheckNo varchar(20) NULL,
    oulAliasNo varchar(20) NULL,
    oulAliasName nvarchar(100) NULL,
    oulCreateDate datetime NULL,
    oulStopFlag char(1) NULL,
    oulStopDate datetime NULL,
    oulChildCnt int NULL,
    oulAbateKind varchar(10) NULL,
    oulCategory varchar(10) NULL,
    CONSTRAINT PK_codOutlayCodePN PRIMARY KEY (codCodeVer, oulOutlayCode)
)
GO
