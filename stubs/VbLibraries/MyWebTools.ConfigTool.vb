' Stand-in for the maker's MyWebTools library (the original is not available), its ConfigTool part:
' the members the parts call, reading the configuration file.
Imports System.Configuration

Namespace MyWebTools

    Public Class ConfigTool

        ''' <summary>The appSettings value of the key; Nothing when the key is missing.</summary>
        Public Shared Function GetAppSettingVal(ByVal parKey As String) As String
            Return ConfigurationManager.AppSettings(parKey)
        End Function

    End Class

End Namespace
