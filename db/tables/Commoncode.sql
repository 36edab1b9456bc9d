-- Common code lists by kind (codekind); codeYear: the year a code applies to, blank for every year.
CREATE TABLE Commoncode (
    pid int NOT NULL,
    code nvarchar(255) NULL,
    codename nvarchar(255) NULL,
    codekind nvarchar(255) NULL,
    codekindname nvarchar(255) NULL,
    xorder int NULL,
    codeYear nvarchar(10) NULL,
    CONSTRAINT PK_Commoncode PRIMARY KEY (pid)
)
GO
