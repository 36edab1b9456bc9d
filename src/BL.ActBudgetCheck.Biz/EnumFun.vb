''' <summary>
''' Holds an enumeration of budget check types: year, month, or both.
''' </summary>
Public Class EnumFun
    Public Enum ActBudgetCheckType
        BudgetYear = 1
        BudgetMonth = 2
        BudgetYearAndMonth = 3
    End Enum
End Class
