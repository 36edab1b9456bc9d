CREATE TABLE actMain (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmWordNum varchar(20) NULL,
    acmActKind char(1) NULL,
    acmMoney money NULL,
    acmBgtUnitNo varchar(10) NULL,
    acmWorkUnitNo varchar(10) NULL,
    acmKidNum varchar(10) NULL,
    acmProdLevelKind char(1) NULL,
    acmEtcPayment char(1) NULL,
    acmProdKind char(1) NULL,
    acmProdVisaKind char(1) NULL,
    acmCateGrpFlag char(1) NULL,
    acmAutoPrePayFlag char(1) NULL,
    acmProcessType char(1) NULL,
    acmPassFlag char(1) NULL,
    acmUnitPassFlag char(1) NULL,
    acmReadyFlag char(1) NULL,
    CONSTRAINT PK_actMain PRIMARY KEY (acmYear, acmNo)
)
GO
