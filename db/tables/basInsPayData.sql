-- Insurance payments per month, kind and insured member (BL.Emp.BIZ).
CREATE TABLE basInsPayData (
    YearMon varchar(6) NOT NULL,
    InsKind varchar(10) NOT NULL,
    InsMID varchar(20) NOT NULL,
    empCode varchar(50) NULL,
    InsPay decimal(18,0) NULL,
    empRemitNo varchar(50) NULL,
    CONSTRAINT PK_basInsPayData PRIMARY KEY (YearMon, InsKind, InsMID)
)
GO
