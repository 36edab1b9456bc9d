' Runs read-only checks against the actVisa and actMain tables and returns each result as an
' integer count. The first two checks use the same year, number and budget unit parameters and
' take an optional connection and transaction, which are handed to DBSQLTool.GetDBTable. The third
' check calls a scalar database function with no caller connection or transaction. No method
' depends on another, so they can be called in any order.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports MyDBTools
Imports ToolsFun


Public Class DataChecker

    ''' <summary>
    ''' 检查自动分发预算单位审核时，其它预算单位的批次是否通过
    ''' </summary>
    Public Shared Function CheckAutoDepPassByDepUser(ByVal parAcmYear As Integer, _
                                                         ByVal parAcmNo As Integer, _
                                                         ByVal parAcvBgtDepCode As String, _
                                                         Optional ByVal parSqlCn As System.Data.SqlClient.SqlConnection = Nothing, _
                                                         Optional ByVal parSqlTrans As System.Data.SqlClient.SqlTransaction = Nothing) As Integer
        Dim sqlStr As String = Nothing

        ' Matches every actVisa row with the same year and number whose budget unit code differs
        ' from the given one. No pass status is tested here, so 0 means the given unit is the only
        ' one on that record.
        sqlStr = " Select * From actVisa Where acmYear=@parAcmYear And acmNo=@parAcmNo And acvBgtDepCode<>@parAcvBgtDepCode "

     
        Dim pc As New DBBaseTool.ParameterCollection
        ' The year is bound as SmallInt even though it is passed as Integer, so it must fall
        ' within -32768..32767.
        pc.Add(DBSQLTool.GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        pc.Add(DBSQLTool.GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        pc.Add(DBSQLTool.GetSqlParameter("@parAcvBgtDepCode", parAcvBgtDepCode, SqlDbType.VarChar))
        ' The connection and transaction are passed through unchanged, so the query can run inside
        ' the caller's transaction when both are supplied.
        Dim mTable As DataTable = DBSQLTool.GetDBTable(sqlStr, pc, parSqlCn, parSqlTrans)

        ' Returns the number of matching rows rather than a yes/no value.
        Return mTable.Rows.Count

    End Function

    Public Shared Function CheckDepPassByOtherDep(ByVal parAcmYear As Integer, _
                                                  ByVal parAcmNo As Integer, _
                                                  ByVal parAcvBgtDepCode As String, _
                                                  Optional ByVal parSqlCn As System.Data.SqlClient.SqlConnection = Nothing, _
                                                  Optional ByVal parSqlTrans As System.Data.SqlClient.SqlTransaction = Nothing) As Integer
        Dim sqlStr As String = Nothing

        ' Joins each visa row to its actMain header on year and number and keeps it only when
        ' acmUnitPassFlag is '1'; a null flag counts as '0'. The flag is on the header, so the
        ' other units' rows are either all counted or none are. For example, with units A, B and
        ' C, a flag of '1' and code A, the result is 2; with a null flag it is 0.
        sqlStr = " Select * From actVisa V " & vbCrLf & _
                 "       Join actMain M On V.acmYear=@parAcmYear And M.acmYear=@parAcmYear " & vbCrLf & _
                 "                       And V.acmYear=M.acmYear And V.acmNo=M.acmNo" & vbCrLf & _
                 "           Where V.acmYear=@parAcmYear And V.acmNo=@parAcmNo " & vbCrLf & _
                 "                   And acvBgtDepCode<>@parAcvBgtDepCode And IsNull(M.acmUnitPassFlag, '0')='1'  "

        Dim pc As New DBBaseTool.ParameterCollection
        pc.Add(DBSQLTool.GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
        pc.Add(DBSQLTool.GetSqlParameter("@parAcmNo", parAcmNo, SqlDbType.Int))
        pc.Add(DBSQLTool.GetSqlParameter("@parAcvBgtDepCode", parAcvBgtDepCode, SqlDbType.VarChar))
        Dim mTable As DataTable = DBSQLTool.GetDBTable(sqlStr, pc, parSqlCn, parSqlTrans)

        Return mTable.Rows.Count

    End Function

    Public Shared Function CheckActNotPowerCnt(ByVal parAcmYear As Integer, ByVal parAcmWordNum As String, _
                                               ByVal parActAddPrvFlag As Integer, _
                                               ByVal parUsrNo As Integer, _
                                               ByVal parUsePowerNo As Integer, ByVal parUseDate As String) As Integer
        ' The year, flag, user and power numbers are written into the SQL text as numbers, while
        ' the word number and date strings are bound as parameters.
        Dim totalStr As String = "SELECT dbo.fn_ChkActNotPowerCnt(" & parAcmYear & ", @parAcmWordNum," & _
                                    parActAddPrvFlag & "," & parUsrNo & "," & parUsePowerNo & "," & _
                                    "@parUseDate)"

        Dim pc As New DBBaseTool.ParameterCollection
        pc.Add(DBSQLTool.GetSqlParameter("@parAcmWordNum", parAcmWordNum, SqlDbType.VarChar))
        pc.Add(DBSQLTool.GetSqlParameter("@parUseDate", parUseDate, SqlDbType.VarChar))

        ' Both stay Nothing, so unlike the other two checks this one is not tied to a caller's
        ' transaction.
        Dim tmpSqlCn As SqlConnection = Nothing
        Dim tmpSqlTrans As SqlTransaction = Nothing

        ' The single value returned by fn_ChkActNotPowerCnt is converted to an integer through
        ' StrFun.atoi.
        Return StrFun.atoi(MsDbFun.GetDbVal(totalStr, pc, tmpSqlCn, tmpSqlTrans, -1))
    End Function

End Class
