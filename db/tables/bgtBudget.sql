-- Budgets (bgtYear, bgtNo) and their sub-budgets (bgsNo), with the code set each is booked under.
CREATE TABLE bgtBudget (
    bgtYear smallint NOT NULL,
    bgtNo int NOT NULL,
    bgsNo int NOT NULL DEFAULT 0,
    bgtPlanCode varchar(20) NULL,
    bgtOutlayYear smallint NULL,
    bgtOutlayCode varchar(20) NULL,
    bgtPlanCodePN varchar(20) NULL,
    bgtOutlayCodePN varchar(20) NULL,
    bgtBgtSourceCode varchar(20) NULL,
    bgtAccKind varchar(10) NULL,
    bgtBizCode varchar(20) NULL,
    bgtDepCode varchar(20) NULL,
    bgtWorkUnitNo varchar(20) NULL,
    CONSTRAINT PK_bgtBudget PRIMARY KEY (bgtYear, bgtNo, bgsNo)
)
GO
