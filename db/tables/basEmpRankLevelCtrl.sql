-- Rank-level control: the rate (rlcRate, a fraction) of a rank and level (BL.Emp.BIZ).
CREATE TABLE basEmpRankLevelCtrl (
    rlcRankCode varchar(10) NOT NULL,
    rlcLevelCode varchar(10) NOT NULL,
    rlcRate decimal(9,4) NULL,
    CONSTRAINT PK_basEmpRankLevelCtrl PRIMARY KEY (rlcRankCode, rlcLevelCode)
)
GO
