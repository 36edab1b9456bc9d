' Stand-in for the maker's MyExtensionsTools library (the original is not available): the extension
' methods the parts call.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports MyEnumTools.EnumDate

Namespace MyExtensionsTools

    Public Module ExtenNum

        ''' <summary>The text as an Integer; 0 when it is empty or not a whole number.</summary>
        <Extension()>
        Public Function ToMyInteger(ByVal parText As String) As Integer
            Dim v As Integer
            Integer.TryParse(parText, v)
            Return v
        End Function

        ''' <summary>The text as a Double; 0 when it is empty or not a number.</summary>
        <Extension()>
        Public Function ToMyDouble(ByVal parText As String) As Double
            Dim v As Double
            Double.TryParse(parText, v)
            Return v
        End Function

    End Module

    Public Module ExtenDate

        ' The date in the text (any form DateTime reads, or yyyyMMdd); Nothing when there is none.
        Private Function ReadDate(ByVal parText As String) As Date?
            Dim d As Date
            If Date.TryParse(parText, d) OrElse Date.TryParseExact(parText, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Nothing
        End Function

        ''' <summary>The date as an ROC (Minguo) date, three-digit year, e.g. "1120315" with
        ''' NoneSymbol; "" when the text holds no date.</summary>
        <Extension()>
        Public Function ToMyChineseDate(ByVal parText As String, ByVal parSymbol As DateSplitSymbol) As String
            Dim d As Date? = ReadDate(parText)
            If d Is Nothing Then Return ""
            Return (d.Value.Year - 1911).ToString("000") & d.Value.ToString("MMdd", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The date as a Western date, e.g. "20230315" with NoneSymbol; "" when the text holds no date.</summary>
        <Extension()>
        Public Function ToMyWesternDate(ByVal parText As String, ByVal parSymbol As DateSplitSymbol) As String
            Dim d As Date? = ReadDate(parText)
            If d Is Nothing Then Return ""
            Return d.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
