CREATE TABLE actVisa (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acvNo int NOT NULL,
    acvBgtDepCode varchar(10) NULL,
    CONSTRAINT PK_actVisa PRIMARY KEY (acmYear, acmNo, acvNo)
)
GO
