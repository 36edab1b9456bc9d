' Stand-in for the maker's MySessionTools library (the original is not available): the members the
' parts call, reading the web application's session.
Imports System.Web

Namespace MySessionTools

    Public Class SessionManager

        ''' <summary>The working year (ROC), session key "default_Year": the value SysSessions.default_Year reads.</summary>
        Public Shared ReadOnly Property Default_Year As Integer
            Get
                Return CInt(HttpContext.Current.Session("default_Year"))
            End Get
        End Property

    End Class

End Namespace
