-- Training records of employees; a group (traGroupNo) is entered together (BL.Emp.BIZ).
CREATE TABLE basEmpTraing (
    traNo varchar(20) NOT NULL,
    traGroupNo varchar(20) NULL,
    empCode varchar(50) NULL,
    traDate datetime NULL,
    traKind varchar(1) NULL,
    traName nvarchar(100) NULL,
    traHours decimal(9,1) NULL,
    traMoney decimal(18,0) NULL,
    traMemo nvarchar(200) NULL,
    CONSTRAINT PK_basEmpTraing PRIMARY KEY (traNo)
)
GO
