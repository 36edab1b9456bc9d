-- Countries (BL.Emp.BIZ).
CREATE TABLE codCountryData (
    ctryCode varchar(10) NOT NULL,
    ctryName nvarchar(100) NULL,
    StopFlag varchar(1) NULL,
    CONSTRAINT PK_codCountryData PRIMARY KEY (ctryCode)
)
GO
