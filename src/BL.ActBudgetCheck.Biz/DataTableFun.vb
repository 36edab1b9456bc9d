Imports System.Data
Public Class DataTableFun
    Public Shared Function GetDistinctDT(ByVal parDT As DataTable) As DataTable
        Dim parColumnName As String = ""
        For Each itemColumn As DataColumn In parDT.Columns
            If parColumnName <> "" Then
                parColumnName &= ","
            End If
            parColumnName &= itemColumn.ColumnName.Trim
        Next
        Dim parColumnNameAry As String() = parColumnName.Split(",")
        ' Rows count as duplicates only when every column matches, and any RowFilter or Sort on
        ' DefaultView shapes the result.
        Return parDT.DefaultView.ToTable(True, True, parColumnNameAry)
    End Function
End Class
