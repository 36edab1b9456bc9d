-- Field codes of the bank transfer-file layouts (BL.Emp.BIZ).
CREATE TABLE codBankDFColumn (
    cbcCode varchar(50) NOT NULL,
    cbcName nvarchar(100) NULL,
    cbcField varchar(50) NULL,
    CONSTRAINT PK_codBankDFColumn PRIMARY KEY (cbcCode)
)
GO
