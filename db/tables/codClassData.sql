-- Appraisal-category codes (BL.Emp.BIZ).
CREATE TABLE codClassData (
    clsCode varchar(10) NOT NULL,
    clsName nvarchar(100) NULL,
    CONSTRAINT PK_codClassData PRIMARY KEY (clsCode)
)
GO
