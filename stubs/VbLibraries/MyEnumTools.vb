' Stand-in for the maker's MyEnumTools library (the original is not available): the enums the parts use.
Namespace MyEnumTools

    Public Class EnumFun

        ''' <summary>How a date's year is written; the value is what a media-file layout stores in
        ''' rmfYearFormat (0 there means not set).</summary>
        Public Enum YearFormat
            ChineseYear2Digital = 1
            ChineseYear3Digital = 2
            ChineseYear4Digital = 3
            WesterenYear4Digital = 4
        End Enum

    End Class

    Public Class EnumDate

        ''' <summary>The separator between a date's year, month and day.</summary>
        Public Enum DateSplitSymbol
            NoneSymbol = 0
        End Enum

    End Class

End Namespace
