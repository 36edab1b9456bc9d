-- Sub-sub-case lines; the sub-case header is found through ISNULL(acmNo1Prv, acmNo1).
CREATE TABLE actVisa2 (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL,
    acmNo2 smallint NOT NULL,
    acvNo int NOT NULL,
    acvNo1 smallint NOT NULL,
    acvNo2 smallint NOT NULL,
    acmNoPrv int NULL,
    acmNo1Prv smallint NULL,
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
    CONSTRAINT PK_actVisa2 PRIMARY KEY (acmYear, acmNo, acmNo1, acmNo2, acvNo, acvNo1, acvNo2)
)
GO
