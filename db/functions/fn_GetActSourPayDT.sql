-- The payments of case acmWordNum up to payment (acpPayYear, acpPayNo), optionally of sub-case acmNo1 / part acmNo2: date parts,
-- the case amount, this payment, the total paid so far (of the same sub-case and part) and the name of the case's budget unit.
CREATE FUNCTION dbo.fn_GetActSourPayDT(@acmWordNum varchar(20), @acmNo1 int, @acmNo2 int, @acpPayYear int, @acpPayNo int)
RETURNS TABLE
AS
RETURN (
    SELECT M.acmWordNum AS BarCode, P.acpPayYear, P.acpPayNo, MONTH(P.acpMarkDate) AS acpPayMonth, DAY(P.acpMarkDate) AS acpPayDay,
           M.acmMoney, P.acpMoney AS PayThisTime,
           (SELECT SUM(Q.acpMoney) FROM actPay Q WHERE Q.acmYear = P.acmYear AND Q.acmNo = P.acmNo
              AND (Q.acmNo1 = @acmNo1 OR @acmNo1 IS NULL) AND (Q.acmNo2 = @acmNo2 OR @acmNo2 IS NULL)
              AND (Q.acpPayYear < P.acpPayYear OR (Q.acpPayYear = P.acpPayYear AND Q.acpPayNo <= P.acpPayNo))) AS TotalPay,
           D.dptName AS sysOrgName
    FROM actMain M JOIN actPay P ON P.acmYear = M.acmYear AND P.acmNo = M.acmNo
    LEFT JOIN codDepartName D ON D.dptCode = M.acmBgtUnitNo
    WHERE M.acmWordNum = @acmWordNum AND (P.acmNo1 = @acmNo1 OR @acmNo1 IS NULL) AND (P.acmNo2 = @acmNo2 OR @acmNo2 IS NULL)
      AND (P.acpPayYear < @acpPayYear OR (P.acpPayYear = @acpPayYear AND P.acpPayNo <= @acpPayNo) OR @acpPayNo IS NULL)
)
GO
