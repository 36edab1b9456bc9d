-- Postal codes and their places by level (BL.Emp.BIZ).
CREATE TABLE codZipName (
    zipCode varchar(10) NOT NULL,
    zipLevel varchar(10) NULL,
    zipPost varchar(10) NULL,
    zipName nvarchar(100) NULL,
    CONSTRAINT PK_codZipName PRIMARY KEY (zipCode)
)
GO
