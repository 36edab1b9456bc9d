' Reads, for one voucher, the distinct sets of budget codes its lines carry, at several tiers
' keyed by acmNo, acmNo1, acmNo2 and by payment numbers, and returns each set as a DataTable row.
' Each query method has a short overload that forwards with parAdjMoneyFlag False. The long form
' builds the SQL in a StringBuilder, adds only Integer parameters, and hands the text, parameters,
' connection and transaction to GetDBTable. Most queries left-join the chkActBgtCode rule table so
' that a fitting rule can replace a line's codes in the output. The second-tier query instead
' drops effective plan codes beginning with 'A'. The methods share no state and can be called in
' any order.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports MyDBTools.DBBaseTool
Imports MyDBTools.DBSQLTool
Imports MyWebTools.HtmlTool
Imports MyExtensionsTools.StringTool
Imports MyLibrary.CheckObject

Imports BL.Budget.BIZ

Public Class chkActBgtCode

#Region "GetSelectSql"
    Public Shared Function GetSelectDT()

    End Function

    Public Shared Function GetSelectSql()
        Dim sb As New StringBuilder

        With sb
        End With
    End Function
#End Region

#Region "Save_chkActBgtCode"


    ''' <summary>
    ''' Forwards with parAdjMoneyFlag False, so every actVisa line of the voucher is read.
    ''' </summary>
    Public Shared Function GetActVisaDT(parAcmYear As Integer, parAcmNo As Integer,
                                 Optional parSqlCn As SqlConnection = Nothing,
                                 Optional parSqlTrans As SqlTransaction = Nothing) As DataTable

        Return GetActVisaDT(parAcmYear, parAcmNo, False, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    ''' Returns one row per distinct code set built from the voucher's actVisa lines and the rules
    ''' that fit them. A line that fits two rules with different overrides yields two rows. A line
    ''' that fits none yields one row with its own codes.
    ''' </summary>
    Public Shared Function GetActVisaDT(parAcmYear As Integer, parAcmNo As Integer,
                                     parAdjMoneyFlag As Boolean,
                                     Optional parSqlCn As SqlConnection = Nothing,
                                     Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Dim sb As New StringBuilder
        With sb
            ' Distinct folds together lines, or line and rule pairs, that end up with identical
            ' output values.
            .AppendLine(" Select Distinct ")
            ' Where a rule matched, its set fields replace the line's values in the output. A rule
            ' field left NULL or empty (0 for the outlay year), the wildcard of the match below,
            ' leaves the line's value in place, here and at the other levels.
            .AppendLine("         ISNULL(C.codCodeVer,      V.acmYear) AS acmYear")
            .AppendLine("       , ISNULL(NULLIF(C.chkAccKind, ''),      V.acvAccKind) AS acvAccKind")
            .AppendLine("       , ISNULL(NULLIF(C.chkBgtSourCode, ''),  V.acvBgtSourceCode) AS acvBgtSourceCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkBgtDepCode, ''),   V.acvBgtDepCode) AS acvBgtDepCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkBizCode, ''),      V.acvBizCode) AS acvBizCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulYear, 0),      V.acvOutlayYear) AS acvOutlayYear")
            .AppendLine("       , ISNULL(NULLIF(C.chkPlanCode, ''),     V.acvPlanCode) AS acvPlanCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulCode, ''),      V.acvOutlayCode) AS acvOutlayCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkPlanCodePN, ''),   V.acvPlanCodePN) AS acvPlanCodePN")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulCodePN, ''),    V.acvOutlayCodePN) AS acvOutlayCodePN")
            ' Budget unit: the rule's chkBgtUnitNo, else the voucher's acmBgtUnitNo, else its
            ' acmWorkUnitNo. Unlike the code fields, chkBgtUnitNo and chkWorkUnitNo are not passed
            ' through NULLIF, so only NULL falls back to the voucher's unit. An empty string from
            ' a rule is returned as it is.
            .AppendLine("       , IsNull(C.chkBgtUnitNo ,IsNull(acmBgtUnitNo, acmWorkUnitNo)) As acmBgtDepCode ")
            .AppendLine("       , IsNull(C.chkWorkUnitNo, acmWorkUnitNo) As acmWorkUnitNo ")
            ' Inner join, so an actVisa line with no actMain record of the same year and number is
            ' not returned at all.
            .AppendLine("       From (actVisa V Join actMain M On M.acmYear=V.acmYear And M.acmNo=V.acmNo )")
            ' The 1=1 opens the condition list so that every following test is an And. Every rule
            ' row passing all tests joins, so one line can pair with several rules.
            .AppendLine("            Left Join chkActBgtCode C On 1=1")
            ' Only rules of stage 'M' (or of no stage) join. A line that no rule of its stage fits keeps
            ' its own codes.
            .AppendLine("            And (C.chkActStage Is Null Or C.chkActStage = 'M') ")
            ' A NULL codCodeVer fits any year; otherwise it must equal the line's year. For this
            ' reason the acmYear output above always equals the line's own year.
            .AppendLine("            And        V.acmYear=IsNull(C.codCodeVer, V.acmYear)  ")

            ' Exact match on outlay year. A rule year of 0 or NULL turns the right side into the
            ' line's own year. The outer ISNULL(...,0) makes a NULL line year compare as 0=0,
            ' which holds, rather than NULL=NULL, which does not. Example: rule 0 and line NULL
            ' give 0=0, so the rule fits.
            .AppendLine("            AND ISNULL(V.acvOutlayYear, 0)=ISNULL(ISNULL(NULLIF(C.chkOulYear, 0), V.acvOutlayYear), 0)")
            ' Prefix match: a rule plan code 'AB' becomes the pattern 'AB%', which 'AB123' fits
            ' and 'AC1' does not. An empty rule code makes the pattern the line's own code plus
            ' '%'.
            .AppendLine("            AND ISNULL(V.acvPlanCode, '') LIKE ISNULL(ISNULL(NULLIF(C.chkPlanCode, ''), V.acvPlanCode), '')+'%'")
            .AppendLine("            AND ISNULL(V.acvOutlayCode, '') LIKE ISNULL(ISNULL(NULLIF(C.chkOulCode, ''), V.acvOutlayCode), '')+'%'")
            .AppendLine("            AND ISNULL(V.acvPlanCodePN, '') LIKE ISNULL(ISNULL(NULLIF(C.chkPlanCodePN, ''), V.acvPlanCodePN), '')+'%'")
            .AppendLine("            AND ISNULL(V.acvOutlayCodePN, '') LIKE ISNULL(ISNULL(NULLIF(C.chkOulCodePN, ''), V.acvOutlayCodePN), '')+'%'")
            ' The remaining four fields need exact equality. ISNULL(...,'') on both sides lets a
            ' NULL line code equal itself when the rule leaves that field empty.
            .AppendLine("            AND ISNULL(V.acvBizCode, '')=ISNULL(ISNULL(NULLIF(C.chkBizCode, ''), V.acvBizCode), '')")
            .AppendLine("            AND ISNULL(V.acvBgtSourceCode, '')=ISNULL(ISNULL(NULLIF(C.chkBgtSourCode, ''), V.acvBgtSourceCode), '')")
            .AppendLine("            AND ISNULL(V.acvAccKind, '')=ISNULL(ISNULL(NULLIF(C.chkAccKind, ''), V.acvAccKind), '')")
            .AppendLine("            AND ISNULL(V.acvBgtDepCode, '')=ISNULL(ISNULL(NULLIF(C.chkBgtDepCode, ''), V.acvBgtDepCode), '')")
            ' The Where fixes which voucher's lines are read. The join conditions above only
            ' decide which rules attach to them.
            .AppendLine("       Where V.acmYear=@parAcmYear And V.acmNo=@parAcmNo")

            ' With the flag set, 1=2 is appended. No row passes it, so the caller gets an empty
            ' table with the same columns from this tier.
            If parAdjMoneyFlag Then
                .AppendLine("        And 1=2 ")
            End If
        End With

        ' Both parameters are named in the Where clause and passed as Integer values.
        Dim paramCol As New ParameterCollection
        paramCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
        paramCol.Add(New SqlParameter("@parAcmNo", parAcmNo)) '單號

        ' The connection and transaction are handed to GetDBTable as received. When the caller
        ' omits them, they are Nothing.
        Return GetDBTable(sb.ToString, paramCol, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    ''' Forwards with parAdjMoneyFlag False, so no adjust-money filter is added.
    ''' </summary>
    Public Shared Function GetActVisa1DT(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer,
                                 Optional parSqlCn As SqlConnection = Nothing,
                                 Optional parSqlTrans As SqlTransaction = Nothing) As DataTable

        Return GetActVisa1DT(parAcmYear, parAcmNo, parAcmNo1, False, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    ''' Reads the lines of one actMain1 record, given by year, acmNo and acmNo1. Each code falls
    ''' back field by field to the matching actVisa line, and rules of stage 'M1' are then applied.
    ''' </summary>
    Public Shared Function GetActVisa1DT(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer,
                                     parAdjMoneyFlag As Boolean,
                                     Optional parSqlCn As SqlConnection = Nothing,
                                     Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Dim sb As New StringBuilder
        With sb
            ' The output year is the line's own acmYear, not the rule's codCodeVer as in the
            ' actVisa query.
            .AppendLine("   SELECT Distinct ")
            .AppendLine("   V1.acmYear  ")
            ' Three-way fallback: a non-empty rule value, else the actVisa1 value, else the
            ' actVisa value. Example: rule '', V1 NULL and V 'K' give 'K'.
            .AppendLine("   , IsNull(NULLIF(C.chkAccKind, ''),      IsNull(V1.acvAccKind,       V.acvAccKind))		As acvAccKind   ")
            .AppendLine("   , IsNull(NULLIF(C.chkBgtSourCode, ''),  IsNull(V1.acvBgtSourceCode, V.acvBgtSourceCode))	As acvBgtSourceCode   ")
            .AppendLine("   , IsNull(NULLIF(C.chkBgtDepCode, ''),   IsNull(V1.acvBgtDepCode,	  V.acvBgtDepCode))	As acvBgtDepCode   ")
            .AppendLine("   , IsNull(NULLIF(C.chkBizCode, ''),      IsNull(V1.acvBizCode,       V.acvBizCode))		As acvBizCode   ")
            .AppendLine("   , IsNull(NULLIF(C.chkOulYear, 0),      IsNull(V1.acvOutlayYear,	  V.acvOutlayYear))		As acvOutlayYear   ")
            .AppendLine("   , IsNull(NULLIF(C.chkPlanCode, ''),     IsNull(V1.acvPlanCode,	  V.acvPlanCode))		As acvPlanCode  ")
            .AppendLine("   , IsNull(NULLIF(C.chkOulCode, ''),      IsNull(V1.acvOutlayCode,	  V.acvOutlayCode))		As acvOutlayCode  ")
            .AppendLine("   , IsNull(NULLIF(C.chkPlanCodePN, ''),   IsNull(V1.acvPlanCodePN,	  V.acvPlanCodePN))		As acvPlanCodePN  ")
            .AppendLine("   , IsNull(NULLIF(C.chkOulCodePN, ''),    IsNull(V1.acvOutlayCodePN,	  V.acvOutlayCodePN))		As acvOutlayCodePN  ")
            ' Budget unit: the rule's unit, else the actMain1 budget or work unit, else the
            ' actMain budget or work unit. An empty rule value is not converted to NULL here.
            .AppendLine("   , IsNull(C.chkBgtUnitNo,    IsNull(IsNull(V1.acmBgtDepCode, V1.acmWorkUnitNo), IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo))) As acmBgtDepCode   ")
            .AppendLine("   , IsNull(C.chkWorkUnitNo,   IsNull(V1.acmWorkUnitNo, M.acmWorkUnitNo)) As acmWorkUnitNo  ")
            .AppendLine("   FROM  ")
            .AppendLine("     ( ")
            ' The inner query pairs each actMain1 header with its actVisa1 lines. A line whose
            ' acmNoPrv is set attaches to the header with that number rather than to its own
            ' acmNo.
            .AppendLine("           SELECT  ")
            .AppendLine("           IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo) AS acmBgtDepCode ")
            .AppendLine("           , M1.acmWorkUnitNo ")
            .AppendLine("           , V1.* ")
            .AppendLine("           FROM  ")
            .AppendLine("           	actMain1 M1  ")
            ' The year parameter is repeated on both tables inside the join, as well as in the
            ' Where below.
            .AppendLine("           		JOIN actVisa1 V1 ON M1.acmYear=@parAcmYear AND V1.acmYear=@parAcmYear   ")
            .AppendLine("            			AND M1.acmYear=V1.acmYear AND M1.acmNo=ISNULL(V1.acmNoPrv, V1.acmNo)  ")
            .AppendLine("           			AND M1.acmNo1=V1.acmNo1  ")
            ' Only the header given by all three keys is read.
            .AppendLine("           WHERE M1.acmYear=@parAcmYear AND M1.acmNo=@parAcmNo AND M1.acmNo1=@parAcmNo1 ")
            ' With the flag set, only lines with acvAdjustMoney above 0 are kept; a NULL amount
            ' counts as 0 and is dropped.
            If parAdjMoneyFlag Then
                .AppendLine(" And IsNull(V1.acvAdjustMoney,0) >0 ")
            End If
            .AppendLine("     ) V1 ")
            ' Left join, so a missing actMain record leaves M NULL. The unit fallback then ends at
            ' NULL when actMain1 gives nothing either.
            .AppendLine("     LEFT JOIN actMain M ON M.acmYear=V1.acmYear AND M.acmNo=ISNULL(V1.acmNoPrv, V1.acmNo) ")
            ' The actVisa line with the same year, number and line number. When it is absent, its
            ' columns are NULL and every fallback stops at the actVisa1 value.
            .AppendLine("     LEFT JOIN actVisa V ON V.acmYear=V1.acmYear AND V.acmNo=V1.acmNo AND V.acvNo=V1.acvNo ")
            .AppendLine("       Left Join chkActBgtCode C On 1=1")
            ' Only rules of stage 'M1' (or of no stage) join. A line that no rule of its stage fits keeps
            ' its own codes.
            .AppendLine("            And (C.chkActStage Is Null Or C.chkActStage = 'M1') ")
            ' This test reads V.acmYear. When no actVisa line matched, that value is NULL, so the
            ' test never holds and no rule attaches to the line.
            .AppendLine("            And                                    V.acmYear               =       IsNull(C.codCodeVer, V.acmYear)  ")

            ' The same match rules as in the actVisa query, applied to the merged value: the
            ' actVisa1 field, else the actVisa field.
            .AppendLine("            AND ISNULL(IsNull(V1.acvOutlayYear,	V.acvOutlayYear), 0)    =       IsNull(IsNull(NULLIF(C.chkOulYear, 0),      IsNull(V1.acvOutlayYear,	V.acvOutlayYear)), 0)")
            .AppendLine("            AND ISNULL(IsNull(V1.acvPlanCode,	    V.acvPlanCode), '')     LIKE    IsNull(IsNull(NULLIF(C.chkPlanCode, ''),    IsNull(V1.acvPlanCode,	    V.acvPlanCode)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(V1.acvOutlayCode,    V.acvOutlayCode), '')   LIKE    IsNull(IsNull(NULLIF(C.chkOulCode, ''),     IsNull(V1.acvOutlayCode,    V.acvOutlayCode)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(V1.acvPlanCodePN,	V.acvPlanCodePN), '')   LIKE    IsNull(IsNull(NULLIF(C.chkPlanCodePN, ''),  IsNull(V1.acvPlanCodePN,	V.acvPlanCodePN)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(V1.acvOutlayCodePN,	V.acvOutlayCodePN), '') LIKE    IsNull(IsNull(NULLIF(C.chkOulCodePN, ''),   IsNull(V1.acvOutlayCodePN,	V.acvOutlayCodePN)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(V1.acvBizCode,       V.acvBizCode), '')      =       IsNull(IsNull(NULLIF(C.chkBizCode, ''),     IsNull(V1.acvBizCode,       V.acvBizCode)), '')")
            .AppendLine("            AND ISNULL(IsNull(V1.acvBgtSourceCode, V.acvBgtSourceCode), '')=       IsNull(IsNull(NULLIF(C.chkBgtSourCode, ''), IsNull(V1.acvBgtSourceCode, V.acvBgtSourceCode)), '')")
            .AppendLine("            AND ISNULL(IsNull(V1.acvAccKind,       V.acvAccKind), '')      =       IsNull(IsNull(NULLIF(C.chkAccKind, ''),     IsNull(V1.acvAccKind,       V.acvAccKind)), '')")
            .AppendLine("            AND ISNULL(IsNull(V1.acvBgtDepCode,    V.acvBgtDepCode), '')   =       IsNull(IsNull(NULLIF(C.chkBgtDepCode, ''),  IsNull(V1.acvBgtDepCode,	V.acvBgtDepCode)), '')")


            ' Where 1=1 leaves a place to append further And conditions. All row filtering happens
            ' in the inner query.
            .AppendLine("     Where 1=1 ")

        End With

        ' The three keys of the actMain1 header are passed as Integer parameters.
        Dim paramCol As New ParameterCollection
        paramCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
        paramCol.Add(New SqlParameter("@parAcmNo", parAcmNo)) '單號
        paramCol.Add(New SqlParameter("@parAcmNo1", parAcmNo1)) '單號

        Return GetDBTable(sb.ToString, paramCol, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    ''' Forwards with parAdjMoneyFlag False, so adjust money is not checked.
    ''' </summary>
    Public Shared Function GetActVisa2DT(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAcmNo2 As Integer,
                                 Optional parSqlCn As SqlConnection = Nothing,
                                 Optional parSqlTrans As SqlTransaction = Nothing) As DataTable

        Return GetActVisa2DT(parAcmYear, parAcmNo, parAcmNo1, parAcmNo2, False, parSqlCn, parSqlTrans)
    End Function
   
    ''' <summary>
    '''     依計畫檢核欄位共用性最大得道set
    ''' </summary>
    ''' <param name="parAcmYear">執行(審核)年度</param> 
    ''' <param name="parAcmNo">傳票號碼</param> 
    ''' <param name="parSqlCn">資料連鎖</param> 
    ''' <param name="parSqlTrans">連鎖transaction</param> 
    ''' <param name="parAcmNo1">第一層傳票號碼</param>
    ''' <param name="parAcmNo2">第二層傳票號碼</param>  
    ''' <param name="parAdjMoneyFlag">僅取調整金額大於0者</param>
    ''' <remarks>僅帶回非A開頭計畫之相關欄位</remarks>
    Public Shared Function GetActVisa2DT(parAcmYear As Integer, parAcmNo As Integer, parAcmNo1 As Integer, parAcmNo2 As Integer,
                                         parAdjMoneyFlag As Boolean,
                                         Optional parSqlCn As SqlConnection = Nothing,
                                         Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Dim sb As New StringBuilder
        With sb
            ' No rule table is joined here. Each code is the actVisa2 value, else the actVisa1
            ' value, else the actVisa value, and Distinct folds identical sets.
            .AppendLine("  Select Distinct  ")
            .AppendLine("                  V2.acmYear  ")
            .AppendLine("      , IsNull(V2.acvPlanCode,      IsNull(V1.acvPlanCode,	  V.acvPlanCode))		As acvPlanCode  ")
            .AppendLine("      , IsNull(V2.acvOutlayYear,    IsNull(V1.acvOutlayYear,	  V.acvOutlayYear))		As acvOutlayYear   ")
            .AppendLine("      , IsNull(V2.acvOutlayCode,    IsNull(V1.acvOutlayCode,	  V.acvOutlayCode))		As acvOutlayCode  ")
            .AppendLine("      , IsNull(V2.acvBgtSourceCode, IsNull(V1.acvBgtSourceCode, V.acvBgtSourceCode))	As acvBgtSourceCode   ")
            .AppendLine("      , IsNull(V2.acvAccKind,		  IsNull(V1.acvAccKind,       V.acvAccKind))		As acvAccKind   ")
            .AppendLine("      , IsNull(V2.acvBizCode,       IsNull(V1.acvBizCode,       V.acvBizCode))		As acvBizCode   ")
            .AppendLine("      , IsNull(V2.acvBgtDepCode, IsNull(V1.acvBgtDepCode,		  V.acvBgtDepCode))		As acvBgtDepCode   ")
            ' Budget unit: the actMain1 budget unit or work unit, else the actMain budget unit or
            ' work unit.
            .AppendLine("      , IsNull(IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo), IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) As acmBgtDepCode   ")
            .AppendLine("      , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo) As acmWorkUnitNo  ")
            .AppendLine("   FROM  ")
            .AppendLine("      ( ")
            ' The inner query pairs actMain2 headers with their actVisa2 lines, using acmNoPrv in
            ' place of acmNo when set. It keeps only the header given by the four keys.
            .AppendLine("      	    SELECT  ")
            .AppendLine("      	    	V2.* ")
            .AppendLine("      	    FROM actMain2 M2 JOIN actVisa2 V2 ON M2.acmYear=V2.acmYear  ")
            .AppendLine("      	    AND M2.acmNo=ISNULL(V2.acmNoPrv, V2.acmNo)  ")
            .AppendLine("      	    AND M2.acmNo1=V2.acmNo1 AND M2.acmNo2=V2.acmNo2 ")
            .AppendLine("      	    WHERE M2.acmYear=@parAcmYear AND M2.acmNo=@parAcmNo And M2.acmNo1=@parAcmNo1 And M2.acmNo2=@parAcmNo2  ")
            ' With the flag set, only lines with acvAdjustMoney above 0 are kept; a NULL amount
            ' counts as 0.
            If parAdjMoneyFlag Then
                .AppendLine(" And IsNull(V2.acvAdjustMoney,0) >0 ")
            End If
            .AppendLine("      ) V2 ")
            .AppendLine("      LEFT JOIN actMain M ON M.acmYear=V2.acmYear AND M.acmNo=ISNULL(V2.acmNoPrv, V2.acmNo) ")
            ' The actMain1 record is found through acmNoPrv and acmNo1Prv when those are set, else
            ' through acmNo and acmNo1.
            .AppendLine("      LEFT JOIN actMain1 M1 ON M1.acmYear=V2.acmYear AND M1.acmNo=ISNULL(V2.acmNoPrv, V2.acmNo) AND M1.acmNo1=ISNULL(V2.acmNo1Prv, V2.acmNo1) ")
            ' The actVisa and actVisa1 lines are matched on their line numbers. A missing row
            ' leaves its columns NULL, so the fallback skips that tier.
            .AppendLine("      LEFT JOIN actVisa V ON V.acmYear=V2.acmYear AND V.acmNo=V2.acmNo AND V.acvNo=V2.acvNo ")
            .AppendLine("      LEFT JOIN actVisa1 V1 ON V1.acmYear=V2.acmYear AND V1.acmNo=V2.acmNo AND V1.acvNo=V2.acvNo AND V1.acmNo1=V2.acmNo1 AND V1.acvNo1=V2.acvNo1 ")

            .AppendLine("     Where 1=1 ")
            ' Drops rows whose effective plan code starts with 'A'. Example: 'A01' is dropped and
            ' 'B01' kept. When the effective plan code is NULL, NOT (NULL LIKE 'A%') is unknown,
            ' so that row is dropped as well.
            .AppendLine("     And ( Not IsNull(V2.acvPlanCode,      IsNull(V1.acvPlanCode,	  V.acvPlanCode)) Like 'A%' )")
        End With

        ' The four keys of the actMain2 header are passed as Integer parameters.
        Dim paramCol As New ParameterCollection
        paramCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
        paramCol.Add(New SqlParameter("@parAcmNo", parAcmNo)) '單號
        paramCol.Add(New SqlParameter("@parAcmNo1", parAcmNo1)) '單號
        paramCol.Add(New SqlParameter("@parAcmNo2", parAcmNo2)) '單號

        Return GetDBTable(sb.ToString, paramCol, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    ''' Forwards with parAdjMoneyFlag False, so every payment line is read.
    ''' </summary>
    Public Shared Function GetActPayVisaDT(parAcmYear As Integer, parAcmNo As Integer, parAcpPayYear As Integer, parAcpPayNo As Integer,
                                 Optional parSqlCn As SqlConnection = Nothing,
                                 Optional parSqlTrans As SqlTransaction = Nothing) As DataTable

        Return GetActPayVisaDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, False, parSqlCn, parSqlTrans)
    End Function
    ''' <summary>
    '''     取得付款傳票明細
    ''' </summary>
    ''' <param name="parAcmYear">執行(審核)年度</param> 
    ''' <param name="parAcmNo">傳票號碼</param>
    ''' <param name="parAcpPayYear">付款憑單年度</param>
    ''' <param name="parAcpPayNo">付款憑單單號</param>
    ''' <param name="parSqlCn">資料連鎖</param> 
    ''' <param name="parSqlTrans">連鎖transaction</param> 
    ''' <returns>datatable</returns>
    Public Shared Function GetActPayVisaDT(parAcmYear As Integer, parAcmNo As Integer, parAcpPayYear As Integer, parAcpPayNo As Integer,
                                     parAdjMoneyFlag As Boolean,
                                     Optional parSqlCn As SqlConnection = Nothing,
                                     Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Dim sb As New StringBuilder
        With sb
            ' Lists distinct code sets of one payment's actPayVisa lines, with rules of stage 'P'
            ' applied in the same way as in the actVisa query.
            .AppendLine(" Select Distinct ")
            .AppendLine("         ISNULL(C.codCodeVer,      PV.acmYear)             AS acmYear")
            .AppendLine("       , ISNULL(NULLIF(C.chkAccKind, ''),      PV.acvAccKind)          AS acvAccKind")
            .AppendLine("       , ISNULL(NULLIF(C.chkBgtSourCode, ''),  PV.acvBgtSourceCode)    AS acvBgtSourceCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkBgtDepCode, ''),   PV.acvBgtDepCode)       AS acvBgtDepCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkBizCode, ''),      PV.acvBizCode)          AS acvBizCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulYear, 0),      PV.acvOutlayYear)       AS acvOutlayYear")
            .AppendLine("       , ISNULL(NULLIF(C.chkPlanCode, ''),     PV.acvPlanCode)         AS acvPlanCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulCode, ''),      PV.acvOutlayCode)       AS acvOutlayCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkPlanCodePN, ''),   PV.acvPlanCodePN)       AS acvPlanCodePN")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulCodePN, ''),    PV.acvOutlayCodePN)     AS acvOutlayCodePN")
            ' Budget unit: the rule's unit, else the actMain budget unit, else its work unit. Only
            ' a NULL rule value falls back.
            .AppendLine("       , IsNull(C.chkBgtUnitNo ,IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo)) As acmBgtDepCode ")
            .AppendLine("       , IsNull(C.chkWorkUnitNo, M.acmWorkUnitNo)            As acmWorkUnitNo ")
            .AppendLine("       From actPayVisa PV  ")
            ' Inner join to the actPay header, matched on year, payment year and payment number.
            ' The header's acmNo must equal the line's acmNoPrv when set, else its acmNo. Lines
            ' without a header are dropped.
            .AppendLine("           Join actPay P On  P.acmYear=@parAcmYear And PV.acmYear=@parAcmYear ")
            .AppendLine("                   And P.acmYear=PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) ")
            .AppendLine("                   And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo ")
            ' The actMain record is reached through the header's acmNo, so a line carried from a
            ' prior number uses that number's actMain record.
            .AppendLine("           Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo ")
            .AppendLine("           Left Join actMain1 M1 On M1.acmYear=P.acmYear And M1.acmNo=P.acmNo ")
            .AppendLine("       Left Join chkActBgtCode C On 1=1")
            ' Only rules of stage 'P' (or of no stage) join. A line that no rule of its stage fits keeps
            ' its own codes.
            .AppendLine("            And (C.chkActStage Is Null Or C.chkActStage = 'P') ")
            ' A NULL codCodeVer fits any year, so the output acmYear always equals PV.acmYear.
            .AppendLine("            And        PV.acmYear              =       IsNull(C.codCodeVer, PV.acmYear)  ")

            ' The same match rules as in the actVisa query: exact match for outlay year and for
            ' the last four fields, prefix LIKE for the plan and outlay codes.
            .AppendLine("            AND ISNULL(PV.acvOutlayYear, 0)    =       IsNull(IsNull(NULLIF(C.chkOulYear, 0),      PV.acvOutlayYear), 0)")
            .AppendLine("            AND ISNULL(PV.acvPlanCode, '')     LIKE    IsNull(IsNull(NULLIF(C.chkPlanCode, ''),    PV.acvPlanCode), '')+'%'")
            .AppendLine("            AND ISNULL(PV.acvOutlayCode, '')   LIKE    IsNull(IsNull(NULLIF(C.chkOulCode, ''),     PV.acvOutlayCode), '')+'%'")
            .AppendLine("            AND ISNULL(PV.acvPlanCodePN, '')   LIKE    IsNull(IsNull(NULLIF(C.chkPlanCodePN, ''),  PV.acvPlanCodePN), '')+'%'")
            .AppendLine("            AND ISNULL(PV.acvOutlayCodePN, '') LIKE    IsNull(IsNull(NULLIF(C.chkOulCodePN, ''),   PV.acvOutlayCodePN), '')+'%'")
            .AppendLine("            AND ISNULL(PV.acvBizCode, '')      =       IsNull(IsNull(NULLIF(C.chkBizCode, ''),     PV.acvBizCode), '')")
            .AppendLine("            AND ISNULL(PV.acvBgtSourceCode, '')=       IsNull(IsNull(NULLIF(C.chkBgtSourCode, ''), PV.acvBgtSourceCode), '')")
            .AppendLine("            AND ISNULL(PV.acvAccKind, '')      =       IsNull(IsNull(NULLIF(C.chkAccKind, ''),     PV.acvAccKind), '')")
            .AppendLine("            AND ISNULL(PV.acvBgtDepCode, '')   =       IsNull(IsNull(NULLIF(C.chkBgtDepCode, ''),  PV.acvBgtDepCode), '')")
            ' Unlike the join to actPay, this test compares PV.acmNo directly with the parameter.
            .AppendLine("       Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo ")
            .AppendLine("           And PV.acpPayYear=@parAcpPayYear And PV.acpPayNo=@parAcpPayNo ")
            ' With the flag set, only payment lines with acvAdjustMoney above 0 are kept; NULL
            ' counts as 0.
            If parAdjMoneyFlag Then
                .AppendLine("            And IsNull(PV.acvAdjustMoney,0) > 0 ")
            End If
        End With

        ' The voucher and payment keys are passed as Integer parameters.
        Dim paramCol As New ParameterCollection
        paramCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
        paramCol.Add(New SqlParameter("@parAcmNo", parAcmNo)) '單號
        paramCol.Add(New SqlParameter("@parAcpPayYear", parAcpPayYear))
        paramCol.Add(New SqlParameter("@parAcpPayNo", parAcpPayNo)) '單號

        Return GetDBTable(sb.ToString, paramCol, parSqlCn, parSqlTrans)
    End Function


    ''' <summary>
    ''' Forwards with parAdjMoneyFlag False, so adjust money is not checked.
    ''' </summary>
    Public Shared Function GetActPayVisa1DT(parAcmYear As Integer, parAcmNo As Integer, parAcpPayYear As Integer, parAcpPayNo As Integer, parAcpPayNo1 As Integer,
                                 Optional parSqlCn As SqlConnection = Nothing,
                                 Optional parSqlTrans As SqlTransaction = Nothing) As DataTable

        Return GetActPayVisa1DT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parAcpPayNo1, False, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    '''     取得付款傳票第一層明細
    ''' </summary>
    ''' <param name="parAcmYear">執行(審核)年度</param> 
    ''' <param name="parAcmNo">傳票號碼</param>
    ''' <param name="parAcpPayYear">付款憑單年度</param>
    ''' <param name="parAcpPayNo">付款憑單單號</param>
    ''' <param name="parAcpPayNo1">付款憑單單號-第一層</param>
    ''' <param name="parSqlCn">資料連鎖</param> 
    ''' <param name="parSqlTrans">連鎖transaction</param> 
    ''' <returns>datatable</returns>
    Public Shared Function GetActPayVisa1DT(parAcmYear As Integer, parAcmNo As Integer, parAcpPayYear As Integer, parAcpPayNo As Integer, parAcpPayNo1 As Integer,
                                     parAdjMoneyFlag As Boolean,
                                     Optional parSqlCn As SqlConnection = Nothing,
                                     Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Dim sb As New StringBuilder
        With sb
            ' Lists distinct code sets of one payment sub-record's actPayVisa1 lines. Each field
            ' falls back to the matching actPayVisa line, and rules of stage 'P1' are applied.
            .AppendLine(" Select Distinct ")
            .AppendLine("           PV1.acmYear ")
            .AppendLine("       , IsNull(NULLIF(C.chkAccKind, ''),      IsNull(PV1.acvAccKind, PV.acvAccKind)) As acvAccKind ")
            .AppendLine("       , IsNull(NULLIF(C.chkBgtSourCode, ''),  IsNull(PV1.acvBgtSourceCode, PV.acvBgtSourceCode)) As acvBgtSourceCode ")
            .AppendLine("       , IsNull(NULLIF(C.chkBgtDepCode, ''),   IsNull(PV1.acvBgtDepCode, PV.acvBgtDepCode)) As acvBgtDepCode ")
            .AppendLine("       , IsNull(NULLIF(C.chkBizCode, ''),      IsNull(PV1.acvBizCode, PV.acvBizCode)) As acvBizCode ")
            .AppendLine("       , IsNull(NULLIF(C.chkOulYear, 0),      IsNull(PV1.acvOutlayYear, PV.acvOutlayYear)) As acvOutlayYear ")
            .AppendLine("       , IsNull(NULLIF(C.chkPlanCode, ''),     IsNull(PV1.acvPlanCode, PV.acvPlanCode)) As acvPlanCode")
            .AppendLine("       , IsNull(NULLIF(C.chkOulCode, ''),      IsNull(PV1.acvOutlayCode, PV.acvOutlayCode)) As acvOutlayCode ")
            .AppendLine("       , IsNull(NULLIF(C.chkPlanCodePN, ''),   IsNull(PV1.acvPlanCodePN, PV.acvPlanCodePN)) As acvPlanCodePN")
            .AppendLine("       , IsNull(NULLIF(C.chkOulCodePN, ''),    IsNull(PV1.acvOutlayCodePN, PV.acvOutlayCodePN)) As acvOutlayCodePN ")
            ' Budget unit: the rule's unit, else the actMain1 budget or work unit, else the
            ' actMain budget or work unit.
            .AppendLine("       , IsNull(C.chkBgtUnitNo,    IsNull(IsNull(M1.acmBgtUnitNo, M1.acmWorkUnitNo), IsNull(M.acmBgtUnitNo, M.acmWorkUnitNo))) As acmBgtDepCode ")
            .AppendLine("       , IsNull(C.chkWorkUnitNo,   IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo )) As acmWorkUnitNo  ")
            .AppendLine("       From actPayVisa1 PV1  ")
            ' Inner join to the actPay1 header on year, payment year and both payment numbers. The
            ' header's acmNo matches the line's acmNoPrv when set.
            .AppendLine("           Join actPay1 P1 On P1.acmYear=@parAcmYear And PV1.acmYear=@parAcmYear ")
            .AppendLine("               And P1.acmYear=PV1.acmYear And P1.acmNo=IsNull(PV1.acmNoPrv, PV1.acmNo) ")
            .AppendLine("               And P1.acpPayYear=PV1.acpPayYear And P1.acpPayNo=PV1.acpPayNo ")
            .AppendLine("               And P1.acpPayNo1=PV1.acpPayNo1 ")
            ' The adjust-money test sits in the inner join's condition. For an inner join it
            ' removes rows just as a Where would.
            If parAdjMoneyFlag Then
                .AppendLine(" And IsNull(PV1.acvAdjustMoney,0)>0 ")
            End If
            ' The actPayVisa line must agree on every key column, acvSubNo included. A NULL in any
            ' of them on either side means no match, and then only PV1 values are used.
            .AppendLine("           Left Join actPayVisa PV On PV1.acmYear=PV.acmYear And PV1.acmNo=PV.acmNo And PV1.acvNo=PV.acvNo ")
            .AppendLine("                                  And PV1.acmNo1=PV.acmNo1 And PV1.acvNo1=PV.acvNo1  And PV1.acmNo2=PV.acmNo2 And PV1.acvNo2=PV.acvNo2  ")
            .AppendLine("                                   And PV1.acpPayYear=PV.acpPayYear And PV1.acpPayNo=PV.acpPayNo And PV1.acvSubNo=PV.acvSubNo ")
            .AppendLine("           Left Join actMain M On M.acmYear=P1.acmYear And M.acmNo=P1.acmNo ")
            ' The actMain1 record is reached through the header's acmNo and the line's own acmNo1.
            .AppendLine("           Left Join actMain1 M1 On M1.acmYear=P1.acmYear And M1.acmNo=P1.acmNo And M1.acmNo1=PV1.acmNo1")
            .AppendLine("       Left Join chkActBgtCode C On 1=1")
            ' Only rules of stage 'P1' (or of no stage) join. A line that no rule of its stage fits keeps
            ' its own codes.
            .AppendLine("            And (C.chkActStage Is Null Or C.chkActStage = 'P1') ")
            ' Left side: the PV1 year, else the PV year, else 0. Right side: the rule's
            ' codCodeVer, else the PV1 year.
            .AppendLine("            And ISNULL(IsNull(PV1.acmYear,	            PV.acmYear), 0)             =       IsNull(C.codCodeVer, PV1.acmYear)  ")

            ' The same match rules as in the other queries, applied to the merged value: the
            ' actPayVisa1 field, else the actPayVisa field.
            .AppendLine("            AND ISNULL(IsNull(PV1.acvOutlayYear,	    PV.acvOutlayYear), 0)       =       IsNull(IsNull(NULLIF(C.chkOulYear, 0),      IsNull(PV1.acvOutlayYear,	    PV.acvOutlayYear)), 0)")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvPlanCode,	        PV.acvPlanCode), '')        LIKE    IsNull(IsNull(NULLIF(C.chkPlanCode, ''),    IsNull(PV1.acvPlanCode,	        PV.acvPlanCode)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvOutlayCode,       PV.acvOutlayCode), '')      LIKE    IsNull(IsNull(NULLIF(C.chkOulCode, ''),     IsNull(PV1.acvOutlayCode,       PV.acvOutlayCode)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvPlanCodePN,	    PV.acvPlanCodePN), '')      LIKE    IsNull(IsNull(NULLIF(C.chkPlanCodePN, ''),  IsNull(PV1.acvPlanCodePN,	    PV.acvPlanCodePN)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvOutlayCodePN,	    PV.acvOutlayCodePN), '')    LIKE    IsNull(IsNull(NULLIF(C.chkOulCodePN, ''),   IsNull(PV1.acvOutlayCodePN,	    PV.acvOutlayCodePN)), '')+'%'")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvBizCode,          PV.acvBizCode), '')         =       IsNull(IsNull(NULLIF(C.chkBizCode, ''),     IsNull(PV1.acvBizCode,          PV.acvBizCode)), '')")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvBgtSourceCode,    PV.acvBgtSourceCode), '')   =       IsNull(IsNull(NULLIF(C.chkBgtSourCode, ''), IsNull(PV1.acvBgtSourceCode,    PV.acvBgtSourceCode)), '')")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvAccKind,          PV.acvAccKind), '')         =       IsNull(IsNull(NULLIF(C.chkAccKind, ''),     IsNull(PV1.acvAccKind,          PV.acvAccKind)), '')")
            .AppendLine("            AND ISNULL(IsNull(PV1.acvBgtDepCode,       PV.acvBgtDepCode), '')      =       IsNull(IsNull(NULLIF(C.chkBgtDepCode, ''),  IsNull(PV1.acvBgtDepCode,	    PV.acvBgtDepCode)), '')")
            ' The voucher number is matched against acmNoPrv when set, else acmNo. Lines carried
            ' from an earlier voucher number are therefore found by that earlier number.
            .AppendLine("       Where PV1.acmYear=@parAcmYear And IsNull(PV1.acmNoPrv, PV1.acmNo)=@parAcmNo ")
            .AppendLine("           And PV1.acpPayYear=@parAcpPayYear And PV1.acpPayNo=@parAcpPayNo And PV1.acpPayNo1=@parAcpPayNo1 ")
        End With

        ' All five keys are passed as Integer parameters.
        Dim paramCol As New ParameterCollection
        paramCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
        paramCol.Add(New SqlParameter("@parAcmNo", parAcmNo)) '單號
        paramCol.Add(New SqlParameter("@parAcpPayYear", parAcpPayYear))
        paramCol.Add(New SqlParameter("@parAcpPayNo", parAcpPayNo)) '單號
        paramCol.Add(New SqlParameter("@parAcpPayNo1", parAcpPayNo1)) '單號

        Return GetDBTable(sb.ToString, paramCol, parSqlCn, parSqlTrans)
    End Function
    ''' <summary>
    ''' Forwards with parAdjMoneyFlag False, so no adjust-money filter is added.
    ''' </summary>
    Public Shared Function GetActPayVisaMixDT(parAcmYear As Integer, parAcmNo As Integer, parAcpPayYear As Integer, parAcpPayNoPrv As Integer,
                                 Optional parSqlCn As SqlConnection = Nothing,
                                 Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Return GetActPayVisaMixDT(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNoPrv, False, parSqlCn, parSqlTrans)
    End Function

    ''' <summary>
    '''     取得合併審核主檔-付款傳票明細
    ''' </summary>
    ''' <param name="parAcmYear">執行(審核)年度</param>    
    ''' <param name="parAcmNo">傳票號碼</param>
    ''' <param name="parAcpPayYear">最後付款憑單年度</param>     
    ''' <param name="parAcpPayNoPrv">最後付款憑單單號</param> 
    ''' <param name="parSqlCn">資料連鎖</param> 
    ''' <param name="parSqlTrans">連鎖transaction</param>
    '''<param name="parAdjMoneyFlag">僅取調整金額大於0者</param> 
    ''' <returns>datatable</returns>
    Public Shared Function GetActPayVisaMixDT(parAcmYear As Integer, parAcmNo As Integer, parAcpPayYear As Integer, parAcpPayNoPrv As Integer,
                                         parAdjMoneyFlag As Boolean,
                                         Optional parSqlCn As SqlConnection = Nothing, Optional parSqlTrans As SqlTransaction = Nothing) As DataTable
        Dim sb As New StringBuilder
        With sb
            ' The actPayVisa lines and the actPayVisa1 lines that share one acpPayNoPrv are
            ' gathered into DS with Union All. The rules are then applied to the combined set.
            .AppendLine("   Select Distinct " & vbCrLf)
            .AppendLine("         ISNULL(C.codCodeVer,      DS.acmYear) AS acmYear")
            .AppendLine("       , ISNULL(NULLIF(C.chkAccKind, ''),      DS.acvAccKind) AS acvAccKind")
            .AppendLine("       , ISNULL(NULLIF(C.chkBgtSourCode, ''),  DS.acvBgtSourceCode) AS acvBgtSourceCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkBgtDepCode, ''),   DS.acvBgtDepCode) AS acvBgtDepCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkBizCode, ''),      DS.acvBizCode) AS acvBizCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulYear, 0),      DS.acvOutlayYear) AS acvOutlayYear")
            .AppendLine("       , ISNULL(NULLIF(C.chkPlanCode, ''),     DS.acvPlanCode) AS acvPlanCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulCode, ''),      DS.acvOutlayCode) AS acvOutlayCode")
            .AppendLine("       , ISNULL(NULLIF(C.chkPlanCodePN, ''),   DS.acvPlanCodePN) AS acvPlanCodePN")
            .AppendLine("       , ISNULL(NULLIF(C.chkOulCodePN, ''),    DS.acvOutlayCodePN) AS acvOutlayCodePN")
            ' Budget unit: the rule's unit, else DS.acmBgtDepCode. Both branches fill that column
            ' from the line's own budget department code, not from a main record.
            .AppendLine("       , IsNull(C.chkBgtUnitNo , DS.acmBgtDepCode) As acmBgtDepCode ")
            ' Work unit: the rule's unit, else the actMain1 work unit, else the actMain work unit.
            .AppendLine("       , IsNull(C.chkWorkUnitNo, IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo)) As acmWorkUnitNo ")
            .AppendLine("From (")
            ' The first branch reads actPayVisa lines by voucher, payment year and acpPayNoPrv.
            .AppendLine("   Select Distinct " & vbCrLf)
            .AppendLine("          PV.acmYear " & vbCrLf)
            .AppendLine("         , acvAccKind, acvBgtSourceCode  " & vbCrLf)
            .AppendLine("         , acvBgtDepCode, acvBizCode" & vbCrLf)
            .AppendLine("          , acvOutlayYear, acvPlanCode, acvOutlayCode " & vbCrLf)
            .AppendLine("          , acvPlanCodePN, acvOutlayCodePN " & vbCrLf)
            ' The line's budget department code is repeated under the acmBgtDepCode column, which
            ' the outer query uses for the unit.
            .AppendLine("         , acvBgtDepCode As acmBgtDepCode " & vbCrLf)
            .AppendLine("         , acvMoney " & vbCrLf)
            .AppendLine("         , PV.acmNo, PV.acmNo1, PV.acmNoPrv  " & vbCrLf)
            .AppendLine("         From actPayVisa PV  " & vbCrLf)
            .AppendLine("         Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo " & vbCrLf)
            .AppendLine("             And PV.acpPayYear=@parAcpPayYear And PV.acpPayNoPrv=@parAcpPayNoPrv " & vbCrLf)
            If parAdjMoneyFlag Then
                .AppendLine(" And IsNull(PV.acvAdjustMoney, 0) >0 ")
            End If
            ' Union All keeps rows that occur in both branches; the outer Distinct and Group By
            ' fold them. The union's column names come from this first branch, and the second
            ' branch lines up by position. Column order in both branches must stay matched.
            .AppendLine(" Union All  " & vbCrLf)
            .AppendLine("   Select Distinct " & vbCrLf)
            .AppendLine("          PV1.acmYear " & vbCrLf)
            ' Each field of the second branch is the actPayVisa1 value, else the value of the
            ' matching actPayVisa line.
            .AppendLine("           , IsNull(PV1.acvAccKind, PV.acvAccKind) As acvAccKind  " & vbCrLf)
            .AppendLine("           , IsNull(PV1.acvBgtSourceCode, PV.acvBgtSourceCode) As acvBgtSourceCode  " & vbCrLf)
            .AppendLine("           , IsNull(PV1.acvBgtDepCode, PV.acvBgtDepCode) As acvBgtDepCode")
            .AppendLine("           , IsNull(PV1.acvBizCode, PV.acvBizCode) As acvBizCode" & vbCrLf)
            .AppendLine("           , IsNull(PV1.acvOutlayYear, PV.acvOutlayYear) As acvOutlayYear")
            .AppendLine("           , IsNull(PV1.acvPlanCode, PV.acvPlanCode) As acvPlanCod")
            .AppendLine("           , IsNull(PV1.acvOutlayCode, PV.acvOutlayCode) As acvOutlayCode " & vbCrLf)
            .AppendLine("           , IsNull(PV1.acvPlanCodePN, PV.acvPlanCodePN) As acvPlanCodePN")
            .AppendLine("           , IsNull(PV1.acvOutlayCodePN, PV.acvOutlayCodePN) As acvOutlayCodePN " & vbCrLf)
            .AppendLine("           , IsNull(PV1.acvBgtDepCode, PV.acvBgtDepCode) As acmBgtDepCode " & vbCrLf)
            .AppendLine("         , PV1.acvMoney  " & vbCrLf)
            .AppendLine("         , PV1.acmNo, PV1.acmNo1, PV1.acmNoPrv  " & vbCrLf)
            .AppendLine("         From actPayVisa1 PV1  " & vbCrLf)
            ' Inner join to actPay1: lines without a header that shares their acpPayNoPrv are left
            ' out.
            .AppendLine("             Join actPay1 P1 On P1.acmYear=PV1.acmYear And P1.acmNo=IsNull(PV1.acmNoPrv, PV1.acmNo) " & vbCrLf)
            .AppendLine("                 And P1.acpPayYear=PV1.acpPayYear And P1.acpPayNo=PV1.acpPayNo And P1.acpPayNoPrv=PV1.acpPayNoPrv " & vbCrLf)
            .AppendLine("       Left Join actPayVisa PV On PV.acmYear=PV1.acmYear And PV.acmNo=PV1.acmNo And PV.acvNo=PV1.acvNo ")
            .AppendLine("                              And PV.acmNo1=PV1.acmNo1 And PV.acvNo1=PV1.acvNo1 ")
            .AppendLine("                              And PV.acmNo2=PV1.acmNo2 And PV.acvNo2=PV1.acvNo2 ")
            .AppendLine("                              And PV.acpPayYear=PV1.acpPayYear And PV.acpPayNo=PV1.acpPayNo And PV.acvSubNo=PV1.acvSubNo ")
            .Append("         Where PV1.acmYear=@parAcmYear And PV1.acmNo=@parAcmNo " & vbCrLf)
            ' The payment year is checked against the header's acpPayYear1 when set, else its
            ' acpPayYear.
            .Append("             And IsNull(P1.acpPayYear1, P1.acpPayYear)=@parAcpPayYear And PV1.acpPayNoPrv=@parAcpPayNoPrv " & vbCrLf)
            If parAdjMoneyFlag Then
                .AppendLine(" And IsNull(PV1.acvAdjustMoney, 0) >0 ")
            End If
            .Append(" ) DS")
            ' actMain and actMain1 are found through acmNoPrv when set. They supply only the work
            ' unit.
            .Append("             Left Join actMain M On M.acmYear=DS.acmYear And M.acmNo=IsNull(DS.acmNoPrv, DS.acmNo) " & vbCrLf)
            .Append("             Left Join actMain1 M1 On M1.acmYear=DS.acmYear And M1.acmNo=IsNull(DS.acmNoPrv, DS.acmNo) And M1.acmNo1=DS.acmNo1" & vbCrLf)

            ' This join has no chkActStage condition, so a rule of any stage, or of none, can
            ' attach here.
            .AppendLine("            Left Join chkActBgtCode C On 1=1")
            ' A NULL codCodeVer fits any year; otherwise it must equal DS.acmYear.
            .AppendLine("            And        DS.acmYear=IsNull(C.codCodeVer, DS.acmYear)  ")
            ' The same match rules as in the other queries: exact match for outlay year and the
            ' last four fields, prefix LIKE for the plan and outlay codes.
            .AppendLine("            AND ISNULL(DS.acvOutlayYear, 0)        =       ISNULL(ISNULL(NULLIF(C.chkOulYear, 0),      DS.acvOutlayYear), 0)")
            .AppendLine("            AND ISNULL(DS.acvPlanCode, '')         LIKE    ISNULL(ISNULL(NULLIF(C.chkPlanCode, ''),    DS.acvPlanCode), '')+'%'")
            .AppendLine("            AND ISNULL(DS.acvOutlayCode, '')       LIKE    ISNULL(ISNULL(NULLIF(C.chkOulCode, ''),     DS.acvOutlayCode), '')+'%'")
            .AppendLine("            AND ISNULL(DS.acvPlanCodePN, '')       LIKE    ISNULL(ISNULL(NULLIF(C.chkPlanCodePN, ''),  DS.acvPlanCodePN), '')+'%'")
            .AppendLine("            AND ISNULL(DS.acvOutlayCodePN, '')     LIKE    ISNULL(ISNULL(NULLIF(C.chkOulCodePN, ''),   DS.acvOutlayCodePN), '')+'%'")
            .AppendLine("            AND ISNULL(DS.acvBizCode, '')          =       ISNULL(ISNULL(NULLIF(C.chkBizCode, ''),     DS.acvBizCode), '')")
            .AppendLine("            AND ISNULL(DS.acvBgtSourceCode, '')    =       ISNULL(ISNULL(NULLIF(C.chkBgtSourCode, ''), DS.acvBgtSourceCode), '')")
            .AppendLine("            AND ISNULL(DS.acvAccKind, '')          =       ISNULL(ISNULL(NULLIF(C.chkAccKind, ''),     DS.acvAccKind), '')")
            .AppendLine("            AND ISNULL(DS.acvBgtDepCode, '')       =       ISNULL(ISNULL(NULLIF(C.chkBgtDepCode, ''),  DS.acvBgtDepCode), '')")

            ' Together with Distinct, this grouping returns one row per code set, matched rule and work unit.
            .Append("       Group By " & vbCrLf)
            .Append("         DS.acmYear, DS.acvPlanCode, DS.acvOutlayYear, DS.acvOutlayCode " & vbCrLf)
            .Append("       , DS.acvBgtSourceCode, DS.acvAccKind, DS.acvBizCode " & vbCrLf)
            .Append("       , DS.acvBgtDepCode, acmBgtDepCode   " & vbCrLf)
            .Append("       , IsNull(M1.acmWorkUnitNo, M.acmWorkUnitNo) " & vbCrLf)
            .Append("       , DS.acvPlanCodePN, DS.acvOutlayCodePN, C.codCodeVer, C.chkAccKind, C.chkBgtSourCode, C.chkBgtDepCode, C.chkBizCode " & vbCrLf)
            .Append("       , C.chkOulYear, C.chkPlanCode, C.chkOulCode, C.chkPlanCodePN, C.chkOulCodePN, C.chkBgtUnitNo, C.chkWorkUnitNo " & vbCrLf)
        End With

        ' The voucher keys, the payment year and acpPayNoPrv are passed as Integer parameters.
        Dim paramCol As New ParameterCollection
        paramCol.Add(New SqlParameter("@parAcmYear", parAcmYear))
        paramCol.Add(New SqlParameter("@parAcmNo", parAcmNo)) '單號
        paramCol.Add(New SqlParameter("@parAcpPayYear", parAcpPayYear))
        paramCol.Add(New SqlParameter("@parAcpPayNoPrv", parAcpPayNoPrv)) '單號

        Return GetDBTable(sb.ToString, paramCol, parSqlCn, parSqlTrans)
    End Function
#End Region
End Class
