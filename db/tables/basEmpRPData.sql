-- Rewards and punishments of employees (BL.Emp.BIZ).
CREATE TABLE basEmpRPData (
    empCode varchar(50) NOT NULL,
    RPDate datetime NOT NULL,
    RPCode varchar(50) NOT NULL,
    RPKind varchar(50) NULL,
    RPGroupNo int NULL,
    RPMoney decimal(18,2) NULL,
    RPMemo nvarchar(100) NULL,
    RPCount int NULL,
    RPDay varchar(50) NULL,
    RPClassCode varchar(50) NULL,
    RPPay decimal(18,2) NULL,
    RPMagPay decimal(18,2) NULL,
    RPEmailFlag varchar(50) NULL,
    empYearMon varchar(50) NULL,
    SalaryCode varchar(50) NULL,
    empRemitDate datetime NULL,
    empRemitNo varchar(50) NULL,
    empRemitbat varchar(50) NULL,
    ModifyDTime datetime NULL,
    ModifyUser varchar(50) NULL,
    CONSTRAINT PK_basEmpRPData PRIMARY KEY (empCode, RPDate, RPCode)
)
GO
