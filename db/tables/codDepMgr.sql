-- Department managers (BL.Emp.BIZ).
CREATE TABLE codDepMgr (
    dptCode varchar(50) NOT NULL,
    payCode varchar(50) NOT NULL,
    CONSTRAINT PK_codDepMgr PRIMARY KEY (dptCode, payCode)
)
GO
