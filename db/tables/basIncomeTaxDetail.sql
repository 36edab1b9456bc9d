-- Payment details of the withholding statements (本國人給付扣繳憑單明細檔), per month (IncomYearMon, yyyyMM) (BL.Emp.BIZ).
CREATE TABLE basIncomeTaxDetail (
    IncomYearMon varchar(6) NOT NULL,
    IncomID varchar(20) NOT NULL,
    TaxNo varchar(3) NOT NULL,
    TaxKindNo varchar(10) NOT NULL,
    TaxIDKind varchar(1) NULL,
    empCode varchar(50) NULL,
    empName nvarchar(100) NULL,
    empAddr nvarchar(100) NULL,
    ctryCode varchar(10) NULL,
    IncomSum decimal(18,0) NULL,
    IncomTax decimal(18,0) NULL,
    IncomPay decimal(18,0) NULL,
    CONSTRAINT PK_basIncomeTaxDetail PRIMARY KEY (IncomYearMon, IncomID, TaxNo, TaxKindNo)
)
GO
