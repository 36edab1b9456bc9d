' Reads rows for one budget year from a budget table (bgtBudget by default) and returns the
' distinct account-dimension combinations as a DataTable, with columns renamed to acm/acv aliases.
' The two public queries differ only in the key column they filter on. Both first pass the table
' name through CheckTableName, because the name is concatenated into the SQL text while the year
' and number go in as parameters. The optional connection and transaction are handed straight to
' DBSQLTool.GetDBTable.
Imports BL.Budget.Biz
Imports System.Data.SqlClient
Imports MyExtensionsTools.MyExtensions
Imports MyDBTools.DBBaseTool
Imports System.Text.RegularExpressions
Imports MyDBTools
Public Class BgtDataFun

    ''' <summary>
    ''' Filters on bgtNo. The acvBgtDepCode and acmBgtDepCode columns both come from bgtDepCode, so
    ''' each row carries the same department code twice.
    ''' </summary>
    Public Shared Function GetBgtBudgetDTByBgtNo(ByVal parBgtYear As Int32,
                              ByVal parBgtNo As Int32,
                              Optional ByVal parTableName As String = "bgtBudget",
                              Optional ByVal parSqlCn As SqlConnection = Nothing,
                              Optional ByVal parSqlTrans As SqlTransaction = Nothing) As DataTable

        ' Validation runs before the SQL is built, so a rejected name throws without any query
        ' being sent.
        CheckTableName(parTableName)

        Dim strSQL As String

        strSQL = _
            " Select Distinct " & vbCrLf & _
            "        B.bgtYear As acmYear, B.bgtPlanCode As acvPlanCode, B.bgtOutlayYear As acvOutlayYear, B.bgtOutlayCode As acvOutlayCode " & vbCrLf & _
            "       , B.bgtBgtSourceCode As acvBgtSourceCode, B.bgtAccKind As acvAccKind, B.bgtBizCode As acvBizCode " & vbCrLf & _
            "       , B.bgtDepCode As acvBgtDepCode, B.bgtDepCode As acmBgtDepCode, B.bgtWorkUnitNo As acmWorkUnitNo" & vbCrLf & _
            "       From " & parTableName & " B  " & vbCrLf & _
            "       Where B.bgtYear=@parBgtYear And B.bgtNo=@parBgtNo " & vbCrLf

        'Parameters
        Dim myParameters As New ParameterCollection
        ' These names must match the @parBgtYear and @parBgtNo placeholders in strSQL exactly.
        With myParameters
            .Add(New System.Data.SqlClient.SqlParameter("@parBgtYear", parBgtYear))
            .Add(New System.Data.SqlClient.SqlParameter("@parBgtNo", parBgtNo))
        End With

        '傳回查詢的結果。
        Return DBSQLTool.GetDBTable(strSQL, myParameters, parSqlCn, parSqlTrans)

    End Function

    ''' <summary>
    ''' Same query as GetBgtBudgetDTByBgtNo but keyed on bgsNo. Distinct merges matching rows that
    ''' agree on every selected column, so three budget lines sharing all ten values come back as
    ''' one row.
    ''' </summary>
    Public Shared Function GetBgtBudgetDTByBgsNo(ByVal parBgtYear As Int32,
                           ByVal parBgsNo As Int32,
                           Optional ByVal parTableName As String = "bgtBudget",
                           Optional ByVal parSqlCn As SqlConnection = Nothing,
                           Optional ByVal parSqlTrans As SqlTransaction = Nothing) As DataTable

        CheckTableName(parTableName)

        Dim strSQL As String

        strSQL = _
            " Select Distinct " & vbCrLf & _
            "        B.bgtYear As acmYear, B.bgtPlanCode As acvPlanCode, B.bgtOutlayYear As acvOutlayYear, B.bgtOutlayCode As acvOutlayCode " & vbCrLf & _
            "       , B.bgtBgtSourceCode As acvBgtSourceCode, B.bgtAccKind As acvAccKind, B.bgtBizCode As acvBizCode " & vbCrLf & _
            "       , B.bgtDepCode As acvBgtDepCode, B.bgtDepCode As acmBgtDepCode, B.bgtWorkUnitNo As acmWorkUnitNo" & vbCrLf & _
            "       From " & parTableName & " B  " & vbCrLf & _
            "       Where B.bgtYear=@parBgtYear And B.bgsNo=@parBgsNo " & vbCrLf

        'Parameters
        Dim myParameters As New ParameterCollection
        With myParameters
            .Add(New System.Data.SqlClient.SqlParameter("@parBgtYear", parBgtYear))
            .Add(New System.Data.SqlClient.SqlParameter("@parBgsNo", parBgsNo))
        End With

        '傳回查詢的結果。
        Return DBSQLTool.GetDBTable(strSQL, myParameters, parSqlCn, parSqlTrans)

    End Function

    Private Shared Sub CheckTableName(ByVal parTableName As String)
        ' The pattern accepts only word characters, #, dots and square brackets. So
        ' "dbo.[bgtBudget]" and "#tmp" pass, while a name containing a space, quote or semicolon
        ' throws.
        If Not String.IsNullOrEmpty(parTableName) AndAlso Not Regex.IsMatch(parTableName, "^[\w#\.\[\]]+$") Then
            Throw New ArgumentException("Invalid table name.", "parTableName")
        End If
    End Sub

End Class
