-- Sub-case lines; the header is found through ISNULL(acmNoPrv, acmNo).
CREATE TABLE actVisa1 (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL,
    acvNo int NOT NULL,
    acvNo1 smallint NOT NULL,
    acmNoPrv int NULL,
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
    acvAdjustMoney money NULL,
    CONSTRAINT PK_actVisa1 PRIMARY KEY (acmYear, acmNo, acmNo1, acvNo, acvNo1)
)
GO
