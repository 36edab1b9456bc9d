-- Budget rows (bgtNo) and their sub-budget number (bgsNo), with the budget-code set of each.
CREATE TABLE bgtBudget (
    bgtYear smallint NOT NULL,
    bgtNo int NOT NULL,
    bgsNo int NULL,
    bgtPlanCode varchar(20) NULL,
    bgtOutlayYear smallint NULL,
    bgtOutlayCode varchar(20) NULL,
    bgtPlanCodePN varchar(20) NULL,
    bgtOutlayCodePN varchar(20) NULL,
    bgtBgtSourceCode varchar(10) NULL,
    bgtAccKind varchar(10) NULL,
    bgtBizCode varchar(10) NULL,
    bgtDepCode varchar(10) NULL,
    bgtWorkUnitNo varchar(10) NULL,
    CONSTRAINT PK_bgtBudget PRIMARY KEY (bgtYear, bgtNo)
)
GO
