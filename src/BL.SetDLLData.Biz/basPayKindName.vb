' Fills a drop-down list with every row of the basPayKindName table, read with one unfiltered
' query and handed to BindData.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.SqlClient

Imports MyDBTools.DBSQLTool
Imports MyWebTools.DDLTools

Public Class basPayKindName

    Public Shared Sub LoadDDLPayKind(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                    ByVal parEmptyTxtFlag As Boolean)
        Dim dbStr As String = ""
        Dim sqlStr As String = ""
        Dim dt As DataTable

        sqlStr = " Select * From basPayKindName "

        dt = MyDBTools.DBSQLTool.GetDBTable(sqlStr)

        ' CTRL_EMPTY_TEXT goes to BindData only when the caller asks for it; otherwise that
        ' argument is Nothing.
        If parEmptyTxtFlag = True Then
            BindData(parDDL, dt, CTRL_EMPTY_TEXT, Nothing, False, False)
        Else
            BindData(parDDL, dt, Nothing, Nothing, False, False)
        End If

    End Sub

End Class
