-- Transfer fee of a paying bank per payee bank (BL.Emp.BIZ).
CREATE TABLE cspRemitFee (
    AccNo varchar(10) NOT NULL,
    BillBankNo varchar(10) NOT NULL,
    Fee decimal(18,2) NULL,
    CONSTRAINT PK_cspRemitFee PRIMARY KEY (AccNo, BillBankNo)
)
GO
