-- Probation assessments: per month (formYearMon), employee and assessment number (trlNo) (BL.Emp.BIZ).
CREATE TABLE basTrialAssess (
    formYearMon varchar(6) NOT NULL,
    empCode varchar(50) NOT NULL,
    trlNo int NOT NULL,
    trlDate datetime NULL,
    trlScore decimal(9,2) NULL,
    trlResult nvarchar(100) NULL,
    trlPostponeFlag varchar(1) NULL,
    trlMemo nvarchar(200) NULL,
    CONSTRAINT PK_basTrialAssess PRIMARY KEY (formYearMon, empCode, trlNo)
)
GO
