-- The powers each user holds: under power number usePowerNo the user may act for budget unit depCode
-- from upwSDate to upwEDate; upwAddPrvFlag '1' when the power includes adding.
CREATE TABLE sysUserPower (
    usrNo int NOT NULL,
    usePowerNo int NOT NULL,
    depCode varchar(10) NOT NULL,
    upwAddPrvFlag char(1) NULL,
    upwSDate datetime NULL,
    upwEDate datetime NULL,
    CONSTRAINT PK_sysUserPower PRIMARY KEY (usrNo, usePowerNo, depCode)
)
GO
