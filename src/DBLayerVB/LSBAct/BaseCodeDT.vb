Imports System.Data
Imports MyDBTools
Imports MyDBTools.DBSQLTool

Namespace DB.LSBAct.DAT

    ''' <summary>The code tables of the accounts (outlay and plan codes), read for one code version (year).</summary>
    Public Class BaseCodeDT

        ''' <summary>
        ''' Outlay codes (codOutlayCode, alias A) of version parYear; see GetCodeDT. The positions the
        ''' callers leave Nothing (3-7, 12) do not change the query.
        ''' </summary>
        Public Shared Function GetDepPlanOutlayDT(ByVal parFields As String, ByVal parYear As Integer, _
                                                  Optional ByVal parArg3 As Object = Nothing, Optional ByVal parArg4 As Object = Nothing, _
                                                  Optional ByVal parArg5 As Object = Nothing, Optional ByVal parArg6 As Object = Nothing, _
                                                  Optional ByVal parArg7 As Object = Nothing, Optional ByVal parCodeSep As String = ":", _
                                                  Optional ByVal parShowStop As Boolean = False, Optional ByVal parCodeFinal As String = Nothing, _
                                                  Optional ByVal parWhere As String = Nothing, Optional ByVal parArg12 As Object = Nothing) As DataTable
            Return GetCodeDT("codOutlayCode", "oul", "Outlay", parFields, parYear, parCodeSep, parShowStop, parCodeFinal, parWhere)
        End Function

        ''' <summary>
        ''' Plan codes (codPlanCode, alias A) of version parYear; see GetCodeDT. The positions the
        ''' callers leave Nothing or False (3-6, 11-13) do not change the query.
        ''' </summary>
        Public Shared Function GetDepPlanDT(ByVal parFields As String, ByVal parYear As Integer, _
                                            Optional ByVal parArg3 As Object = Nothing, Optional ByVal parArg4 As Object = Nothing, _
                                            Optional ByVal parArg5 As Object = Nothing, Optional ByVal parArg6 As Object = Nothing, _
                                            Optional ByVal parCodeSep As String = ":", Optional ByVal parShowStop As Boolean = False, _
                                            Optional ByVal parCodeFinal As String = Nothing, Optional ByVal parWhere As String = Nothing, _
                                            Optional ByVal parArg11 As Object = Nothing, Optional ByVal parArg12 As Boolean = False, _
                                            Optional ByVal parArg13 As Boolean = False) As DataTable
            Return GetCodeDT("codPlanCode", "pln", "Plan", parFields, parYear, parCodeSep, parShowStop, parCodeFinal, parWhere)
        End Function

        ''' <summary>
        ''' SELECT parFields (a select list over alias A; Nothing gives Code "version" + parCodeSep + code
        ''' and Name "code   name") of the codes of version parYear, ordered by the first column.
        ''' Stopped codes (StopFlag '1') only when parShowStop; only codes whose CodeFinal is parCodeFinal
        ''' unless that is Nothing; parWhere, a raw condition over A, is added as given.
        ''' </summary>
        Private Shared Function GetCodeDT(ByVal parTable As String, ByVal parPrefix As String, ByVal parKind As String, _
                                          ByVal parFields As String, ByVal parYear As Integer, ByVal parCodeSep As String, _
                                          ByVal parShowStop As Boolean, ByVal parCodeFinal As String, ByVal parWhere As String) As DataTable
            Dim prm As New DBBaseTool.ParameterCollection
            Dim code As String = "A." & parPrefix & parKind & "Code"
            Dim sqlStr As String

            prm.Add(GetSqlParameter("@codCodeVer", parYear, SqlDbType.Int))
            If parFields Is Nothing Then
                parFields = " LTRIM(STR(A.codCodeVer)) + @parCodeSep + " & code & " AS Code, " & code & " + '   ' + A." & parPrefix & parKind & "Name AS Name "
                prm.Add(GetSqlParameter("@parCodeSep", parCodeSep, SqlDbType.VarChar))
            End If
            sqlStr = "SELECT " & parFields & " FROM " & parTable & " A WHERE A.codCodeVer = @codCodeVer"
            If Not parShowStop Then sqlStr &= " AND ISNULL(A." & parPrefix & "StopFlag, '') <> '1'"
            If parCodeFinal IsNot Nothing Then
                sqlStr &= " AND A." & parPrefix & "CodeFinal = @codeFinal"
                prm.Add(GetSqlParameter("@codeFinal", parCodeFinal, SqlDbType.VarChar))
            End If
            If parWhere & "" <> "" Then sqlStr &= " AND " & parWhere
            Return GetDBTable(sqlStr & " ORDER BY 1", prm)
        End Function

    End Class

End Namespace
