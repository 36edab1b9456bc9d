' Validates and recalculates the money totals of travel-expense payment records, and sets the
' routing and readiness flags those records carry. The check methods read two separate sums:
' approved payment amounts from the visa tables and itemised trip costs from the detail table.
' They raise an exception when the sums differ or either is zero. Each Update...Money method runs
' its check first, so the summary tables are rewritten only when the check passes. ChkTrl1Process
' uses the traveller's bank record to choose the visa-kind and process-type codes to store, and
' the ready-flag methods compare stored codes such as these against a stage table. Every method
' passes its optional connection and transaction on to the database helpers, so a caller that
' wants these steps in one transaction passes the same pair to each call.
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports MyDBTools
Imports MyWebTools
Imports MyDBTools.DBBaseTool
Imports MyDBTools.DBSQLTool
Imports MyWebTools.WebMsgBox

''' <summary>
''' Holds only shared methods and no fields, so no state carries from one call to the next; the
''' record keys are passed in on every call.
''' </summary>
Public Class CheckTrlData 
    ''' <summary>
    ''' Sums the payment amounts and the per-trip travel costs for one payment and hands the travel
    ''' total back through parTrlTotalMoney, then rejects the pair when the two differ or either is
    ''' zero. The total is assigned before either check, so the ByRef variable holds it even when an
    ''' exception follows.
    ''' </summary>
    Public Shared Sub ChkTotalMoneyTrl2(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer, ByRef parTrlTotalMoney As Double ,Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing) 
        Dim strCm As String
        Dim dblAcpTrlMoney As Double = 0
        Dim dblTotalMoney As Double = 0
        Dim mParameters As ParameterCollection
        
        strCm = " Select Sum(AcvMoney) From actPayVisa PV Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo And PV.acmNo1=@parAcmNo1 And PV.acpPayYear=@parAcpPayYear And PV.acpPayNoPrv=@parAcpPayNoPrv"

        ' Both payment tables, actPayVisa and actPayVisa1, feed one UNION ALL, so rows from each
        ' are added together. ISNULL turns a null amount into 0 inside the sum, and an empty union
        ' yields a null sum.
        strCm = "SELECT " & vbCrLf
        strCm &= "       SUM(ISNULL(acvMoney, 0))" & vbCrLf
        strCm &= "   FROM " & vbCrLf
        strCm &= "       (" & vbCrLf
        strCm &= "           SELECT acvMoney FROM actPayVisa PV " & vbCrLf
        strCm &= "           WHERE 1=1" & vbCrLf
        strCm &= "           And acmYear=@parAcmYear AND acmNo=@parAcmNo " & vbCrLf
        ' A row counts when its acmNo1 equals @parAcmNo1. It also counts when its acmNo1 (null
        ' read as 0) belongs to an actMain1Group row under the same year and main number whose top
        ' number, else source number, else own number equals @parAcmNo1. Example: a group row with
        ' acmNo1 5, acmTopNo1 null and acmSourNo1 2 resolves to 2, so a call with sub-number 2
        ' also sums payment rows filed under 5.
        strCm &= "           AND (acmNo1=IsNull(@parAcmNo1 , ISNULL(acmNo1, 0))" & vbCrLf
        strCm &= "                   Or " & vbCrLf
        strCm &= "               IsNull(PV.acmNo1, 0)" & vbCrLf
        strCm &= "                               IN (SELECT MG.acmNo1 FROM actMain1Group MG " & vbCrLf
        strCm &= "                                                   WHERE(MG.acmYear = PV.acmYear)" & vbCrLf
        strCm &= "      " & vbTab & vbTab & vbTab & "                                               AND MG.acmNo=PV.acmNo " & vbCrLf
        strCm &= "     " & vbTab & vbTab & vbTab & "                                        AND ISNULL(IsNull(MG.acmTopNo1, MG.acmSourNo1), MG.acmNo1)=@parAcmNo1" & vbCrLf
        strCm &= "                                   ) " & vbCrLf
        strCm &= "               )         " & vbCrLf
        strCm &= "           AND AcpPayYear=@parAcpPayYear " & vbCrLf
        strCm &= "           --AND IsNull(acpPayNo,0)=IsNull(@parAcpPayNo,IsNull(acpPayNo,0))" & vbCrLf
        ' A given @parAcpPayNoPrv matches rows whose acpPayNoPrv equals it, with a null column
        ' read as 0. A null parameter makes both sides equal, so every row passes this test.
        strCm &= "           AND IsNull(acpPayNoPrv, 0)=IsNull(@parAcpPayNoPrv, IsNull(acpPayNoPrv, 0))" & vbCrLf
        strCm &= "       UNION ALL" & vbCrLf
        strCm &= "           SELECT acvMoney FROM actPayVisa1 PV1 " & vbCrLf
        strCm &= "           WHERE 1=1 " & vbCrLf
        strCm &= "           And acmYear=@parAcmYear AND acmNo=@parAcmNo " & vbCrLf
        ' Repeats the sub-number and group expansion for actPayVisa1, so both halves of the union
        ' must be edited together to keep them selecting the same way.
        strCm &= "           AND (acmNo1=IsNull(@parAcmNo1 , ISNULL(acmNo1, 0))" & vbCrLf
        strCm &= "                   Or " & vbCrLf
        strCm &= "               IsNull(PV1.acmNo1, 0)" & vbCrLf
        strCm &= "                               IN (SELECT MG.acmNo1 FROM actMain1Group MG " & vbCrLf
        strCm &= "                                                   WHERE(MG.acmYear = PV1.acmYear)" & vbCrLf
        strCm &= "      " & vbTab & vbTab & vbTab & "                                               AND MG.acmNo=PV1.acmNo " & vbCrLf
        strCm &= "     " & vbTab & vbTab & vbTab & "                                        AND ISNULL(IsNull(MG.acmTopNo1, MG.acmSourNo1), MG.acmNo1)=@parAcmNo1" & vbCrLf
        strCm &= "                                   ) " & vbCrLf
        strCm &= "               )         " & vbCrLf
        strCm &= "           AND AcpPayYear=@parAcpPayYear " & vbCrLf
        strCm &= "           --AND IsNull(acpPayNo,0)=IsNull(@parAcpPayNo,IsNull(acpPayNo,0))" & vbCrLf
        strCm &= "           AND IsNull(acpPayNoPrv, 0)=IsNull(@parAcpPayNoPrv, IsNull(acpPayNoPrv, 0))" & vbCrLf
        strCm &= "       ) DS " & vbCrLf

        mParameters = New ParameterCollection()
        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNoPrv", parAcpPayNoPrv, SqlDbType.SmallInt))

        ' If the sum comes back null, the appended empty string gives Val text it reads as 0, and
        ' the zero check below then rejects it.
        dblTotalMoney = Val(GetDBVal(strCm, mParameters, parSqlCn, parSqlTrans) & "")


        
        ' Adds the fifteen domestic-currency category totals of each trip. ROUND applies to each
        ' trip's living-cost figure before it joins the sum, so rounding happens per trip and not
        ' on the grand total. Example: two trips with living costs of 100.4 each contribute 100
        ' each, 200 in all, where rounding the total 200.8 would give 201.
        strCm = " SELECT SUM( " & vbCrLf
        strCm &= "       [飛機台幣金額]" & vbCrLf
        strCm &= "       + [輪船台幣金額] " & vbCrLf
        strCm &= "       + [火車台幣金額]" & vbCrLf
        strCm &= "       + [汽車台幣金額]" & vbCrLf
        strCm &= "       + [高鐵台幣金額]" & vbCrLf
        strCm &= "       + [交通費台幣金額] " & vbCrLf
        strCm &= "       + [住宿費台幣金額]" & vbCrLf
        strCm &= "       + [膳雜費台幣金額]" & vbCrLf
        strCm &= "       + ROUND([生活費台幣金額],0) " & vbCrLf
        strCm &= "       + [手續費台幣金額]" & vbCrLf
        strCm &= "       + [保險費台幣金額]" & vbCrLf
        strCm &= "       + [行政費台幣金額]" & vbCrLf
        strCm &= "       + [禮品交際費台幣金額]" & vbCrLf
        strCm &= "       + [雜費台幣金額]" & vbCrLf
        strCm &= "       + [捷運台幣金額])" & vbCrLf
        strCm &= "               FROM " & vbCrLf
        strCm &= "       (" & vbCrLf
        strCm &= "       SELECT       " & vbCrLf
        strCm &= "         acmYear, acpTrlNo" & vbCrLf
        ' The foreign-currency columns are selected in the inner query, but the outer SUM never
        ' reads them, so only the domestic-currency columns affect the result.
        strCm &= "       , Sum(IsNull(acdTrlTAirCrnMoney,0))" & vbTab & "AS [飛機外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTAir,0))" & vbTab & vbTab & vbTab & "AS [飛機台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTBoatsCrnMoney,0))" & vbTab & vbTab & "AS [輪船外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTBoats,0))" & vbTab & vbTab & vbTab & vbTab & "AS [輪船台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTRailCrnMoney,0))" & vbTab & vbTab & "AS [火車外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTRail,0))" & vbTab & vbTab & vbTab & vbTab & "AS [火車台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTCarCrnMoney,0))" & vbTab & vbTab & "AS [汽車外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTCar,0))" & vbTab & vbTab & vbTab & vbTab & "AS [汽車台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlThsrcCrnMoney,0))" & vbTab & vbTab & "AS [高鐵外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlThsrc,0))" & vbTab & vbTab & vbTab & vbTab & "AS [高鐵台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTrafficCrnMoney,0))" & vbTab & vbTab & "AS [交通費外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlTraffic,0))" & vbTab & vbTab & "AS [交通費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlStayCrnMoney,0))" & vbTab & vbTab & "AS [住宿費外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlStay,0))" & vbTab & vbTab & vbTab & vbTab & "AS [住宿費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFMisceCrnMoney,0))" & vbTab & vbTab & "AS [膳雜費外幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFMisce,0))" & vbTab & vbTab & vbTab & vbTab & "AS [膳雜費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlAllowanceCrnMoney,0))" & vbTab & "AS [生活費外幣金額]" & vbCrLf
        strCm &= "       --, Sum(IsNull(acdTrlAllowanceCrnMoney,0)) * ISNULL((SELECT R.aceMoney" & vbCrLf
        strCm &= "       --                    FROM actPayTrlExchangeRate R WHERE R.acmYear=PDT.acmYear AND R.acpTrlNo=PDT.acpTrlNo)" & vbCrLf
        strCm &= "       --                            ,0) AS [生活費台幣金額]" & vbCrLf
        ' The domestic living-cost column is the plain sum of acdTrlAllowanceCrnMoney, the same
        ' field as the foreign living-cost column, with no exchange rate applied.
        strCm &= "       ,Sum(IsNull(acdTrlAllowanceCrnMoney,0)) AS [生活費台幣金額] " & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFAgency,0))" & vbTab & vbTab & vbTab & vbTab & "AS [手續費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFInsurance,0))" & vbTab & vbTab & vbTab & "AS [保險費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFAssign,0))" & vbTab & vbTab & vbTab & "AS [行政費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFEntertain,0))" & vbTab & vbTab & vbTab & "AS [禮品交際費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlFOther,0))" & vbTab & vbTab & vbTab & vbTab & "AS [雜費台幣金額]" & vbCrLf
        strCm &= "       , Sum(IsNull(acdTrlMetro,0))" & vbTab & vbTab & vbTab & " " & vbTab & "AS [捷運台幣金額]" & vbCrLf
        strCm &= "       FROM   actPayDtlTrl PDT" & vbCrLf
        strCm &= "       WHERE 1=1" & vbCrLf
        strCm &= "       And PDT.acmYear=@parAcmYear " & vbCrLf
        strCm &= "       --AND PDT.acpTrlNo=@parAcpTrlNo" & vbCrLf
        strCm &= "       AND PDT.acmNo=@parAcmNo" & vbCrLf
        ' Unlike the payment query, the sub-number here matches only directly, with no
        ' actMain1Group expansion. Rows filed under a grouped sub-number therefore count on the
        ' payment side but not on this side.
        strCm &= "       AND IsNull(PDT.acmNo1,0)=ISNULL(@parAcmNo1, IsNull(PDT.acmNo1,0))" & vbCrLf
        strCm &= "       AND PDT.acpPayYear=@parAcpPayYear" & vbCrLf
        strCm &= "       --AND IsNull(PDT.acpPayNo,0)=IsNull(@parAcpPayNo, IsNull(PDT.acpPayNo,0))" & vbCrLf
        strCm &= "       AND IsNull(PDT.acpPayNoPrv,0)=IsNull(@parAcpPayNoPrv, IsNull(PDT.acpPayNoPrv,0))" & vbCrLf
        ' Grouping gives one row of category totals per trip number; the outer SUM adds the trips.
        strCm &= "       GROUP BY PDT.acmYear, PDT.acpTrlNo" & vbCrLf
        ' SQL Server requires an alias on a derived table, which DS supplies.
        strCm &= "       ) DS " & vbCrLf
        mParameters = New ParameterCollection()
        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNoPrv", parAcpPayNoPrv, SqlDbType.SmallInt))

        ' No detail rows gives a null outer sum, which is read as 0 in the same way as the payment
        ' sum.
        dblAcpTrlMoney = Val(GetDBVal(strCm, mParameters, parSqlCn, parSqlTrans) & "")

        '> 回傳出差旅費總和到外部
        parTrlTotalMoney = dblAcpTrlMoney
        
        ' The mismatch test runs first and uses exact Double equality, so totals that differ by
        ' any fraction fail. When both sums are 0 they are equal, pass here, and are caught by the
        ' zero test below.
        If dblAcpTrlMoney <> dblTotalMoney Then
            Throw New Exception("出差旅費與動支金額不相等，請修改資料後再存檔。")
        End If

        If dblAcpTrlMoney = 0 OrElse dblTotalMoney = 0 Then
            Throw New Exception("出差旅費和動支金額不得為零，請修改資料後再存檔。")
        End If
    End Sub

    
    ''' <summary>
    ''' Checks and totals one travel payment, then rewrites the stored totals in four summary tables
    ''' in one batch. ChkTotalMoneyTrl2 throws on a mismatch or a zero, and in those cases no UPDATE
    ''' is sent.
    ''' </summary>
    Public Shared Sub UpdateMainTableMoneyTrl2(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcmNo1 As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNoPrv As Integer, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        Dim mTrlTotalMoney As Double = 0
        '出差旅費總和
        CheckTrlData.ChkTotalMoneyTrl2(parAcmYear, parAcmNo, parAcmNo1, parAcpPayYear, parAcpPayNoPrv, mTrlTotalMoney, parSqlCn, parSqlTrans)

        Dim Sbr As New StringBuilder

        With Sbr
            .Append(vbCrLf)
            ' acpTrlMoney gets the total computed by the check, passed as @parAcpTrlMoney, rather
            ' than a fresh sum in SQL.
            .Append("UPDATE actPayTrl SET acpTrlMoney = @parAcpTrlMoney" & vbCrLf)
            ' These UPDATEs match acmNo1 and acpPayNoPrv with plain equality, so rows where those
            ' columns are null are not updated. The check queries, by contrast, match with IsNull.
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo AND acmNo1=@parAcmNo1 AND acpPayYear=@parAcpPayYear AND acpPayNoPrv=@parAcpPayNoPrv;" & vbCrLf)
            ' actMain is recomputed from actVisa for the whole main number, across all its
            ' sub-numbers and payments. A main number with no actVisa rows gets a null total.
            .Append("UPDATE actMain SET acmMoney =(SELECT Sum(acvMoney) AS TotalMoney  FROM actVisa WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo)" & vbCrLf)
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo ;" & vbCrLf)
            .Append("UPDATE actPay SET acpMoney = (SELECT SUM(acvMoney) AS TotalMoney  FROM actPayVisa WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo And acmNo1=@parAcmNo1 AND acpPayYear=@parAcpPayYear AND acpPayNoPrv=@parAcpPayNoPrv)" & vbCrLf)
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo And acmNo1=@parAcmNo1 AND acpPayYear=@parAcpPayYear AND acpPayNoPrv=@parAcpPayNoPrv;" & vbCrLf)
            ' Each actPay1 row gets the sum of only those actPayVisa1 rows that share its acpPayNo
            ' and acpPayNo1, through the correlated subquery.
            .Append("UPDATE actPay1 SET acpMoney = (SELECT SUM(acvMoney) AS TotalMoney  FROM actPayVisa1 " & vbCrLf)
            .Append("                                       WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo And acmNo1=@parAcmNo1  " & vbCrLf)
            .Append("                                           AND acpPayYear=@parAcpPayYear AND acpPayNoPrv=@parAcpPayNoPrv" & vbCrLf)
            .Append("                                           AND actPayVisa1.acpPayNo=actPay1.acpPayNo" & vbCrLf)
            .Append("                                           AND actPayVisa1.acpPayNo1=actPay1.acpPayNo1" & vbCrLf)
            .Append("                               )" & vbCrLf)
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo And acmNo1=@parAcmNo1 AND acpPayYear=@parAcpPayYear AND acpPayNoPrv=@parAcpPayNoPrv;" & vbCrLf)


        End With

        Dim mParameters As New ParameterCollection
        

        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcmNo1", parAcmNo1, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNoPrv", parAcpPayNoPrv, SqlDbType.SmallInt))

        '出差旅費總和
        mParameters.Add(GetSqlParameter("@parAcpTrlMoney", mTrlTotalMoney, SqlDbType.Money))

        ' All four statements go to the server as one command text; whether they commit together
        ' depends on the transaction passed in.
        GetDBExec(Sbr.ToString, mParameters, parSqlCn, parSqlTrans)
    End Sub

    ''' <summary>
    ''' Makes the same two checks as ChkTotalMoneyTrl2 for a payment keyed by acpPayNo. It compares
    ''' the actPayVisa sum with the sum of acdMoney over actPayDtlTrl, with no sub-number, group or
    ''' second payment table involved.
    ''' </summary>
    Public Shared Sub ChkTotalMoney(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
      
        Dim strCm As String
        Dim dblAcpTrlMoney As Double = 0
        Dim dblTotalMoney As Double = 0
        Dim mParameters As ParameterCollection
        
        strCm = " Select Sum(AcvMoney) From actPayVisa PV Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo And PV.acpPayYear=@parAcpPayYear And PV.acpPayNo=@parAcpPayNo"

        mParameters = New ParameterCollection()
        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))

        ' A null sum from no matching rows reads as 0 through the same & "" and Val step.
        dblTotalMoney = Val(GetDBVal(strCm, mParameters, parSqlCn, parSqlTrans) & "")

        strCm = " Select Sum(acdMoney) From actPayDtlTrl PV Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo And PV.acpPayYear=@parAcpPayYear And PV.acpPayNo=@parAcpPayNo"

        mParameters = New ParameterCollection()
        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))

        dblAcpTrlMoney = Val(GetDBVal(strCm, mParameters, parSqlCn, parSqlTrans) & "")

        ' The equality test runs before the zero test, so two empty sums pass it and fail with the
        ' zero message.
        If dblAcpTrlMoney <> dblTotalMoney Then
            Throw New Exception("出差旅費與動支金額不相等，請修改資料後在存檔。")
        End If

        If dblAcpTrlMoney = 0 OrElse dblTotalMoney = 0 Then
            Throw New Exception("出差旅費和動支金額不得為零，請修改資料後在存檔。")
        End If

    End Sub
    
    

    ''' <summary>
    ''' Runs ChkTotalMoney first, so the three totals below are rewritten only after the check
    ''' passes.
    ''' </summary>
    Public Shared Sub UpdateMainTableMoney(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        

        CheckTrlData.ChkTotalMoney(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parSqlCn, parSqlTrans)

        Dim Sbr As New StringBuilder
        
        With Sbr
            .Append(vbCrLf)
            ' Here acpTrlMoney is recomputed in SQL from actPayDtlTrl, the same sum the check
            ' compared, read again at the moment this batch runs.
            .Append("UPDATE actPayTrl SET acpTrlMoney =(SELECT SUM(acdMoney) AS TotalMoney  FROM actPayDtlTrl WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo AND acpPayYear=@parAcpPayYear AND acppayno=@parAcpPayNo)" & vbCrLf)
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo AND acpPayYear=@parAcpPayYear AND acppayno=@parAcpPayNo;" & vbCrLf)
            ' Recomputes the whole main number from actVisa, in the same way as in
            ' UpdateMainTableMoneyTrl2.
            .Append("UPDATE actMain SET acmMoney =(SELECT Sum(acvMoney) AS TotalMoney  FROM actVisa WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo)" & vbCrLf)
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo ;" & vbCrLf)
            .Append("UPDATE actPay SET acpMoney = (SELECT SUM(acvMoney) AS TotalMoney  FROM actPayVisa WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo AND acpPayYear=@parAcpPayYear AND acppayno=@parAcpPayNo)" & vbCrLf)
            .Append("WHERE acmYear= @parAcmYear AND acmNo=@parAcmNo AND acpPayYear=@parAcpPayYear AND acppayno=@parAcpPayNo;" & vbCrLf)
        End With

        Dim mParameters As New ParameterCollection

        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))

        GetDBExec(Sbr.ToString, mParameters, parSqlCn, parSqlTrans)

    End Sub

    '檢查出差旅費作帳是否需要轉入零用金流程
    Public Shared Sub ChkTrl1Process(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        ' Decides how a travel payment is routed from the traveller's bank record and the payment
        ' amount. When no connection is passed, one is opened here and LocalSqlCn records that the
        ' Finally block must close it; a caller's connection is left open.
        Dim LocalSqlCn As Boolean = False

        If parSqlCn Is Nothing Then
            parSqlCn = MyDBTools.DBSQLTool.NewCn(Nothing)
            LocalSqlCn = True
        End If 

        Dim StrCm As String
         
        '動支金額
        StrCm = " Select Sum(AcvMoney) From actPayVisa PV Where PV.acmYear=@parAcmYear And PV.acmNo=@parAcmNo And PV.acpPayYear=@parAcpPayYear And PV.acpPayNo=@parAcpPayNo"
        Dim dblVisaMoney As Double = 0
        Dim mParameters As New ParameterCollection

        Dim strMsg As String = ""

        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))
        dblVisaMoney = GetDBVal(StrCm, mParameters, parSqlCn, parSqlTrans)
         

        '先查員工銀行帳號
        Dim dt As DataTable = CheckTrlBankAccNo(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, parSqlCn, parSqlTrans)
        ' HaveAccNo starts true and only the two tests below clear it. AcpProdVisaKind_ stays "0"
        ' unless the petty-cash branch changes it.
        Dim HaveAccNo As Boolean = True
        Dim AcpProdVisaKind_ As String = "0"

        Dim AcpProcessType_ As String = ""

        ' No basPayBank row for the traveller's code counts as no account, and so does a first row
        ' whose paydDepositorNo is null or empty; only row 0 is examined.
        If dt.Rows.Count = 0 Then
             HaveAccNo = False
        ElseIf (dt.Rows(0).Item("paydDepositorNo") & "") = "" Then
            HaveAccNo = False 
        End If

        ' Outcomes: no account and an amount of 8500 gives visa kind "1", process type "0" and the
        ' notice. No account and 12000 gives "0" and "0" with no notice. An account gives "0" and
        ' "1" whatever the amount. The limit is inclusive, so exactly 10000 takes the first case.
        If HaveAccNo = False Then
            If dblVisaMoney <= 10000 Then '小於等於一萬時，轉入零用金系統
                AcpProdVisaKind_ = "1"
                strMsg = "因為出差人員沒有銀行帳號(員工編號)，因此本筆資料將會進入零用金流程。"
            End If
            AcpProcessType_ = "0"
        Else
            AcpProcessType_ = "1"
        End If

        Try
            ' Both codes are written on every call, so a rerun overwrites earlier values. The
            ' notice is shown only after both updates return without error.
            UpdateAcpProdVisaKind(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, AcpProdVisaKind_, parSqlCn, parSqlTrans)
            UpdateProcessType(parAcmYear, parAcmNo, parAcpPayYear, parAcpPayNo, AcpProcessType_, parSqlCn, parSqlTrans)
            If strMsg <> "" Then
                WebMsgBox.Show(strMsg)
            End If
        Finally
            ' An error goes on to the caller once the connection opened here is closed.
            If LocalSqlCn Then
                MyDBTools.DBSQLTool.CloseCn(parSqlCn, Nothing, parSqlTrans)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the visa kind to the one actPay row and the same code to actMain for the whole main
    ''' number. The latest call for any payment under that main number therefore sets the
    ''' main-record value.
    ''' </summary>
    Public Shared Sub UpdateAcpProdVisaKind(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parAcpProdVisaKind As String, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        Dim strSql As String = " Update actPay Set acpProdVisaKind=@parAcpProdVisaKind Where acmYear=@parAcmYear And acmNo=@parAcmNo And acpPayYear=@parAcpPayYear And acpPayNo=@parAcpPayNo;"
        strSql &= " Update actMain Set acmProdVisaKind=@parAcpProdVisaKind Where acmYear=@parAcmYear And acmNo=@parAcmNo ; "

        Dim mParameters As New ParameterCollection

        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))
        ' Appending an empty string turns a Nothing argument into empty text before it is sent as
        ' VarChar.
        mParameters.Add(GetSqlParameter("@parAcpProdVisaKind", parAcpProdVisaKind & "", SqlDbType.VarChar))
        GetDBExec(strSql, mParameters, parSqlCn, parSqlTrans)
    End Sub

    '更新處理方式
    Public Shared Sub UpdateProcessType(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, ByVal parProcessType As String, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing)
        ' Makes the same two-table write as UpdateAcpProdVisaKind, for the process type.
        ' acpProcessType and acmProcessType are the values the ready-flag methods compare with the
        ' stage table's acmSpecialFlag.
        Dim strSql As String = " Update actPay Set acpProcessType=@parProcessType Where acmYear=@parAcmYear And acmNo=@parAcmNo And acpPayYear=@parAcpPayYear And acpPayNo=@parAcpPayNo;"
        strSql &= " Update actMain Set acmProcessType=@parProcessType Where acmYear=@parAcmYear And acmNo=@parAcmNo ; "

        Dim mParameters As New ParameterCollection

        mParameters.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mParameters.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))
        mParameters.Add(GetSqlParameter("@parProcessType", parProcessType & "", SqlDbType.VarChar))
        GetDBExec(strSql, mParameters, parSqlCn, parSqlTrans)
    End Sub

    '檢查出差旅費人員銀行帳號
    Public Shared Function CheckTrlBankAccNo(ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, ByVal parAcpPayYear As Integer, ByVal parAcpPayNo As Integer, Optional ByVal parSqlCn As SqlConnection = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing) As DataTable

        ' Returns every basPayBank column for the employee code found on the payment's actPayTrl
        ' row. An empty table means there is no code or no bank record.
        Dim StrCm As New StringBuilder() 

        With StrCm
            .Append("SELECT " & vbCrLf)
            .Append("       * " & vbCrLf)
            .Append("   FROM basPayBank PB " & vbCrLf)
            ' TOP 1 without ORDER BY means only one employee code is used, and when the payment
            ' has several trip rows the query does not fix which one.
            .Append("   WHERE PB.payCode IN (SELECT TOP 1 PT.acpTrlEmpCode FROM actPayTrl PT WHERE PT.acmYear=@parAcmYear And PT.acmNo=@parAcmNo And PT.acpPayYear=@parAcpPayYear And PT.acpPayNo=@parAcpPayNo )" & vbCrLf)
        End With

        Dim mPcc As New ParameterCollection
        
        mPcc.Add(GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        mPcc.Add(GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        mPcc.Add(GetSqlParameter("@parAcpPayYear", parAcpPayYear, SqlDbType.SmallInt))
        mPcc.Add(GetSqlParameter("@parAcpPayNo", parAcpPayNo, SqlDbType.SmallInt))
        
        Return GetDBTable(StrCm.ToString, mPcc, parSqlCn, parSqlTrans)
    End Function

    '更新派件資料的就緒代碼
    Public Shared Sub UpdateActReadyFlag(ByVal parStageTableName As String, ByVal parVisaTableName As String, _
                                         ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, _
                                         Optional ByVal parAcmNo1 As Integer = 0, Optional ByVal parAcmNo2 As Integer = 0, _
                                         Optional ByVal parSqlCn As SqlConnection = Nothing, _
                                         Optional ByVal parSqlCm As SqlCommand = Nothing, _
                                         Optional ByVal parSqlTrans As SqlTransaction = Nothing)

        '先將編號相同者派件授權記錄改回未更新(0)
        Dim strSql As String = " Update " & parVisaTableName & " Set acmReadyFlag='0' " & vbCrLf & _
                            "               Where acmYear=" & parAcmYear & " And acmNo=" & parAcmNo & vbCrLf
        ' Recomputes acmReadyFlag for the rows of one main number in parVisaTableName. The first
        ' statement resets every matching row to '0', and the second sets '1' on those that match
        ' at least one row of parStageTableName, so rows that match no stage row end as '0'.
        ' parAcmNo1 and parAcmNo2 narrow the statements only when above 0. Table names and keys
        ' are placed into the SQL text as given, and no parameters are passed.
        If parAcmNo1 > 0 Then
            strSql &= " And acmNo1=" & parAcmNo1 & vbCrLf
        End If
        If parAcmNo2 > 0 Then
            strSql &= " And acmNo2=" & parAcmNo2 & vbCrLf
        End If

        '再將符合派件者資料，將就緒記號改為已更新(1)
        strSql &= "; Update " & parVisaTableName & " Set acmReadyFlag='1'"
        ' A stage column that is empty or null acts as a wildcard: NullIF turns '' into null and
        ' IsNull falls back to the row's own value, so both sides are equal. Example: stage
        ' acmProdKind '' against a row value of '3' compares '3' with '3' and matches, while stage
        ' '2' compares '2' with '3' and fails. The stage acmPrePayFlag and acmSpecialFlag are
        ' compared with the row's acmAutoPrePayFlag and acmProcessType. The pass columns have no
        ' NullIF, so for them only null, not '', is a wildcard.
        strSql = strSql & "  From " & parStageTableName & " S " & vbCrLf & _
               "               Join " & parVisaTableName & " M On " & vbCrLf & _
               "                       IsNull(IsNull(NullIF(S.acmKidNum,''), M.acmKidNum), '')=IsNull(M.acmKidNum, '') " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmProdLevelKind,''), M.acmProdLevelKind) ,'0')=IsNull(M.acmProdLevelKind,'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmEtcPayment,''),  M.acmEtcPayment),'0')=IsNull(M.acmEtcPayment,'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmProdKind,'') , M.acmProdKind),'0')=IsNull(M.acmProdKind,'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmProdVisaKind,''), M.acmProdVisaKind),'0')=IsNull(M.acmProdVisaKind,'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmCateGrpFlag,''), M.acmCateGrpFlag),'0')=IsNull(M.acmCateGrpFlag,'0')     " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmPrePayFlag,''), M.acmAutoPrePayFlag),'0')=IsNull(M.acmAutoPrePayFlag,'0')     " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmSpecialFlag,''), M.acmProcessType),'0')=IsNull(M.acmProcessType,'0')     " & vbCrLf & _
               "                   And IsNull(S.acmAccPass,IsNull(M.acmPassFlag,'0'))=IsNull(M.acmPassFlag,'0')" & vbCrLf & _
               "                   And IsNull(S.acmDepPass,IsNull(M.acmUnitPassFlag,'0'))=IsNull(M.acmUnitPassFlag,'0')" & vbCrLf & _
               "                   And IsNull(S.acmSecPass, " & vbCrLf & _
               "                                            IsNull(" & vbCrLf & _
               "                                                    (Select IsNull(acmProdAssFlag,'0')  From actMainProd MP " & vbCrLf & _
               "                                                        Where MP.acmYear=" & parAcmYear & " And MP.acmNo=" & parAcmNo & vbCrLf & _
               "                                                         And MP.acmNo1 = " & parAcmNo1 & vbCrLf & _
               "                                                         And MP.acmNo2 = " & parAcmNo2 & vbCrLf & _
               "                                                   ),'0') " & vbCrLf & _
               "                                            )= " & vbCrLf & _
               "                       IsNull(" & vbCrLf & _
               "                               (Select IsNull(acmProdAssFlag,'0')  From actMainProd MP " & vbCrLf & _
               "                                   Where MP.acmYear=" & parAcmYear & " And MP.acmNo=" & parAcmNo & vbCrLf & _
               "                                    And MP.acmNo1 = " & parAcmNo1 & vbCrLf & _
               "                                    And MP.acmNo2 = " & parAcmNo2 & vbCrLf & _
               "                              ),'0') " & vbCrLf & _
               "               Where M.acmYear=" & parAcmYear & " And M.acmNo=" & parAcmNo & vbCrLf
        ' These filters mirror the ones on the reset statement, so the '1' step touches only rows
        ' the '0' step just cleared. The actMainProd lookup above, by contrast, always uses the
        ' literal acmNo1 and acmNo2, including 0.
        If parAcmNo1 > 0 Then
            strSql &= " And M.acmNo1=" & parAcmNo1 & vbCrLf
        End If
        If parAcmNo2 > 0 Then
            strSql &= " And M.acmNo2=" & parAcmNo2 & vbCrLf
        End If

        ' On failure the message is shown through WebMsgBox and the exception is rethrown, so the
        ' caller still sees it and can roll back its transaction.
        Try
            DBSQLTool.GetDBExec(strSql, Nothing, parSqlCn, parSqlTrans)
        Catch ex As Exception
            WebMsgBox.Show(ex.Message)
            Throw
        End Try

    End Sub

    '更新付款資料的就緒代碼
    Public Shared Sub UpdatePayReadyFlag(ByVal parStageTableName As String, ByVal parVisaTableName As String, _
                                         ByVal parAcmYear As Integer, ByVal parAcmNo As Integer, _
                                         Optional ByVal parAcmNo1 As Integer = -1, Optional ByVal parAcmNo2 As Integer = 0, _
                                         Optional ByVal parAcpPayYear As Integer = 0, Optional ByVal parAcpPayNo As Integer = 0, Optional ByVal parAcpPayNo1 As Integer = 0, _
                                         Optional ByVal parSqlCn As SqlConnection = Nothing, _
                                         Optional ByVal parSqlCm As SqlCommand = Nothing, _
                                         Optional ByVal parSqlTrans As SqlTransaction = Nothing)

        '先將編號相同者派件授權記錄改回未更新(0)
        Dim strSql As String = " Update " & parVisaTableName & " Set acpReadyFlag='0' " & vbCrLf & _
                            "               Where acmYear=" & parAcmYear & " And acmNo=" & parAcmNo & vbCrLf
        ' Uses the same reset-then-set scheme as UpdateActReadyFlag, on the acpReadyFlag of
        ' payment rows. parAcmNo1 defaults to -1 and applies when above -1, so 0 is a real
        ' sub-number filter here. The pay year and pay numbers filter only when above 0.
        If parAcmNo1 > -1 Then
            strSql &= " And acmNo1=" & parAcmNo1 & vbCrLf
        End If
        If parAcpPayYear > 0 Then
            strSql &= " And acpPayYear=" & parAcpPayYear & vbCrLf
        End If
        If parAcpPayNo > 0 Then
            strSql &= " And acpPayNo=" & parAcpPayNo & vbCrLf
        End If
        If parAcpPayNo1 > 0 Then
            strSql &= " And acpPayNo1=" & parAcpPayNo1 & vbCrLf
        End If

        '再將符合派件者資料，將就緒記號改為已更新(1)
        strSql &= "; Update " & parVisaTableName & " Set acpReadyFlag='1' "
        ' Sub-record (actMain1) values take precedence over main-record values for kid number,
        ' product level kind, product kind and category group; pay-level fields come from the pay row itself. The left
        ' joins keep pay rows that have no main or sub record, and their values then compare as ''
        ' or '0'.
        strSql = strSql & "  From " & parVisaTableName & " P " & vbCrLf & _
               "               Left Join actMain M On M.acmYear=P.acmYear And M.acmNo=P.acmNo " & vbCrLf & _
               "               Left Join actMain1 M1 On M1.acmYear=P.acmYear And M1.acmNo=P.acmNo And M1.acmNo1=P.acmNo1  " & vbCrLf & _
               "               Join " & parStageTableName & " S " & vbCrLf & _
               "                 On IsNull(NullIF(S.acmKidNum,''), IsNull(M1.acmKidNum, IsNull(M.acmKidNum,'')))=IsNull(M1.acmKidNum, IsNull(M.acmKidNum,''))" & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmProdLevelKind,''), IsNull(M1.acmProdLevelKind, M.acmProdLevelKind)) ,'0')=IsNull(IsNull(M1.acmProdLevelKind, M.acmProdLevelKind),'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmEtcPayment,''),  P.acpEtcPayment)  ,'0')=IsNull(P.acpEtcPayment,'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmProdKind,'') , IsNull(M1.acmProdKind, M.acmProdKind)) ,'0')=IsNull(IsNull(M1.acmProdKind, M.acmProdKind),'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmProdVisaKind,''), P.acpProdVisaKind)   ,'0')=IsNull(P.acpProdVisaKind,'0')  " & vbCrLf & _
               "                   And IsNull(IsNull(NullIF(S.acmSpecialFlag,''), P.acpProcessType),'0')=IsNull(P.acpProcessType,'0')     " & vbCrLf & _
               "                   And IsNull(NullIF(S.acmCateGrpFlag,''),IsNull(IsNull(M1.acmCateGrpFlag, M.acmCateGrpFlag),'0'))=IsNull(IsNull(M1.acmCateGrpFlag, M.acmCateGrpFlag),'0')     " & vbCrLf & _
               "                   And IsNull(S.acmAccPass,IsNull(P.acpPassFlag,'0'))=IsNull(P.acpPassFlag,'0')" & vbCrLf & _
               "                   And IsNull(S.acmDepPass,IsNull(P.acpUnitPassFlag,'0'))=IsNull(P.acpUnitPassFlag,'0')" & vbCrLf
        ' The prepayment flag joins the match only when parAcpPayNo1 is 0. For a call with a
        ' nonzero acpPayNo1, a stage row matches whatever its acmPrePayFlag holds.
        If parAcpPayNo1 = 0 Then
            strSql &= "                   And IsNull(IsNull(NullIF(S.acmPrePayFlag,''), P.acpAutoPrePayFlag),'0')=IsNull(P.acpAutoPrePayFlag,'0')     " & vbCrLf
        End If
        ' The Where clause repeats the reset statement's filters on alias P, so both statements
        ' cover the same rows.
        strSql = strSql & "               Where P.acmYear=" & parAcmYear & " And P.acmNo=" & parAcmNo & vbCrLf
        If parAcmNo1 > -1 Then
            strSql &= " And P.acmNo1=" & parAcmNo1 & vbCrLf
        End If
        If parAcpPayYear > 0 Then
            strSql &= " And P.acpPayYear=" & parAcpPayYear & vbCrLf
        End If
        If parAcpPayNo > 0 Then
            strSql &= " And P.acpPayNo=" & parAcpPayNo & vbCrLf
        End If
        If parAcpPayNo1 > 0 Then
            strSql &= " And P.acpPayNo1=" & parAcpPayNo1 & vbCrLf
        End If


        ' Errors are shown and rethrown, as in UpdateActReadyFlag.
        Try
            DBSQLTool.GetDBExec(strSql, Nothing, parSqlCn, parSqlTrans)
        Catch ex As Exception
            WebMsgBox.Show(ex.Message)
            Throw
        End Try

    End Sub

End Class
