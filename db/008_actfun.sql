-- Tables and function of 008_BLActFunBiz (DataChecker).
CREATE TABLE actMain (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acmWordNum varchar(20) NULL,
    acmUnitPassFlag char(1) NULL,
    CONSTRAINT PK_actMain PRIMARY KEY (acmYear, acmNo)
)
GO
CREATE TABLE actVisa (
    acmYear smallint NOT NULL,
    acmNo int NOT NULL,
    acvNo int NOT NULL,
    acvBgtDepCode varchar(10) NULL,
    CONSTRAINT PK_actVisa PRIMARY KEY (acmYear, acmNo, acvNo)
)
GO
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
-- The voucher lines of case (acmYear, acmWordNum) whose budget unit the user has no power for under
-- usePowerNo on useDate; with actAddPrvFlag = 1 the power must include adding.
CREATE FUNCTION dbo.fn_ChkActNotPowerCnt(@acmYear int, @acmWordNum varchar(20), @actAddPrvFlag int,
                                         @usrNo int, @usePowerNo int, @useDate varchar(10))
RETURNS int
AS
BEGIN
    RETURN (SELECT COUNT(*) FROM actVisa V JOIN actMain M ON V.acmYear = M.acmYear AND V.acmNo = M.acmNo
            WHERE M.acmYear = @acmYear AND M.acmWordNum = @acmWordNum
              AND NOT EXISTS (SELECT 1 FROM sysUserPower P
                              WHERE P.usrNo = @usrNo AND P.usePowerNo = @usePowerNo AND P.depCode = V.acvBgtDepCode
                                AND (@actAddPrvFlag <> 1 OR ISNULL(P.upwAddPrvFlag, '0') = '1')
                                AND CAST(@useDate AS datetime) BETWEEN ISNULL(P.upwSDate, CAST(@useDate AS datetime))
                                                                   AND ISNULL(P.upwEDate, CAST(@useDate AS datetime))))
END
GO
