-- Annual bonus query table (BL.Emp.BIZ).
CREATE TABLE basSearchBonus (
    formYearMon varchar(50) NOT NULL,
    empCode varchar(50) NOT NULL,
    srhBnsObjNum int NULL,
    srhBnsObjMoney decimal(18,2) NULL,
    srhBnsObjTax decimal(18,2) NULL,
    empYearMon varchar(50) NULL,
    SalaryCode varchar(50) NULL,
    empRemitDate datetime NULL,
    empRemitNo varchar(50) NULL,
    empRemitbat varchar(50) NULL,
    srhBnsEmailFlag varchar(50) NULL,
    CreateDTime datetime NULL,
    CreateUser varchar(50) NULL,
    ModifyDTime datetime NULL,
    ModifyUser varchar(50) NULL,
    CONSTRAINT PK_basSearchBonus PRIMARY KEY (formYearMon, empCode)
)
GO
