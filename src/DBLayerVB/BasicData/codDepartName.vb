Imports System.Data
Imports MyDBTools
Imports MyDBTools.DBSQLTool

Namespace DB.BasicData.DAT

    ''' <summary>The departments (codDepartName: dptCode, dptName).</summary>
    Public Class codDepartName

        ''' <summary>What the Name column shows.</summary>
        Public Enum ShowNameType
            ''' <summary>The department's name.</summary>
            Name
        End Enum

        ''' <summary>
        ''' Departments as Code (dptCode) and Name, ordered by code: every department when parDepCode is
        ''' Nothing or "", else the department parDepCode. The positions the callers leave Nothing (2-6) do not
        ''' change the query.
        ''' </summary>
        Public Shared Function GetUserDepNameDT(ByVal parDepCode As String, _
                                                Optional ByVal parArg2 As Object = Nothing, Optional ByVal parArg3 As Object = Nothing, _
                                                Optional ByVal parArg4 As Object = Nothing, Optional ByVal parArg5 As Object = Nothing, _
                                                Optional ByVal parArg6 As Object = Nothing, _
                                                Optional ByVal parShowName As ShowNameType = ShowNameType.Name) As DataTable
            Dim prm As New DBBaseTool.ParameterCollection
            Dim sqlStr As String = "SELECT dptCode AS Code, dptName AS Name FROM codDepartName"

            If parDepCode <> "" Then
                sqlStr &= " WHERE dptCode = @dptCode"
                prm.Add(GetSqlParameter("@dptCode", parDepCode, SqlDbType.VarChar))
            End If
            Return GetDBTable(sqlStr & " ORDER BY dptCode", prm)
        End Function

    End Class

End Namespace
