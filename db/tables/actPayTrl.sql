-- The travellers of a travel-expense pay.
CREATE TABLE actPayTrl (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL DEFAULT 0,
    acpPayYear smallint NOT NULL,
    acpPayNo smallint NOT NULL,
    acpTrlEmpCode varchar(10) NOT NULL,
    acpPayNoPrv smallint NULL,
    acpTrlMoney money NULL,
    CONSTRAINT PK_actPayTrl PRIMARY KEY (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpTrlEmpCode)
)
GO
