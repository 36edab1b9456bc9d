' Stand-in for the maker's MyDownloadTools library (the original is not available): the members the
' parts call, sending a file to the browser through the current HTTP response.
Imports System.IO
Imports System.Web

Namespace MyDownloadTools

    Public Class DownloadTool

        ''' <summary>Sends the file's bytes to the current response as an attachment under its own name.</summary>
        Public Shared Sub DownloadFile(ByVal parPath As String)
            Dim rs As HttpResponse = HttpContext.Current.Response
            rs.Clear()
            rs.ContentType = "application/octet-stream"
            rs.AddHeader("Content-Disposition", "attachment; filename=" & HttpUtility.UrlPathEncode(Path.GetFileName(parPath)))
            rs.BinaryWrite(File.ReadAllBytes(parPath))
            rs.Flush()
        End Sub

    End Class

End Namespace
