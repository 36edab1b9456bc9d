' Fills an outlay drop-down list from GetDepPlanOutlayDT for Default_Year; the two LoadDDLOulName
' overloads differ only in passing an extra WHERE text.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.SqlClient

Imports MyDBTools.DBSQLTool
Imports MyWebTools.DDLTools
Imports MySessionTools.SessionManager

Public Class codOutlayCode

    Public Shared Sub LoadDDLOulName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                    ByVal parEmptyTxtFlag As Boolean)

        Dim dt As DataTable
        ' Code joins version and outlay code, e.g. version 3 and code "X1" give "3:X1", since
        ' LTRIM strips the padding that STR adds; Name is the code, three spaces, then the name.
        ' DISTINCT drops repeated pairs.
        Dim parFields As String = " DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name "

        dt = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(parFields, Default_Year, Nothing, Nothing, Nothing, Nothing, Nothing, ":", False, "1", Nothing, Nothing)

        If parEmptyTxtFlag = True Then
            BindData(parDDL, dt, CTRL_EMPTY_TEXT, Nothing, False, False)
        Else
            BindData(parDDL, dt, Nothing, Nothing, False, False)
        End If

    End Sub

    Public Shared Sub LoadDDLOulName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                    ByVal parEmptyTxtFlag As Boolean, _
                                    ByVal parWhereTxt As String)

        Dim dt As DataTable
        Dim parFields As String = " DISTINCT  LTRIM(STR(A.codCodeVer))+':'+A.oulOutlayCode as Code, A.oulOutlayCode+ '   '+ A.oulOutlayName as Name "

        ' parWhereTxt goes in the eleventh argument, where the other overload passes Nothing;
        ' every other argument matches.
        dt = DB.LSBAct.DAT.BaseCodeDT.GetDepPlanOutlayDT(parFields, Default_Year, Nothing, Nothing, Nothing, Nothing, Nothing, ":", False, "1", parWhereTxt, Nothing)

        ' As in the first overload, CTRL_EMPTY_TEXT reaches BindData only when parEmptyTxtFlag is
        ' True.
        If parEmptyTxtFlag = True Then
            BindData(parDDL, dt, CTRL_EMPTY_TEXT, Nothing, False, False)
        Else
            BindData(parDDL, dt, Nothing, Nothing, False, False)
        End If

    End Sub

End Class
