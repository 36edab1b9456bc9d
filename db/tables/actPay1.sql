CREATE TABLE actPay1 (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acpPayYear smallint NOT NULL,
    acpPayNo smallint NOT NULL,
    acpPayNo1 smallint NOT NULL,
    acpPayYear1 smallint NULL,
    acmNo1 smallint NULL,
    acpPayNoPrv smallint NULL,
    acpMoney money NULL,
    acpProdVisaKind char(1) NULL,
    acpProcessType char(1) NULL,
    acpEtcPayment char(1) NULL,
    acpPassFlag char(1) NULL,
    acpUnitPassFlag char(1) NULL,
    acpAutoPrePayFlag char(1) NULL,
    acpReadyFlag char(1) NULL,
    CONSTRAINT PK_actPay1 PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1)
)
GO
