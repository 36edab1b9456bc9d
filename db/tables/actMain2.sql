CREATE TABLE actMain2 (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL,
    acmNo2 smallint NOT NULL,
    acmProdCaseNum varchar(30) NULL,
    acmProdCaseName nvarchar(100) NULL,
    acmProdCaseMoney money NULL,
    CONSTRAINT PK_actMain2 PRIMARY KEY (acmYear, acmNo, acmNo1, acmNo2)
)
GO
