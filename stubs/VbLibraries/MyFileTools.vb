' Stand-in for the maker's MyFileTools library (the original is not available): the members the parts
' call. Text files are written in Big5 (code page 950), the double-byte code page the bank reads.
Imports System.IO
Imports System.Text

Namespace MyFileTools

    Public Class FileTool

        ''' <summary>Writes the text to the file (created or overwritten) in Big5.</summary>
        Public Shared Sub WriteText(ByVal parPath As String, ByVal parText As String)
            File.WriteAllText(parPath, parText, Encoding.GetEncoding(950))
        End Sub

    End Class

End Namespace
