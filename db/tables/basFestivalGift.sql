-- Festival gifts (BL.Emp.BIZ).
CREATE TABLE basFestivalGift (
    formYearMon varchar(50) NOT NULL,
    empCode varchar(50) NOT NULL,
    fgfKind varchar(50) NOT NULL,
    fgfMoney decimal(18,2) NULL,
    fgfTax decimal(18,2) NULL,
    fgfMemo nvarchar(100) NULL,
    empBoundYear varchar(50) NOT NULL,
    empYearMon varchar(50) NULL,
    SalaryCode varchar(50) NULL,
    empRemitDate datetime NULL,
    empRemitNo varchar(50) NULL,
    empRemitbat varchar(50) NULL,
    fgfEmailFlag varchar(50) NULL,
    CreateDTime datetime NULL,
    CreateUser varchar(50) NULL,
    ModifyDTime datetime NULL,
    ModifyUser varchar(50) NULL,
    CONSTRAINT PK_basFestivalGift PRIMARY KEY (formYearMon, empCode, fgfKind, empBoundYear)
)
GO
