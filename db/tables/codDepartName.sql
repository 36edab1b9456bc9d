-- Departments: code and name.
CREATE TABLE codDepartName (
    dptCode varchar(10) NOT NULL,
    dptName nvarchar(50) NULL,
    CONSTRAINT PK_codDepartName PRIMARY KEY (dptCode)
)
GO
