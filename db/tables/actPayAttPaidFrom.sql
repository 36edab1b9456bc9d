-- Payment methods of a payment (BL.Act.WS actPayAttPaidFrom DataModel): acpOption 0-10, 6 = instalment (acpWho its number, acpWho2 the amount, acpWho3 the memo).
CREATE TABLE actPayAttPaidFrom (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acmNo1 int NOT NULL,
    acpPayYear int NOT NULL,
    acpPayNo int NOT NULL,
    acpPayNo1 int NOT NULL,
    acpPayNoPrv int NOT NULL,
    acpOption nvarchar(20) NOT NULL,
    acpWho nvarchar(255) NULL,
    acpWho2 nvarchar(255) NULL,
    acpWho3 nvarchar(255) NULL,
    acpFullTxt nvarchar(255) NULL,
    CONSTRAINT PK_actPayAttPaidFrom PRIMARY KEY (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv, acpOption)
)
GO
