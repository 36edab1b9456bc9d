' Stand-in for the maker's MyWebTools library (the original is not available): the members the
' parts call, filling System.Web's own WebForms controls, writing into the current response and
' reading the configuration file.
Imports System.Configuration
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

Namespace MyWebTools

    Public Class DDLTools

        ''' <summary>The text of the empty entry a list gets on request (its value is "").</summary>
        Public Const CTRL_EMPTY_TEXT As String = ""

        ''' <summary>
        ''' Replaces the items of parDDL by one item per row of parDT: value from the first column, text
        ''' from the second (the first when there is one column). When parEmptyText is not Nothing an
        ''' entry with that text and value "" comes first. The callers always pass Nothing, False, False
        ''' for the last three arguments, which change nothing.
        ''' </summary>
        Public Shared Sub BindData(ByVal parDDL As DropDownList, ByVal parDT As DataTable, ByVal parEmptyText As String, _
                                   Optional ByVal parArg4 As Object = Nothing, Optional ByVal parArg5 As Boolean = False, _
                                   Optional ByVal parArg6 As Boolean = False)
            parDDL.Items.Clear()
            If parEmptyText IsNot Nothing Then parDDL.Items.Add(New ListItem(parEmptyText, ""))
            For Each row As DataRow In parDT.Rows
                parDDL.Items.Add(New ListItem(row(Math.Min(1, parDT.Columns.Count - 1)).ToString(), row(0).ToString()))
            Next
        End Sub

        ''' <summary>The index of the first item whose value (whose text when parByText) is parValue; -1 if none.</summary>
        Public Shared Function FindIndex(ByVal parItems As ListItemCollection, ByVal parValue As String, ByVal parByText As Boolean) As Integer
            For i As Integer = 0 To parItems.Count - 1
                If If(parByText, parItems(i).Text, parItems(i).Value) = parValue Then Return i
            Next
            Return -1
        End Function

    End Class

    Public Class ConfigTool

        ''' <summary>The appSettings value of the key; Nothing when the key is missing.</summary>
        Public Shared Function GetAppSettingVal(ByVal parKey As String) As String
            Return ConfigurationManager.AppSettings(parKey)
        End Function

    End Class

    Public Class WebMsgBox

        ''' <summary>Writes a client-side alert with the message into the current response. A caller with
        ''' no current request gets no alert.</summary>
        Public Shared Sub Show(ByVal parMessage As String)
            If HttpContext.Current Is Nothing Then Return
            HttpContext.Current.Response.Write("<script type=""text/javascript"">alert(" & HttpUtility.JavaScriptStringEncode(parMessage, True) & ");</script>")
        End Sub

    End Class

End Namespace
