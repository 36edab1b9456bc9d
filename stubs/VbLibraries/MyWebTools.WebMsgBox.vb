' Stand-in for the maker's MyWebTools library (the original is not available): WebMsgBox, as the
' parts call it.
Imports System.Web

Namespace MyWebTools

    Public Class WebMsgBox

        ''' <summary>Writes a client-side alert with the message into the current response. A caller with
        ''' no current request gets no alert.</summary>
        Public Shared Sub Show(ByVal parMessage As String)
            If HttpContext.Current Is Nothing Then Return
            HttpContext.Current.Response.Write("<script type=""text/javascript"">alert(" & HttpUtility.JavaScriptStringEncode(parMessage, True) & ");</script>")
        End Sub

    End Class

End Namespace
