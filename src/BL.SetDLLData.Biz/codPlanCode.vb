' Fills a plan drop-down list from GetDepPlanDT for Default_Year, limited to some plan categories.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.SqlClient

Imports MyDBTools.DBSQLTool
Imports MyWebTools.DDLTools
Imports MySessionTools.SessionManager

Public Class codPlanCode

    Public Shared Sub LoadDDLPlanName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                       ByVal parEmptyTxtFlag As Boolean)

        Dim dt As DataTable
        Dim parWhere As String = ""

        ' In LIKE, '%_2' matches any category of at least two characters ending in 2, such as "A2"
        ' but not "2"; parWhere is empty, so it adds nothing.
        dt = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanDT(Nothing, Default_Year, Nothing, Nothing, Nothing, Nothing, ":", False, "1", " A.plnCategory Like '%_2'" & parWhere, Nothing, False, False)

        If parEmptyTxtFlag = True Then
            BindData(parDDL, dt, CTRL_EMPTY_TEXT, Nothing, False, False)
        Else
            BindData(parDDL, dt, Nothing, Nothing, False, False)
        End If

    End Sub

End Class
