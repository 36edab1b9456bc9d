-- Groups sub-cases under a top or source sub-case.
CREATE TABLE actMain1Group (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmNo1 smallint NOT NULL,
    acmTopNo1 smallint NULL,
    acmSourNo1 smallint NULL,
    CONSTRAINT PK_actMain1Group PRIMARY KEY (acmYear, acmNo, acmNo1)
)
GO
