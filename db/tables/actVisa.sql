CREATE TABLE actVisa (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acvNo int NOT NULL,
    acvPlanCode varchar(20) NULL,
    acvOutlayYear smallint NULL,
    acvOutlayCode varchar(20) NULL,
    acvBgtSourceCode varchar(10) NULL,
    acvAccKind varchar(10) NULL,
    acvBizCode varchar(10) NULL,
    acvBgtDepCode varchar(10) NULL,
    acvPlanCodePN varchar(20) NULL,
    acvOutlayCodePN varchar(20) NULL,
    acvMoney money NULL,
    CONSTRAINT PK_actVisa PRIMARY KEY (acmYear, acmNo, acvNo)
)
GO
