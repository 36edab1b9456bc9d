-- Reward and punishment codes (BL.Emp.BIZ).
CREATE TABLE codRPData (
    RPCode varchar(50) NOT NULL,
    RPName nvarchar(100) NULL,
    RPMemo nvarchar(100) NULL,
    ModifyDTime datetime NULL,
    ModifyUser varchar(50) NULL,
    CONSTRAINT PK_codRPData PRIMARY KEY (RPCode)
)
GO
