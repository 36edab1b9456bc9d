' Builds and runs parameterized SQL Server queries that list the distinct code combinations
' touched by a record: plan, outlay year and code, budget source, account kind, business code,
' budget department and work unit. The record can be a visa, its first- or second-level sub visa,
' a payment visa, a sub-payment visa, or a mix of payment and sub-payment lines that share a
' previous payment number. All six table queries return the same ten columns in the same order.
' They fill a blank code on a lower-level line from the matching higher-level line with IsNull,
' and they drop rows whose resolved plan code starts with A. Each has a short overload that passes
' False as the adjust-money flag. Two scalar lookups check a plan code against bgtBudget rows that
' have bgtMonth rows, and find the level-1 outlay code that contains a given code.
Imports System.Data.SqlClient

Imports MyDBTools
Imports MyDBTools.DBBaseTool
Imports MyDBTools.DBSQLTool

''' <summary>
''' All members are Shared and the class keeps no fields, so calls share no state; the connection
''' and transaction arguments are handed unchanged to GetDBTable or GetDBVal.
''' </summary>
Public Class ActDataFun

   ''' <summary>
   ''' Shorthand overload that passes False for parAdjMoneyFlag, so the visa query runs with no
   ''' adjust-money restriction.
   ''' </summary>
   Public Shared Function GetActVisaDT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Return GetActVisaDT(parAcmYear, parAcmNo, False, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Reads one visa's lines (actVisa) joined to their header (actMain) by year and number. The
   ''' budget department is the header's acmBgtUnitNo, or acmWorkUnitNo when that is null; for
   ''' example, acmBgtUnitNo null and acmWorkUnitNo 'U1' gives acmBgtDepCode 'U1'.
   ''' </summary>
   Public Shared Function GetActVisaDT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , ByVal parAdjMoneyFlag As Boolean _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      ' The -- line is a SQL comment that ends at its vbNewLine, so that line break must stay or
      ' the From clause would be commented out too. With the Sum commented out, Distinct and the
      ' Group By only collapse duplicate rows and compute no totals.
      Dim strSQL = _
      " Select Distinct " & vbNewLine & _
      "        V.acmYear, acvPlanCode, acvOutlayYear, acvOutlayCode " & vbNewLine & _
      "       , acvBgtSourceCode, acvAccKind, acvBizCode " & vbNewLine & _
      "       , acvBgtDepCode, IsNull(acmBgtUnitNo, acmWorkUnitNo) As acmBgtDepCode " & vbNewLine & _
      "       , acmWorkUnitNo " & vbNewLine & _
      "       --, Sum(acvMoney) As acvMoney  " & vbNewLine & _
      "       From actVisa V  " & vbNewLine & _
      "           Join actMain M On M.acmYear=V.acmYear And M.acmNo=V.acmNo " & vbNewLine & _
      "       Where V.acmYear=@parAcmYear And V.acmNo=@parAcmNo " & vbNewLine & _
      "               And (Not acvPlanCode Like 'A%') " & vbNewLine
      ' Appending 1=2 makes the Where clause false, so the flagged call returns an empty table
      ' that still has all ten columns. It must be added before the Group By text because it
      ' extends the Where conditions.
      If parAdjMoneyFlag Then strSQL += " And 1=2 "
      strSQL += _
      "       Group By " & vbNewLine & _
      "         V.acmYear, acvPlanCode, acvOutlayYear, acvOutlayCode " & vbNewLine & _
      "       , acvBgtSourceCode, acvAccKind, acvBizCode " & vbNewLine & _
      "       , acvBgtDepCode, IsNull(acmBgtUnitNo, acmWorkUnitNo)  " & vbNewLine & _
      "       , acmWorkUnitNo " & vbNewLine
      ' Values are passed as SqlParameters instead of being concatenated into the SQL; each name
      ' must match its @ marker in strSQL exactly.
      Dim prmCol As New ParameterCollection
      prmCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
      prmCol.Add(New SqlParameter("@parAcmNo", parAcmNo))

      Return GetDBTable(strSQL, prmCol, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Shorthand overload that passes False for parAdjMoneyFlag.
   ''' </summary>
   Public Shared Function GetActVisa1DT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Return GetActVisa1DT(parAcmYear, parAcmNo, parAcmNo1, False, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Reads first-level sub visa lines (actVisa1) for the header keyed by year, acmNo and acmNo1.
   ''' Each missing code is filled from the base actVisa line with the same acmNo and acvNo; for
   ''' example, V1.acvPlanCode null and V.acvPlanCode 'P9' gives 'P9', and a non-null V1 value
   ''' always wins.
   ''' </summary>
   Public Shared Function GetActVisa1DT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer _
                         , ByVal parAdjMoneyFlag As Boolean _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Dim strSQL As New System.Text.StringBuilder

      With strSQL

         .AppendLine("   SELECT Distinct ")
         .AppendLine("   V1.acmYear  ")
         .AppendLine("   , IsNull(V1.acvPlanCode,	  V.acvPlanCode)		As acvPlanCode  ")
         .AppendLine("   , IsNull(V1.acvOutlayYear,	  V.acvOutlayYear)		As acvOutlayYear   ")
         .AppendLine("   , IsNull(V1.acvOutlayCode,	  V.acvOutlayCode)		As acvOutlayCode  ")
         .AppendLine("   , IsNull(V1.acvBgtSourceCode, V.acvBgtSourceCode)	As acvBgtSourceCode   ")
         .AppendLine("   , IsNull(V1.acvAccKind,       V.acvAccKind)		As acvAccKind   ")
         .AppendLine("   , IsNull(V1.acvBizCode,       V.acvBizCode)		As acvBizCode   ")
         .AppendLine("   , IsNull(V1.acvBgtDepCode,		  V.acvBgtDepCode)	As acvBgtDepCode   ")
         .AppendLine("   , IsNull(V1.acmBgtDepCode, IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) As acmBgtDepCode   ")
         .AppendLine("   , IsNull(V1.acmWorkUnitNo, M.acmWorkUnitNo) As acmWorkUnitNo  ")
         .AppendLine("   FROM  ")
         .AppendLine("     ( ")
         .AppendLine("           SELECT  ")
         ' The derived table computes the department from the sub header, so the outer IsNull
         ' prefers it and falls back to the base header actMain only when it is null.
         .AppendLine("           IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo) AS acmBgtDepCode ")
         .AppendLine("           , M1.acmWorkUnitNo ")
         .AppendLine("           , V1.* ")
         .AppendLine("           FROM  ")
         .AppendLine("           	actMain1 M1  ")
         ' The sub header is matched on acmNoPrv when the line has one, otherwise on acmNo; the
         ' year is pinned to @parAcmYear inside the join condition as well as in the Where.
         .AppendLine("           		JOIN actVisa1 V1 ON M1.acmYear=@parAcmYear AND V1.acmYear=@parAcmYear   ")
         .AppendLine("            			AND M1.acmYear=V1.acmYear AND M1.acmNo=ISNULL(V1.acmNoPrv, V1.acmNo)  ")
         .AppendLine("           			AND M1.acmNo1=V1.acmNo1  ")
         .AppendLine("           WHERE M1.acmYear=@parAcmYear AND M1.acmNo=@parAcmNo AND M1.acmNo1=@parAcmNo1 ")
         ' With the flag set, only lines whose adjust amount is above zero remain, and a null
         ' amount counts as 0: null or 0 is dropped, 5 is kept. The test sits inside the derived
         ' table, so it applies before the outer joins.
         If parAdjMoneyFlag Then
            .AppendLine(" And IsNull(V1.acvAdjustMoney,0) >0 ")
         End If
         .AppendLine("     ) V1 ")
         ' Left joins keep sub lines that have no base header or base line; those rows then take
         ' their codes only from V1.
         .AppendLine("     LEFT JOIN actMain M ON M.acmYear=V1.acmYear AND M.acmNo=ISNULL(V1.acmNoPrv, V1.acmNo) ")
         .AppendLine("     LEFT JOIN actVisa V ON V.acmYear=V1.acmYear AND V.acmNo=V1.acmNo AND V.acvNo=V1.acvNo ")
         .AppendLine("     Where 1=1 ")
         ' The prefix test runs on the resolved plan code, so a sub line with a blank plan code is
         ' dropped when its base line's code starts with A.
         .AppendLine("     And ( Not IsNull(V1.acvPlanCode,	  V.acvPlanCode) Like 'A%' )")

      End With

      Dim prmCol As New ParameterCollection
      prmCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
      prmCol.Add(New SqlParameter("@parAcmNo", parAcmNo))
      prmCol.Add(New SqlParameter("@parAcmNo1", parAcmNo1))

      Return GetDBTable(strSQL.ToString, prmCol, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Shorthand overload that passes False for parAdjMoneyFlag.
   ''' </summary>
   Public Shared Function GetActVisa2DT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , ByVal parAcmNo1 As Integer, ByVal parAcmNo2 As Integer _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Return GetActVisa2DT(parAcmYear, parAcmNo, parAcmNo1, parAcmNo2, False, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Reads second-level visa lines (actVisa2) for one year, acmNo, acmNo1 and acmNo2, and resolves
   ''' each code through three levels: V2 first, then the matching actVisa1 line, then the base
   ''' actVisa line. For example, V2 and V1 plan codes null with V's 'P9' gives 'P9'.
   ''' </summary>
   Public Shared Function GetActVisa2DT _
                     (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer _
                     , ByVal parAcmNo2 As Integer _
                     , ByVal parAdjMoneyFlag As Boolean _
                     , Optional ByVal parSqlCn As SqlConnection = Nothing _
                     , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                     ) As DataTable

      Dim strSQL As New System.Text.StringBuilder

      With strSQL

         .AppendLine("  Select Distinct  ")
         .AppendLine("                  V2.acmYear  ")
         .AppendLine("      , IsNull(V2.acvPlanCode,      IsNull(V1.acvPlanCode,	  V.acvPlanCode))		As acvPlanCode  ")
         .AppendLine("      , IsNull(V2.acvOutlayYear,    IsNull(V1.acvOutlayYear,	  V.acvOutlayYear))		As acvOutlayYear   ")
         .AppendLine("      , IsNull(V2.acvOutlayCode,    IsNull(V1.acvOutlayCode,	  V.acvOutlayCode))		As acvOutlayCode  ")
         .AppendLine("      , IsNull(V2.acvBgtSourceCode, IsNull(V1.acvBgtSourceCode, V.acvBgtSourceCode))	As acvBgtSourceCode   ")
         .AppendLine("      , IsNull(V2.acvAccKind,		  IsNull(V1.acvAccKind,       V.acvAccKind))		As acvAccKind   ")
         .AppendLine("      , IsNull(V2.acvBizCode,       IsNull(V1.acvBizCode,       V.acvBizCode))		As acvBizCode   ")
         .AppendLine("      , IsNull(V2.acvBgtDepCode, IsNull(V1.acvBgtDepCode,		  V.acvBgtDepCode))		As acvBgtDepCode   ")
         ' The department takes the first-level header's budget unit, or its work unit, and falls
         ' back to the base header's pair only when both are null; the work unit follows the same
         ' first-level-then-base order.
         .AppendLine("      , IsNull(IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo), IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) As acmBgtDepCode   ")
         .AppendLine("      , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo) As acmWorkUnitNo  ")
         .AppendLine("   FROM  ")
         .AppendLine("      ( ")
         .AppendLine("      	    SELECT  ")
         .AppendLine("      	    	V2.* ")
         ' The second-level header is found through acmNoPrv when it is set; unlike the
         ' first-level query, the year is filtered only in the Where.
         .AppendLine("      	    FROM actMain2 M2 JOIN actVisa2 V2 ON M2.acmYear=V2.acmYear  ")
         .AppendLine("      	    AND M2.acmNo=ISNULL(V2.acmNoPrv, V2.acmNo)  ")
         .AppendLine("      	    AND M2.acmNo1=V2.acmNo1 AND M2.acmNo2=V2.acmNo2 ")
         .AppendLine("      	    WHERE M2.acmYear=@parAcmYear AND M2.acmNo=@parAcmNo And M2.acmNo1=@parAcmNo1 And M2.acmNo2=@parAcmNo2  ")
         ' Keeps only second-level lines with a positive adjust amount; null counts as 0 and is
         ' excluded.
         If parAdjMoneyFlag Then
            .AppendLine(" And IsNull(V2.acvAdjustMoney,0) >0 ")
         End If
         .AppendLine("      ) V2 ")
         .AppendLine("      LEFT JOIN actMain M ON M.acmYear=V2.acmYear AND M.acmNo=ISNULL(V2.acmNoPrv, V2.acmNo) ")
         ' The first-level header is looked up by acmNoPrv and acmNo1Prv whenever those are set,
         ' and by acmNo and acmNo1 otherwise.
         .AppendLine("      LEFT JOIN actMain1 M1 ON M1.acmYear=V2.acmYear AND M1.acmNo=ISNULL(V2.acmNoPrv, V2.acmNo) AND M1.acmNo1=ISNULL(V2.acmNo1Prv, V2.acmNo1) ")
         ' The base and first-level lines are matched on the line's current acmNo, acvNo, acmNo1
         ' and acvNo1, not on the previous numbers used for the headers.
         .AppendLine("      LEFT JOIN actVisa V ON V.acmYear=V2.acmYear AND V.acmNo=V2.acmNo AND V.acvNo=V2.acvNo ")
         .AppendLine("      LEFT JOIN actVisa1 V1 ON V1.acmYear=V2.acmYear AND V1.acmNo=V2.acmNo AND V1.acvNo=V2.acvNo AND V1.acmNo1=V2.acmNo1 AND V1.acvNo1=V2.acvNo1 ")
         .AppendLine("     Where 1=1 ")
         ' The A-prefix test applies to the plan code after the three-level fallback.
         .AppendLine("     And ( Not IsNull(V2.acvPlanCode,      IsNull(V1.acvPlanCode,	  V.acvPlanCode)) Like 'A%' )")

      End With
      Dim prmCol As New ParameterCollection
      prmCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
      prmCol.Add(New SqlParameter("@parAcmNo", parAcmNo))
      prmCol.Add(New SqlParameter("@parAcmNo1", parAcmNo1))
      prmCol.Add(New SqlParameter("@parAcmNo2", parAcmNo2))

      Return GetDBTable(strSQL.ToString, prmCol, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Shorthand overload that passes False for parAdjMoneyFlag.
   ''' </summary>
   Public Shared Function GetActPayVisaDT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Return GetActPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, False, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Reads the payment visa lines (actPayVisa) of one payment, keyed by record year and number
   ''' plus pay year and pay number, and requires a matching payment header in actPay. The
   ''' department prefers the first-level header actMain1 chosen by the line's acmNo1, then the base
   ''' header actMain.
   ''' </summary>
   Public Shared Function GetActPayVisaDT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer _
                         , ByVal parAdjMoneyFlag As Boolean _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Dim strSQL = _
       " Select Distinct " & vbNewLine & _
      "        PV.acmYear, acvPlanCode, acvOutlayYear, acvOutlayCode " & vbNewLine & _
      "       , acvBgtSourceCode, acvAccKind, acvBizCode " & vbNewLine & _
      "       , acvBgtDepCode, IsNull(IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo),  IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) As acmBgtDepCode " & vbNewLine & _
      "       , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo ) As acmWorkUnitNo  " & vbNewLine & _
      "       --, Sum(acvMoney) As acvMoney  " & vbNewLine & _
      "       From actPayVisa PV  " & vbNewLine & _
      "           Join actPay P On  P.acmYear=@parAcmYear And PV.acmYear=@parAcmYear " & vbNewLine & _
      "                   And P.acmYear=PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) " & vbNewLine & _
      "                   And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo " & vbNewLine & _
      "           Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbNewLine & _
      "           Left Join actMain1 M1 On M1.acmYear=P.acmYear And M1.acmNo=P.acmNo And M1.acmNo1=PV.acmNo1 " & vbNewLine & _
      "       Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo " & vbNewLine & _
      "           And PV.acpPayYear=@parAcpPayYear And PV.acpPayNo=@parAcpPayNo " & vbNewLine & _
      "           And (Not PV.acvPlanCode Like 'A%') " & vbNewLine
      ' The adjust-money test joins the Where before the Group By text; a null amount counts as 0
      ' and is excluded.
      If parAdjMoneyFlag Then
         strSQL += " And IsNull(PV.acvAdjustMoney,0) > 0 "
      End If
      ' The Group By repeats the derived IsNull expressions exactly as they are selected; SQL
      ' Server rejects a selected expression that the Group By does not cover, so edit both
      ' together.
      strSQL += _
      "       Group By " & vbNewLine & _
      "         PV.acmYear, acvPlanCode, acvOutlayYear, acvOutlayCode " & vbNewLine & _
      "       , acvBgtSourceCode, acvAccKind, acvBizCode " & vbNewLine & _
      "       , acvBgtDepCode " & vbNewLine & _
      "       , IsNull(IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo),  IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) " & vbNewLine & _
      "       , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo ) " & vbNewLine

      Dim prmCol As New ParameterCollection
      prmCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
      prmCol.Add(New SqlParameter("@parAcmNo", parAcmNo))
      prmCol.Add(New SqlParameter("@parAcpPayYear", parAcpPayYear))
      prmCol.Add(New SqlParameter("@parAcpPayNo", parAcpPayNo))

      Return GetDBTable(strSQL, prmCol, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Shorthand overload that passes False for parAdjMoneyFlag.
   ''' </summary>
   Public Shared Function GetActPayVisa1DT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Return GetActPayVisa1DT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1, False, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Reads sub-payment visa lines (actPayVisa1) for one sub-payment, keyed by year, record number,
   ''' pay year, pay number and acpPayNo1. Each blank code is taken from the actPayVisa line with
   ''' the same keys.
   ''' </summary>
   Public Shared Function GetActPayVisa1DT _
                     (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                     , ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpPayNo1 As Integer _
                     , ByVal parAdjMoneyFlag As Boolean _
                     , Optional ByVal parSqlCn As SqlConnection = Nothing _
                     , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                     ) As DataTable
      Dim strSQL = _
      " Select Distinct " & vbNewLine & _
      "        PV1.acmYear, IsNull(PV1.acvPlanCode, PV.acvPlanCode) As acvPlanCode" & vbNewLine & _
      "       , IsNull(PV1.acvOutlayYear, PV.acvOutlayYear) As acvOutlayYear " & vbNewLine & _
      "       , IsNull(PV1.acvOutlayCode, PV.acvOutlayCode) As acvOutlayCode " & vbNewLine & _
      "       , IsNull(PV1.acvBgtSourceCode, PV.acvBgtSourceCode) As acvBgtSourceCode " & vbNewLine & _
      "       , IsNull(PV1.acvAccKind, PV.acvAccKind) As acvAccKind " & vbNewLine & _
      "       , IsNull(PV1.acvBizCode, PV.acvBizCode) As acvBizCode " & vbNewLine & _
      "       , IsNull(PV1.acvBgtDepCode, PV.acvBgtDepCode) As acvBgtDepCode " & vbNewLine & _
      "       , IsNull(IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo), IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) As acmBgtDepCode " & vbNewLine & _
      "       , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo ) As acmWorkUnitNo  " & vbNewLine & _
      "       --, Sum(acvMoney) As acvMoney  " & vbNewLine & _
      "       From actPayVisa1 PV1  " & vbNewLine & _
      "           Join actPay1 P1 On P1.acmYear=@parAcmYear And PV1.acmYear=@parAcmYear " & vbNewLine & _
      "               And P1.acmYear=PV1.acmYear And P1.acmNo=IsNull(PV1.acmNoPrv, PV1.acmNo) " & vbNewLine & _
      "               And P1.acpPayYear=PV1.acpPayYear And P1.acpPayNo=PV1.acpPayNo " & vbNewLine & _
      "               And P1.acpPayNo1=PV1.acpPayNo1 " & vbNewLine
      ' Here the adjust-money test is appended to the On clause of the inner join with actPay1;
      ' for an inner join this removes rows just as a Where would. It has to be added at this
      ' point because the Left Join text that follows is built after it.
      If parAdjMoneyFlag Then
         strSQL += " And IsNull(PV1.acvAdjustMoney,0)>0 " & vbNewLine
      End If
      ' The payment line must match on every key, including acmNo2, acvNo2 and acvSubNo; a sub
      ' line with no such payment line keeps only its own values, and any code it leaves blank
      ' stays null.
      strSQL += _
      "           Left Join actPayVisa PV On PV1.acmYear=PV.acmYear And PV1.acmNo=PV.acmNo And PV1.acvNo=PV.acvNo " & vbNewLine & _
      "                                  And PV1.acmNo1=PV.acmNo1 And PV1.acvNo1=PV.acvNo1  And PV1.acmNo2=PV.acmNo2 And PV1.acvNo2=PV.acvNo2  " & vbNewLine & _
      "                                   And PV1.acpPayYear=PV.acpPayYear And PV1.acpPayNo=PV.acpPayNo And PV1.acvSubNo=PV.acvSubNo " & vbNewLine & _
      "           Left Join actMain M On M.acmYear=P1.acmYear And M.acmNo=P1.acmNo " & vbNewLine & _
      "           Left Join actMain1 M1 On M1.acmYear=P1.acmYear And M1.acmNo=P1.acmNo And M1.acmNo1=PV1.acmNo1" & vbNewLine & _
      "       Where PV1.acmYear=@parAcmYear And IsNull(PV1.acmNoPrv, PV1.acmNo)=@parAcmNo " & vbNewLine & _
      "           And PV1.acpPayYear=@parAcpPayYear And PV1.acpPayNo=@parAcpPayNo And PV1.acpPayNo1=@parAcpPayNo1 " & vbNewLine & _
      "           And (Not IsNull(PV1.acvPlanCode, PV.acvPlanCode) Like 'A%') " & vbNewLine

      Dim prmCol As New ParameterCollection
      prmCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
      prmCol.Add(New SqlParameter("@parAcmNo", parAcmNo))
      prmCol.Add(New SqlParameter("@parAcpPayYear", parAcpPayYear))
      prmCol.Add(New SqlParameter("@parAcpPayNo", parAcpPayNo))
      prmCol.Add(New SqlParameter("@parAcpPayNo1", parAcpPayNo1))

      Return GetDBTable(strSQL, prmCol, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Shorthand overload that passes False for parAdjMoneyFlag.
   ''' </summary>
   Public Shared Function GetActPayVisaMixDT _
                         (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                         , ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer _
                         , Optional ByVal parSqlCn As SqlConnection = Nothing _
                         , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                         ) As DataTable
      Return GetActPayVisaMixDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNoPrv, False, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>
   ''' Collects payment visa lines and sub-payment visa lines that share a pay year and previous pay
   ''' number (acpPayNoPrv) for one record, unions them into derived table DS, then joins the
   ''' headers and groups. Here the department is the line's own acvBgtDepCode rather than a header
   ''' unit.
   ''' </summary>
   Public Shared Function GetActPayVisaMixDT _
                     (ByVal parAcmYear As Integer, ByVal parAcmNo As Integer _
                     , ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer _
                     , ByVal parAdjMoneyFlag As Boolean _
                     , Optional ByVal parSqlCn As SqlConnection = Nothing _
                     , Optional ByVal parSqlTrans As SqlTransaction = Nothing _
                     ) As DataTable
      Dim strSQL As New System.Text.StringBuilder

      With strSQL
         ' The outer select reads acmBgtDepCode directly from DS; only the work unit comes from
         ' the headers, first-level before base.
         .Append( _
           "   Select Distinct " & vbNewLine & _
         "          DS.acmYear, acvPlanCode, acvOutlayYear, acvOutlayCode " & vbNewLine & _
         "         , acvBgtSourceCode, acvAccKind, acvBizCode " & vbNewLine & _
         "         , acvBgtDepCode " & vbNewLine & _
         "         --, Sum(acvMoney) As acvMoney  " & vbNewLine & _
         "         , acmBgtDepCode " & vbNewLine & _
         "         , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo) As acmWorkUnitNo " & vbNewLine & _
         "From (")
            ' Each branch also carries acvMoney and the acmNo, acmNo1 and acmNoPrv keys. The outer
            ' query needs those keys for its header joins and does not select the money.
            .Append( _
         "   Select Distinct " & vbNewLine & _
         "          PV.acmYear, acvPlanCode, acvOutlayYear, acvOutlayCode " & vbNewLine & _
         "         , acvBgtSourceCode, acvAccKind, acvBizCode " & vbNewLine & _
         "         , acvBgtDepCode, acvBgtDepCode As acmBgtDepCode" & vbNewLine & _
         "         , acvMoney As acvMoney  " & vbNewLine & _
         "         , PV.acmNo, PV.acmNo1, PV.acmNoPrv  " & vbNewLine & _
         "         From actPayVisa PV  " & vbNewLine & _
         "         Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo " & vbNewLine & _
         "             And PV.acpPayYear=@parAcpPayYear And PV.acpPayNoPrv=@parAcpPayNoPrv " & vbNewLine)
         ' Keeps only payment lines with a positive adjust amount; null counts as 0 and is
         ' excluded.
         If parAdjMoneyFlag Then
            .AppendLine(" And IsNull(PV.acvAdjustMoney, 0) >0 ")
         End If

         ' Union All keeps duplicates across the branches, and the outer Group By then removes
         ' them. DS takes its column names from the first branch, which is why the second branch's
         ' IsNull expressions need no aliases; both branches must list the same number of columns
         ' in the same order.
         .Append(" Union All " & " " & vbNewLine)

         ' The sub-payment branch matches the pay year on acpPayYear1 when it is set, and falls
         ' back to acpPayYear. A code left blank on a sub line is taken from its payment line.
         .Append( _
         "   Select Distinct " & vbNewLine & _
         "          PV1.acmYear, IsNull(PV1.acvPlanCode, PV.acvPlanCode), IsNull(PV1.acvOutlayYear, PV.acvOutlayYear), IsNull(PV1.acvOutlayCode, PV.acvOutlayCode) " & vbNewLine & _
         "         , IsNull(PV1.acvBgtSourceCode, PV.acvBgtSourceCode), IsNull(PV1.acvAccKind, PV.acvAccKind), IsNull(PV1.acvBizCode, PV.acvBizCode) " & vbNewLine & _
         "         , IsNull(PV1.acvBgtDepCode, PV.acvBgtDepCode), IsNull(PV1.acvBgtDepCode, PV.acvBgtDepCode) As acmBgtDepCode " & vbNewLine & _
         "         , PV1.acvMoney  " & vbNewLine & _
         "         , PV1.acmNo, PV1.acmNo1, PV1.acmNoPrv  " & vbNewLine & _
         "         From actPayVisa1 PV1  " & vbNewLine & _
         "             Join actPay1 P1 On P1.acmYear=PV1.acmYear And P1.acmNo=IsNull(PV1.acmNoPrv, PV1.acmNo) " & vbNewLine & _
         "                 And P1.acpPayYear=PV1.acpPayYear And P1.acpPayNo=PV1.acpPayNo And P1.acpPayNoPrv=PV1.acpPayNoPrv " & vbNewLine & _
         "             Left Join actPayVisa PV On PV1.acmYear=PV.acmYear And PV1.acmNo=PV.acmNo And PV1.acvNo=PV.acvNo " & vbNewLine & _
         "                 And PV1.acmNo1=PV.acmNo1 And PV1.acvNo1=PV.acvNo1 And PV1.acmNo2=PV.acmNo2 And PV1.acvNo2=PV.acvNo2 " & vbNewLine & _
         "                 And PV1.acpPayYear=PV.acpPayYear And PV1.acpPayNo=PV.acpPayNo And PV1.acvSubNo=PV.acvSubNo " & vbNewLine & _
         "         Where PV1.acmYear=@parAcmYear And PV1.acmNo=@parAcmNo " & vbNewLine & _
         "             And IsNull(P1.acpPayYear1, P1.acpPayYear)=@parAcpPayYear And PV1.acpPayNoPrv=@parAcpPayNoPrv " & vbNewLine)
         ' Applies the same positive adjust-amount test to the sub-payment branch.
         If parAdjMoneyFlag Then
            .AppendLine(" And IsNull(PV1.acvAdjustMoney, 0) >0 ")
         End If
         ' Closes the derived table; the header joins and the outer Where refer to it by the alias
         ' DS.
         .Append(" ) DS" & vbNewLine)

         ' Headers are looked up through acmNoPrv when it is set. The A-prefix test runs once,
         ' after the union, on the resolved plan code from either branch.
         .Append( _
         "             Left Join actMain M On M.acmYear=DS.acmYear And M.acmNo=IsNull(DS.acmNoPrv, DS.acmNo) " & vbNewLine & _
         "             Left Join actMain1 M1 On M1.acmYear=DS.acmYear And M1.acmNo=IsNull(DS.acmNoPrv, DS.acmNo) And M1.acmNo1=DS.acmNo1" & vbNewLine & _
         "       Where (Not DS.acvPlanCode Like 'A%') " & vbNewLine & _
         "       Group By " & vbNewLine & _
         "         DS.acmYear, DS.acvPlanCode, DS.acvOutlayYear, DS.acvOutlayCode " & vbNewLine & _
         "       , DS.acvBgtSourceCode, DS.acvAccKind, DS.acvBizCode " & vbNewLine & _
         "       , DS.acvBgtDepCode, acmBgtDepCode   " & vbNewLine & _
         "       , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo) " & vbNewLine)
      End With

      Dim prmCol As New ParameterCollection
      prmCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
      prmCol.Add(New SqlParameter("@parAcmNo", parAcmNo))
      prmCol.Add(New SqlParameter("@parAcpPayYear", parAcpPayYear))
      prmCol.Add(New SqlParameter("@parAcpPayNoPrv", parAcpPayNoPrv))

      Return GetDBTable(strSQL.ToString, prmCol, parSqlCn, parSqlTrans)
   End Function

   ''' <summary>查詢計畫代碼是否分配預算(含月分配)</summary>
   ''' <param name="parBgtYear">年度</param>
   ''' <param name="parPlanCode">計畫代碼</param>
   ''' <param name="parOulCode">支用科目</param>
   ''' <param name="parAccKind">經費門</param>
   ''' <param name="parBgtSourCode">分配來源</param>
   ''' <param name="parSqlCn">凭報帳 Connection</param>
   ''' <param name="parSqlTrans">凭報帳 Transaction</param>
   ''' <returns>計畫代碼</returns>
   ''' <remarks>2018/01/12</remarks>
   Public Shared Function GetPlanHasMonthlyBudget _
                          (ByVal parBgtYear As Integer, ByVal parPlanCode As String, Optional ByVal parOulCode As String = Nothing, _
                           Optional ByVal parAccKind As String = Nothing, Optional ByVal parBgtSourCode As String = Nothing, _
                           Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing) As String
      ' fOYear starts at 0 and stays 0 unless a split finds a year prefix; the query filters on
      ' outlay year only when it ends up above 0.
      Dim fOYear As Integer
      Dim fOCode As String = parOulCode, fPCode As String

      '取得支出科目和計畫年度
      GetPlanCodeBySplitString(parPlanCode, fOYear, fPCode)

      '判斷預算代碼是否要分配支出科目(可能會細算)
      If fOYear = 0 AndAlso parOulCode IsNot Nothing Then
         ' The outlay code is split only when the plan code carried no year prefix; for example,
         ' parPlanCode 'P01' with parOulCode '12:C3' gives fOYear 12 and fOCode 'C3'. If the plan
         ' code did carry a year, fOCode stays the full parOulCode text.
         GetPlanCodeBySplitString(parOulCode, fOYear, fOCode)
      End If

      Dim prmCol As New ParameterCollection
      Dim strSQL As String

      ' Both Like tests put the parameter on the left, so a budget row matches when its stored
      ' code is a prefix of the given code: bgtPlanCode 'P0' matches @parPlanCode 'P01', but
      ' 'P012' does not. The join to bgtMonth keeps only budget rows that have month rows.
      strSQL = " Select Distinct bgtPlanCode " & _
               " From bgtBudget B" & _
               "  Join bgtMonth M ON B.bgtYear = M.bgtYear AND  B.bgtNo = M.bgtNo " & _
               " Where B.bgtYear =@parBgtYear And @parPlanCode Like bgtPlanCode + '%' "
      ' VB's <> against Nothing treats Nothing and an empty string alike, so either one skips this
      ' filter.
      If parOulCode <> Nothing Then
         strSQL &= " And @parOulCode Like bgtOutlayCode +'%' "
         ' The value bound is fOCode, the code part after any split, not the raw parOulCode that
         ' was tested above.
         prmCol.Add(DBSQLTool.GetSqlParameter("@parOulCode", fOCode, SqlDbType.VarChar))
      End If
      ' The year comes from whichever split produced it, the plan code's or the outlay code's.
      If fOYear > 0 Then
         strSQL &= " And bgtOutlayYear=@parOulYear "
         prmCol.Add(DBSQLTool.GetSqlParameter("@parOulYear", fOYear, SqlDbType.SmallInt))
      End If
      ' Account kind and budget source are exact-match filters, added only when given.
      If parAccKind <> Nothing Then
         strSQL &= " And bgtAccKind =@parAccKind "
         prmCol.Add(DBSQLTool.GetSqlParameter("@parAccKind", parAccKind, SqlDbType.VarChar))
      End If
      If parBgtSourCode <> Nothing Then
         strSQL &= " And bgtBgtSourceCode =@parBgtSourCode "
         prmCol.Add(DBSQLTool.GetSqlParameter("@parBgtSourCode", parBgtSourCode, SqlDbType.VarChar))
      End If

      ' These two parameters are added last; their order in the collection does not matter because
      ' parameters bind by name. fPCode is the plan code without any year prefix.
      prmCol.Add(DBSQLTool.GetSqlParameter("@parBgtYear", parBgtYear, SqlDbType.SmallInt))
      prmCol.Add(DBSQLTool.GetSqlParameter("@parPlanCode", fPCode, SqlDbType.VarChar))
      ' Select Distinct can match several prefixes, for example both 'P' and 'P0' for 'P01'; the
      ' single value GetDBVal hands back is converted with CStr.
      Return CStr(DBSQLTool.GetDBVal(strSQL, prmCol, parSqlCn, parSqlTrans))

   End Function

   ''' <summary>將傳入值轉換成支出科目和計畫代碼</summary>
   ''' <param name="parDataText">傳入值(A00C01)</param>
   ''' <param name="parOulYear">回傳值:支出年度</param>
   ''' <param name="parPlanCode">回傳值:計畫代碼</param>
   ''' <remarks>2018/01/03，整理自法規</remarks>
   Private Shared Sub GetPlanCodeBySplitString(ByVal parDataText As String, ByRef parOulYear As Integer, ByRef parPlanCode As String)

      ' A colon after the first character splits the text into year and code, so '12:P01' gives 12
      ' and 'P01'. With no colon, or a colon at position 0, the whole text becomes the code and
      ' parOulYear is left unchanged. Only the first two pieces are used, so '1:a:b' gives code
      ' 'a'; a non-numeric year part makes CInt throw.
      If parDataText.IndexOf(":") > 0 Then
         parOulYear = CInt(parDataText.Split(":"c)(0))
         parPlanCode = parDataText.Split(":"c)(1)
      Else
         parPlanCode = parDataText

      End If

   End Sub

   ''' <summary>取得最上層科目代碼</summary>
   ''' <param name="parOulYear">科目年度</param>
   ''' <param name="parOulCode">科目代碼</param>
   ''' <param name="parCn">Connection</param>
   ''' <param name="parSqlTrans">Transaction</param>
   Public Shared Function GetLevel1OulCode _
                          (parOulYear As Integer, parOulCode As String _
                          , Optional parCn As SqlConnection = Nothing _
                          , Optional parSqlTrans As SqlTransaction = Nothing _
                           ) As String
      Dim strSQL As String
      Dim isqlprm As IDataParameter

      ' Returns the level-1 outlay code in the code version equal to parOulYear whose value is a
      ' prefix of parOulCode; for example, level-1 'C' matches 'C301'.
      strSQL = _
      " Select oulOutlayCode From codOutlayCode Where codCodeVer=@parCodCodeVer And @parOulCode Like oulOutlayCode +'%' And oulLevel =1  "

      Dim prmCol As New ParameterCollection
      ' This constructor takes a type and size but no value, so each value is assigned after
      ' construction; both parameters pass size 0.
      isqlprm = New SqlParameter("@parCodCodeVer", SqlDbType.SmallInt, 0)
      isqlprm.Value = parOulYear
      prmCol.Add(isqlprm)
      isqlprm = New SqlParameter("@parOulCode", SqlDbType.VarChar, 0)
      isqlprm.Value = parOulCode
      prmCol.Add(isqlprm)

      ' The first column of the query result is converted with CStr and returned.
      Return CStr(DBSQLTool.GetDBVal(strSQL, prmCol, parCn, parSqlTrans))
   End Function

End Class
