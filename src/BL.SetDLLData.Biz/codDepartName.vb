' Fills a department drop-down list through four LoadDDLDepName overloads that all end in the
' five-argument one. That overload turns the mode flag into an admin choice and fetches
' departments from DB.BasicData.DAT.codDepartName, either with or without the caller's department
' code. It then binds them and can select the caller's department. The shorter overloads only
' supply defaults.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Data
Imports System.Data.SqlClient

Imports MyDBTools.DBSQLTool
Imports MyWebTools.DDLTools


Public Class codDepartName

    ''' <summary>
    ''' Same as the four-argument overload, with no default selection.
    ''' </summary>
    Public Shared Sub LoadDDLDepName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                     ByVal parModFlag As String, _
                                     ByVal parDepCode As String)

        LoadDDLDepName(parDDL, parModFlag, parDepCode, False)

    End Sub

    Public Shared Sub LoadDDLDepName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                     ByVal parModFlag As String, _
                                     ByVal parDepCode As String, _
                                     ByVal parSetDefFlag As Boolean)

        Dim isAdmin As Boolean

        ' A Nothing list is skipped here; the five-argument overload has no such check.
        If Not parDDL Is Nothing Then

            isAdmin = False

            If (parModFlag & "" = "2" OrElse parModFlag & "" = "3") Then
                isAdmin = True
            Else
                isAdmin = False
            End If

            ' The admin result is passed in the parEmptyTxtFlag position, so modes "2" and "3"
            ' also pass CTRL_EMPTY_TEXT to BindData.
            LoadDDLDepName(parDDL, parModFlag, parDepCode, _
                           isAdmin, _
                           parSetDefFlag)

        End If


    End Sub

    Public Shared Sub LoadDDLDepName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                     ByVal parModFlag As String, _
                                     ByVal parDepCode As String, _
                                     ByVal parEmptyTxtFlag As Boolean, _
                                     ByVal parSetDefFlag As Boolean)

        Dim isAdmin As Boolean

        ' Appending "" makes a Nothing flag compare as an empty string, which counts as non-admin.
        ' For example, "3" gives an unfiltered lookup and "1" filters by parDepCode.
        If parModFlag & "" = "2" OrElse parModFlag & "" = "3" Then
            isAdmin = True
        Else
            isAdmin = False
        End If


        Dim dt As DataTable

        If isAdmin Then
            dt = DB.BasicData.DAT.codDepartName.GetUserDepNameDT(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, DB.BasicData.DAT.codDepartName.ShowNameType.Name)
        Else
            dt = DB.BasicData.DAT.codDepartName.GetUserDepNameDT(parDepCode, Nothing, Nothing, Nothing, Nothing, Nothing, DB.BasicData.DAT.codDepartName.ShowNameType.Name)
        End If


        If parEmptyTxtFlag = True Then
            BindData(parDDL, dt, CTRL_EMPTY_TEXT, Nothing, False, False)
        Else
            BindData(parDDL, dt, Nothing, Nothing, False, False)
        End If


        ' FindIndex looks up parDepCode among the bound items to pick the selection.
        If parSetDefFlag = True Then
            parDDL.SelectedIndex = FindIndex(parDDL.Items, parDepCode, False)
        End If

    End Sub

    Public Shared Sub LoadDDLDepName(ByRef parDDL As System.Web.UI.WebControls.DropDownList, _
                                    ByVal parEmptyTxtFlag As Boolean)

        ' The empty mode flag is non-admin, so the lookup takes the empty department code: every department.
        LoadDDLDepName(parDDL, "", "", parEmptyTxtFlag, False)

    End Sub


End Class
