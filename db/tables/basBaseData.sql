-- The organisation's base data (BL.Emp.BIZ).
CREATE TABLE basBaseData (
    basCode varchar(10) NOT NULL,
    basName nvarchar(100) NULL,
    basTaxNo varchar(20) NULL,
    basAddr nvarchar(200) NULL,
    CONSTRAINT PK_basBaseData PRIMARY KEY (basCode)
)
GO
