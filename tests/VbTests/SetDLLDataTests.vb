Imports System.Linq
Imports System.Web.UI.WebControls
Imports BL.SetDLLData.Biz

''' <summary>
''' Checks the loaders that fill a DropDownList from code tables. Each call replaces the list's
''' items, so one list is reused across calls, and a True flag puts an empty item first. Outlay and
''' plan loaders read the working year from the session that Web.Begin sets, and their values carry
''' a "year:" prefix. The department and pay-kind loaders need no context.
''' </summary>
Public Class SetDLLDataTests

    Public Sub New()
        ' Year 112 of each code table holds rows that must be left out: a stopped outlay, a
        ' non-final outlay, and plans with stops or other categories. A year-113 row checks the
        ' year filter. Departments are inserted out of code order to show the sorting.
        Db.Exec("DELETE FROM codOutlayCode", "DELETE FROM codPlanCode", "DELETE FROM codDepartName", "DELETE FROM basPayKindName",
                "INSERT INTO codOutlayCode (codCodeVer, oulOutlayCode, oulOutlayName, oulCodeFinal, oulStopFlag) VALUES " &
                "(112, 'B02', 'Travel', '1', NULL), (112, 'A01', 'Office', '1', '0'), (112, 'C03', 'Stopped', '1', '1'), (112, 'D04', 'Parent', '0', NULL), (113, 'A01', 'Office 113', '1', NULL)",
                "INSERT INTO codPlanCode (codCodeVer, plnPlanCode, plnPlanName, plnCategory, plnCodeFinal, plnStopFlag) VALUES " &
                "(112, 'P1', 'Plan one', 'A2', '1', NULL), (112, 'P2', 'Plan two', '2', '1', NULL), (112, 'P3', 'Plan three', 'B2', '1', '1'), " &
                "(112, 'P4', 'Plan four', 'C1', '1', NULL), (112, 'P5', 'Plan five', 'AB2', '1', NULL), (113, 'P1', 'Plan 113', 'X2', '1', NULL)",
                "INSERT INTO codDepartName (dptCode, dptName) VALUES ('D02', 'Personnel'), ('D01', 'Accounting'), ('D03', 'General')",
                "INSERT INTO basPayKindName (pknPayKind, pknPayKindName) VALUES ('1', 'Salary'), ('2', 'Bonus')")
    End Sub

    ' The list's items as "value|text", and the selected index.
    Private Shared Function Items(ddl As DropDownList) As String()
        ' Joins value and text with "|" so each item compares as one string; a bare "|" is the
        ' empty entry.
        Return ddl.Items.Cast(Of ListItem)().Select(Function(i) i.Value & "|" & i.Text).ToArray()
    End Function

    <Fact>
    Public Sub LoadDDLOulName_ListsTheYearsFinalUnstoppedOutlays()
        Dim ddl As New DropDownList()
        Web.Begin(112)
        codOutlayCode.LoadDDLOulName(ddl, True)
        ' Stopped C03 and non-final D04 are left out, while A01, whose stop flag is '0', stays.
        ' Items sort by code, and the text is the code, three spaces, then the name.
        Assert.Equal({"|", "112:A01|A01   Office", "112:B02|B02   Travel"}, Items(ddl))
        ' The third argument is SQL added to the query's filter and written against alias A.
        codOutlayCode.LoadDDLOulName(ddl, False, "A.oulOutlayCode LIKE 'B%'")
        Assert.Equal({"112:B02|B02   Travel"}, Items(ddl))
        ' Changing the session year to 113 lists only that year's rows.
        Web.Begin(113)
        codOutlayCode.LoadDDLOulName(ddl, False)
        Assert.Equal({"113:A01|A01   Office 113"}, Items(ddl))
    End Sub

    <Fact>
    Public Sub LoadDDLPlanName_ListsTheYearsPlansWhoseCategoryEndsInTwoAfterOneCharAtLeast()
        Dim ddl As New DropDownList()
        Web.Begin(112)
        codPlanCode.LoadDDLPlanName(ddl, True)
        ' P1 ('A2') and P5 ('AB2') qualify. P2 ('2') has no character before the 2, P3 is stopped,
        ' and P4 ends in 1.
        Assert.Equal({"|", "112:P1|P1   Plan one", "112:P5|P5   Plan five"}, Items(ddl))
        Web.Begin(113)
        codPlanCode.LoadDDLPlanName(ddl, False)
        Assert.Equal({"113:P1|P1   Plan 113"}, Items(ddl))
    End Sub

    <Fact>
    Public Sub LoadDDLDepName_AdminModesListAllWithTheEmptyEntry()
        Dim ddl As New DropDownList()
        ' Modes "2" and "3" list every department in code order. D02 is selected at index 2
        ' because the empty entry takes index 0.
        codDepartName.LoadDDLDepName(ddl, "2", "D02", True)
        Assert.Equal({"|", "D01|Accounting", "D02|Personnel", "D03|General"}, Items(ddl))
        Assert.Equal(2, ddl.SelectedIndex)
        codDepartName.LoadDDLDepName(ddl, "3", "D03", True)
        Assert.Equal(3, ddl.SelectedIndex)
        ' With both flags False, the list has no empty entry.
        codDepartName.LoadDDLDepName(ddl, "3", "D01", False, False)
        Assert.Equal({"D01|Accounting", "D02|Personnel", "D03|General"}, Items(ddl))
    End Sub

    <Fact>
    Public Sub LoadDDLDepName_OtherModesListOnlyTheGivenDepartment()
        Dim ddl As New DropDownList()
        ' Mode "1" lists only the given department, and the flag True alone adds no empty entry
        ' here. The fifth argument True does, as the call further down shows.
        codDepartName.LoadDDLDepName(ddl, "1", "D03", True)
        Assert.Equal({"D03|General"}, Items(ddl))
        Assert.Equal(0, ddl.SelectedIndex)
        ' A Nothing mode behaves like "1".
        codDepartName.LoadDDLDepName(ddl, Nothing, "D01")
        Assert.Equal({"D01|Accounting"}, Items(ddl))
        codDepartName.LoadDDLDepName(ddl, "1", "D02", True, True)
        Assert.Equal({"|", "D02|Personnel"}, Items(ddl))
        ' The department sits at index 1 behind the empty entry.
        Assert.Equal(1, ddl.SelectedIndex)
        ' The two-argument overload lists every department.
        codDepartName.LoadDDLDepName(ddl, True)
        Assert.Equal({"|", "D01|Accounting", "D02|Personnel", "D03|General"}, Items(ddl))
    End Sub

    <Fact>
    Public Sub LoadDDLPayKind_ListsEveryPayKind()
        Dim ddl As New DropDownList()
        ' Pay kinds are listed in code order, the empty entry depending on the flag.
        basPayKindName.LoadDDLPayKind(ddl, True)
        Assert.Equal({"|", "1|Salary", "2|Bonus"}, Items(ddl))
        basPayKindName.LoadDDLPayKind(ddl, False)
        Assert.Equal({"1|Salary", "2|Bonus"}, Items(ddl))
    End Sub

End Class
