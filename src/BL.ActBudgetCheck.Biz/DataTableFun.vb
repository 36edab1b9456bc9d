' Copies a DataTable, keeping one row per distinct combination of values across all its columns.
Imports System.Data
Public Class DataTableFun
    Public Shared Function GetDistinctDT(ByVal parDT As DataTable) As DataTable
        Dim columnList As String = ""
        For Each itemColumn As DataColumn In parDT.Columns
            If columnList <> "" Then
                columnList &= ","
            End If
            columnList &= itemColumn.ColumnName.Trim
        Next
        Dim columnNames As String() = columnList.Split(",")
        ' Goes through the default view, so any row filter or sort set on it applies.
        Return parDT.DefaultView.ToTable(True, True, columnNames)
    End Function
End Class
