-- Monthly allocation rows of a budget (bgtYear, bgtNo).
CREATE TABLE bgtMonth (
    bgtYear smallint NOT NULL,
    bgtNo int NOT NULL
)
GO
