-- Salary master: one row per month (empYearMon, yyyyMM), employee and salary batch (SalaryCode 'kkk-bb'), with the payee's bank and the remittance (BL.Emp.BIZ).
CREATE TABLE salyMainData (
    empYearMon varchar(6) NOT NULL,
    empCode varchar(50) NOT NULL,
    SalaryCode varchar(10) NOT NULL,
    empPayr decimal(18,2) NULL,
    paydBankSubNo varchar(10) NULL,
    paydBankName nvarchar(100) NULL,
    empPostAcc varchar(50) NULL,
    paydDepositor nvarchar(100) NULL,
    empNotUpdate varchar(1) NULL,
    empRemitdate datetime NULL,
    empRemitNO varchar(50) NULL,
    empRemitbat varchar(10) NULL,
    CONSTRAINT PK_salyMainData PRIMARY KEY (empYearMon, empCode, SalaryCode)
)
GO
