-- Outlay codes listed under a case kind (acmKidNum, e.g. Trl2) and sub-kind, per outlay year.
CREATE TABLE codActKidOutlayCode (
    acmKidNum nvarchar(20) NOT NULL,
    SubKid nvarchar(20) NOT NULL,
    acvOutlayYear int NOT NULL,
    acvOutlayCode nvarchar(20) NOT NULL,
    acvOutlayName nvarchar(255) NULL,
    CONSTRAINT PK_codActKidOutlayCode PRIMARY KEY (acmKidNum, SubKid, acvOutlayYear, acvOutlayCode)
)
GO
