CREATE TABLE actMainProd (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL,
    acmNo2 smallint NOT NULL,
    acmProdAssFlag char(1) NULL,
    CONSTRAINT PK_actMainProd PRIMARY KEY (acmYear, acmNo, acmNo1, acmNo2)
)
GO
