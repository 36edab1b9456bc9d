-- Insurance differences (險別參加起訖異動檔) per month, kind and insured member, with the salary batch that settled them (BL.Emp.BIZ).
CREATE TABLE formInsDifData (
    YearMon varchar(6) NOT NULL,
    InsKind varchar(10) NOT NULL,
    InsMID varchar(20) NOT NULL,
    empCode nvarchar(100) NULL,
    InsFamilyFlag nvarchar(100) NULL,
    InsName nvarchar(100) NULL,
    InsFamilyName nvarchar(100) NULL,
    InsMemo nvarchar(100) NULL,
    Inspay decimal(18,0) NULL,
    InsCostm decimal(18,0) NULL,
    InsCostd decimal(18,0) NULL,
    InsCostmTotal decimal(18,0) NULL,
    SalyCostm decimal(18,0) NULL,
    SalyDTotal decimal(18,0) NULL,
    SalyMTotal decimal(18,0) NULL,
    Insbalance decimal(18,0) NULL,
    ModifyYearMon varchar(6) NULL,
    SalaryCode varchar(10) NULL,
    empRemitNo varchar(50) NULL,
    ModifyDTime datetime NULL,
    ModifyUser nvarchar(50) NULL,
    Inspay__Encrypt varchar(200) NULL,
    InsCostm__Encrypt varchar(200) NULL,
    InsCostd__Encrypt varchar(200) NULL,
    CONSTRAINT PK_formInsDifData PRIMARY KEY (YearMon, InsKind, InsMID)
)
GO
