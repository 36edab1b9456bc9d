-- Salary pay items of each salary row (payItemNO, its source payItemNOSour, the amount) (BL.Emp.BIZ).
CREATE TABLE salyPayItemData (
    empYearMon varchar(6) NOT NULL,
    empCode varchar(50) NOT NULL,
    SalaryCode varchar(10) NOT NULL,
    payItemNO varchar(10) NOT NULL,
    payItemNOSour varchar(10) NULL,
    payItemMoney decimal(18,2) NULL,
    CONSTRAINT PK_salyPayItemData PRIMARY KEY (empYearMon, empCode, SalaryCode, payItemNO)
)
GO
