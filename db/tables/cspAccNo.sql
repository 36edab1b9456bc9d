-- Paying bank accounts and their default transfer fee (BL.Emp.BIZ).
CREATE TABLE cspAccNo (
    AccNo varchar(10) NOT NULL,
    accName nvarchar(100) NULL,
    accFee decimal(18,2) NULL,
    CONSTRAINT PK_cspAccNo PRIMARY KEY (AccNo)
)
GO
