CREATE TABLE actMain1 (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL,
    acmBgtUnitNo varchar(10) NULL,
    acmWorkUnitNo varchar(10) NULL,
    acmKidNum varchar(10) NULL,
    acmProdLevelKind char(1) NULL,
    acmProdKind char(1) NULL,
    acmCateGrpFlag char(1) NULL,
    CONSTRAINT PK_actMain1 PRIMARY KEY (acmYear, acmNo, acmNo1)
)
GO
