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
