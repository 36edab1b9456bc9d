CREATE TABLE actMain (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmWordNum varchar(20) NULL,
    acmUnitPassFlag char(1) NULL,
    CONSTRAINT PK_actMain PRIMARY KEY (acmYear, acmNo)
)
GO
