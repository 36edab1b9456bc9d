CREATE TABLE actPay (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acpPayYear smallint NOT NULL,
    acpPayNo smallint NOT NULL,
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
    CONSTRAINT PK_actPay PRIMARY KEY (acmYear, acmNo, acpPayYear, acpPayNo)
)
GO
