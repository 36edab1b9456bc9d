Imports BL.ActBudgetCheck.Biz

''' <summary>
''' Checks, against a database the constructor empties and seeds with one case (year 113, case 1),
''' which plan, outlay and budget-unit codes the account-visa queries return for the case's lines,
''' sub-case lines, payment lines and mixed payment sets. ActDataFun results are set beside
''' chkActBgtCode results, where a rule of the matching stage replaces a line's codes. Under xUnit
''' each test gets a new instance, so every test starts from the constructor's seed, and the extra
''' rows one test inserts never reach another. Further tests cover budget reads, monthly-budget
''' detection, level-1 outlay codes and row de-duplication.
''' </summary>
Public Class ActBudgetCheckTests

    Public Sub New()
        ' The deletes run before the inserts so the seed does not depend on earlier rows. The
        ' rules in chkActBgtCode all use outlay O1: stage M gives unit RM, stage P with business B
        ' gives RP, and no stage with business ZZ gives RZ. codOutlayCode places O11 at level 2
        ' under the level-1 O1.
        Db.Exec("DELETE FROM actMain", "DELETE FROM actMain1", "DELETE FROM actMain2", "DELETE FROM actVisa", "DELETE FROM actVisa1", "DELETE FROM actVisa2",
                "DELETE FROM actPay", "DELETE FROM actPay1", "DELETE FROM actPayVisa", "DELETE FROM actPayVisa1", "DELETE FROM chkActBgtCode",
                "DELETE FROM bgtBudget", "DELETE FROM bgtMonth", "DELETE FROM codOutlayCode",
                "INSERT INTO actMain (acmYear, acmNo, acmWorkUnitNo) VALUES (113, 1, 'W0')",
                "INSERT INTO actVisa (acmYear, acmNo, acvNo, acvPlanCode, acvOutlayYear, acvOutlayCode, acvBizCode, acvBgtDepCode) VALUES (113, 1, 1, 'P1', 113, 'O11', 'B', 'D'), (113, 1, 2, 'A9', 113, 'X9', 'B', 'D')",
                "INSERT INTO actMain1 (acmYear, acmNo, acmNo1, acmBgtUnitNo, acmWorkUnitNo) VALUES (113, 1, 1, 'U1', 'W1')",
                "INSERT INTO actVisa1 (acmYear, acmNo, acmNo1, acvNo, acvNo1, acvOutlayCode, acvAdjustMoney) VALUES (113, 1, 1, 1, 1, 'O2', 5), (113, 1, 1, 1, 2, 'O3', 0)",
                "INSERT INTO actMain2 (acmYear, acmNo, acmNo1, acmNo2) VALUES (113, 1, 1, 1)",
                "INSERT INTO actVisa2 (acmYear, acmNo, acmNo1, acmNo2, acvNo, acvNo1, acvNo2) VALUES (113, 1, 1, 1, 1, 1, 1)",
                "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNoPrv) VALUES (113, 1, 113, 1, 1)",
                "INSERT INTO actPayVisa (acmYear, acmNo, acvNo, acpPayYear, acpPayNo, acpPayNoPrv, acvPlanCode, acvOutlayYear, acvOutlayCode, acvBizCode, acvBgtDepCode, acvMoney) VALUES (113, 1, 1, 113, 1, 1, 'P1', 113, 'O11', 'B', 'D', 10)",
                "INSERT INTO actPay1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv) VALUES (113, 1, 113, 1, 1, 1)",
                "INSERT INTO actPayVisa1 (acmYear, acmNo, acvNo, acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv, acvOutlayCode, acvMoney) VALUES (113, 1, 1, 113, 1, 1, 1, 'O4', 4)",
                "INSERT INTO chkActBgtCode (codCodeVer, chsNo, chkNo, chkActStage, chkOulCode, chkBizCode, chkBgtUnitNo) VALUES (113, 1, 1, 'M', 'O1', NULL, 'RM'), (113, 2, 1, 'P', 'O1', 'B', 'RP'), (113, 3, 1, NULL, 'O1', 'ZZ', 'RZ')",
                "INSERT INTO bgtBudget (bgtYear, bgtNo, bgsNo, bgtPlanCode, bgtOutlayYear, bgtOutlayCode, bgtDepCode) VALUES (113, 1, 10, 'P', 113, 'O1', 'D'), (113, 2, 10, 'Q', 113, 'O1', 'E')",
                "INSERT INTO bgtMonth (bgtYear, bgtNo) VALUES (113, 1)",
                "INSERT INTO codOutlayCode (codCodeVer, oulOutlayCode, oulLevel) VALUES (113, 'O1', 1), (113, 'O11', 2)")
    End Sub

    ' Plan/outlay/budget unit of each row, sorted.
    Private Shared Function Codes(dt As DataTable) As String
        ' Each row becomes plan/outlay/unit, taken from acvPlanCode, acvOutlayCode and
        ' acmBgtDepCode. Sorting makes the text independent of row order, and an empty table gives
        ' "".
        Return String.Join(" ", dt.Rows.Cast(Of DataRow).Select(Function(r) r("acvPlanCode") & "/" & r("acvOutlayCode") & "/" & r("acmBgtDepCode")).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub ActDataFun_EachLevelFallsBackToTheLevelAbove()
        ' Only the P1 line comes back, with unit W0 from actMain; the A9/X9 line does not.
        Assert.Equal("P1/O11/W0", Codes(ActDataFun.GetActVisaDT(113, 1)))
        Assert.Equal("", Codes(ActDataFun.GetActVisaDT(113, 1, True)))
        Assert.Equal("P1/O2/U1 P1/O3/U1", Codes(ActDataFun.GetActVisa1DT(113, 1, 1)))
        ' With the flag, only the O2 line remains, the one of the two with a nonzero
        ' acvAdjustMoney (5 against 0).
        Assert.Equal("P1/O2/U1", Codes(ActDataFun.GetActVisa1DT(113, 1, 1, True)))
        Assert.Equal("P1/O2/U1", Codes(ActDataFun.GetActVisa2DT(113, 1, 1, 1)))
        Assert.Equal("P1/O11/W0", Codes(ActDataFun.GetActPayVisaDT(113, 1, 113, 1)))
        ' The sub payment line keeps its own outlay O4 and takes plan P1 and unit W0 from the
        ' levels above it.
        Assert.Equal("P1/O4/W0", Codes(ActDataFun.GetActPayVisa1DT(113, 1, 113, 1, 1)))
        ' In the mixed set both the main payment line and the sub payment line carry the unit D,
        ' from acvBgtDepCode.
        Assert.Equal("P1/O11/D P1/O4/D", Codes(ActDataFun.GetActPayVisaMixDT(113, 1, 113, 1)))
    End Sub

    <Fact>
    Public Sub ChkActBgtCode_RulesOfTheStageReplaceTheLineValues()
        ' Here the A9/X9 line is kept. The P1/O11 line comes back as O1 with unit RM: O11 sits
        ' under O1, and only the stage-M rule fits, since the stage-P and ZZ rules do not.
        Assert.Equal("A9/X9/W0 P1/O1/RM", Codes(chkActBgtCode.GetActVisaDT(113, 1)))
        Assert.Equal("", Codes(chkActBgtCode.GetActVisaDT(113, 1, True)))
        Assert.Equal("P1/O2/U1 P1/O3/U1", Codes(chkActBgtCode.GetActVisa1DT(113, 1, 1)))
        Assert.Equal("P1/O2/U1", Codes(chkActBgtCode.GetActVisa1DT(113, 1, 1, True)))
        Assert.Equal("P1/O2/U1", Codes(chkActBgtCode.GetActVisa2DT(113, 1, 1, 1)))
        ' The payment line has business B, so the stage-P rule gives RP.
        Assert.Equal("P1/O1/RP", Codes(chkActBgtCode.GetActPayVisaDT(113, 1, 113, 1)))
        Assert.Equal("P1/O4/W0", Codes(chkActBgtCode.GetActPayVisa1DT(113, 1, 113, 1, 1)))
        ' The mixed set joins both rule results with the unchanged O4/D sub payment line.
        Assert.Equal("P1/O1/RM P1/O1/RP P1/O4/D", Codes(chkActBgtCode.GetActPayVisaMixDT(113, 1, 113, 1)))
    End Sub

    <Fact>
    Public Sub ChkActBgtCode_ARulesZeroYearAndEmptyCodesKeepTheLineValues()
        ' A rule of every stage as the PN seed writes it: outlay year 0 and empty codes match any line.
        Db.Exec("DELETE FROM chkActBgtCode",
                "INSERT INTO chkActBgtCode (codCodeVer, chsNo, chkNo, chkOulYear, chkPlanCode, chkOulCode, chkPlanCodePN, chkOulCodePN, chkBizCode, chkBgtSourCode, chkAccKind, chkBgtDepCode, chkBgtUnitNo) " &
                "VALUES (113, 1, 1, 0, '', '', '', '', '', '', '', '', 'RW')")
        ' One set for each query kind that the all-empty rule can reach.
        Dim sets = {chkActBgtCode.GetActVisaDT(113, 1), chkActBgtCode.GetActVisa1DT(113, 1, 1), chkActBgtCode.GetActPayVisaDT(113, 1, 113, 1),
                    chkActBgtCode.GetActPayVisa1DT(113, 1, 113, 1, 1), chkActBgtCode.GetActPayVisaMixDT(113, 1, 113, 1)}
        ' The rule's blank codes and zero year replace nothing except the unit, which becomes RW
        ' on every line.
        Assert.Equal({"A9/X9/RW P1/O11/RW", "P1/O2/RW P1/O3/RW", "P1/O11/RW", "P1/O4/RW", "P1/O11/RW P1/O4/RW"}, sets.Select(Function(dt) Codes(dt)))
        ' The outlay year, business and department keep the line's own values.
        Assert.All(sets.SelectMany(Function(dt) dt.Rows.Cast(Of DataRow)), Sub(r) Assert.Equal("113/B/D", r("acvOutlayYear") & "/" & r("acvBizCode") & "/" & r("acvBgtDepCode")))
    End Sub

    <Fact>
    Public Sub PaymentSets_KeepTheirSubCaseLeaveAPlansOutAndMatchRulesOfTheirOwnStage()
        Db.Exec("INSERT INTO actMain1 (acmYear, acmNo, acmNo1, acmBgtUnitNo, acmWorkUnitNo) VALUES (113, 1, 2, 'U2', 'W2')",
                "INSERT INTO actVisa (acmYear, acmNo, acvNo, acvPlanCode, acvOutlayYear, acvOutlayCode, acvBizCode, acvBgtDepCode) VALUES (113, 1, 3, 'P3', 113, 'O31', 'B', 'D')",
                "INSERT INTO actVisa1 (acmYear, acmNo, acmNo1, acvNo, acvNo1) VALUES (113, 1, 1, 3, 1)",
                "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNoPrv) VALUES (113, 1, 113, 2, 2)",
                "INSERT INTO actPayVisa (acmYear, acmNo, acmNo1, acvNo, acpPayYear, acpPayNo, acpPayNoPrv, acvPlanCode, acvOutlayYear, acvOutlayCode, acvBizCode, acvBgtDepCode) " &
                "VALUES (113, 1, 1, 1, 113, 2, 2, 'P5', 113, 'O51', 'B', 'D'), (113, 1, 0, 2, 113, 1, 1, 'A200', 113, 'O11', 'B', 'D')",
                "INSERT INTO actPay1 (acmYear, acmNo, acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv) VALUES (113, 1, 113, 2, 1, 2)",
                "INSERT INTO actPayVisa1 (acmYear, acmNo, acmNo1, acvNo, acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv) VALUES (113, 1, 1, 1, 113, 2, 1, 2)",
                "INSERT INTO chkActBgtCode (codCodeVer, chsNo, chkNo, chkActStage, chkPlanCode, chkBgtUnitNo) VALUES (113, 4, 1, 'P', 'P3', 'RQ'), (113, 5, 1, 'M', 'P5', 'RQ')")
        ' A sub-case's payment line: the unit of that sub-case alone.
        Assert.Equal("P5/O51/U1", Codes(ActDataFun.GetActPayVisaDT(113, 1, 113, 2)))
        ' No A plan; the sub line's blank codes come from its payment line.
        Assert.Equal("P1/O11/D P1/O4/D", Codes(ActDataFun.GetActPayVisaMixDT(113, 1, 113, 1)))
        ' Lines that only rules of other stages fit keep their own codes.
        Assert.Equal("A9/X9/W0 P1/O1/RM P3/O31/W0", Codes(chkActBgtCode.GetActVisaDT(113, 1)))
        ' The new visa line P3 only fits the stage-P rule, so in the visa stage it keeps O31 and
        ' takes U1 from its sub-case.
        Assert.Equal("P1/O2/U1 P1/O3/U1 P3/O31/U1", Codes(chkActBgtCode.GetActVisa1DT(113, 1, 1)))
        Dim pay = chkActBgtCode.GetActPayVisaDT(113, 1, 113, 2)
        Assert.Equal("P5/O51/W0", Codes(pay))
        ' The payment set must not carry an acmYear1 column.
        Assert.False(pay.Columns.Contains("acmYear1"))
        Assert.Equal("P5/O51/U1", Codes(chkActBgtCode.GetActPayVisa1DT(113, 1, 113, 2, 1)))
    End Sub

    <Fact>
    Public Sub BgtDataFun_ReadsTheBudgetOrACallerNamedTable()
        Assert.Equal("P/O1/D", Codes(BgtDataFun.GetBgtBudgetDTByBgtNo(113, 1)))
        Assert.Equal("P/O1/D Q/O1/E", Codes(BgtDataFun.GetBgtBudgetDTByBgsNo(113, 10)))
        ' #bgt is a temporary table, seen only on this connection, so the same cn is passed to the
        ' read.
        Using cn As New SqlConnection(Db.ConnStr)
            cn.Open()
            Using cm As New SqlCommand("CREATE TABLE #bgt (bgtYear smallint, bgtNo int, bgsNo int, bgtPlanCode varchar(20), bgtOutlayYear smallint, bgtOutlayCode varchar(20), " &
                                       "bgtBgtSourceCode varchar(10), bgtAccKind varchar(10), bgtBizCode varchar(10), bgtDepCode varchar(10), bgtWorkUnitNo varchar(10)); " &
                                       "INSERT INTO #bgt (bgtYear, bgtNo, bgsNo, bgtPlanCode, bgtOutlayCode, bgtDepCode) VALUES (113, 1, 10, 'T', 'O9', 'F')", cn)
                cm.ExecuteNonQuery()
            End Using
            ' With a table name given, the read comes from #bgt (T/O9/F) and not from bgtBudget.
            Assert.Equal("T/O9/F", Codes(BgtDataFun.GetBgtBudgetDTByBgtNo(113, 1, "#bgt", cn)))
        End Using
        ' A table name that carries extra SQL must be rejected with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() BgtDataFun.GetBgtBudgetDTByBgtNo(113, 1, "bgtBudget; DROP TABLE x"))
    End Sub

    <Fact>
    Public Sub GetPlanHasMonthlyBudget_FindsOnlyBudgetsWithMonthRows()
        ' The plan or the outlay may carry a "113:" version prefix. P is the plan of budget 1, the
        ' one budget with a bgtMonth row.
        Assert.Equal("P", ActDataFun.GetPlanHasMonthlyBudget(113, "113:P1", "O11"))
        Assert.Equal("P", ActDataFun.GetPlanHasMonthlyBudget(113, "P1", "113:O11"))
        Assert.True(String.IsNullOrEmpty(ActDataFun.GetPlanHasMonthlyBudget(113, "Q1")))
        ' A prefix of another version (111) finds no budget.
        Assert.True(String.IsNullOrEmpty(ActDataFun.GetPlanHasMonthlyBudget(113, "111:P1")))
    End Sub

    <Fact>
    Public Sub GetLevel1OulCode_ReturnsTheLevel1Prefix()
        ' O113 begins with the level-1 code O1.
        Assert.Equal("O1", ActDataFun.GetLevel1OulCode(113, "O113"))
    End Sub

    <Fact>
    Public Sub GetDistinctDT_FoldsRowsEqualInEveryColumn()
        Dim dt As New DataTable
        dt.Columns.Add("a") : dt.Columns.Add("b")
        dt.Rows.Add("1", "x") : dt.Rows.Add("1", "x") : dt.Rows.Add("1", "y")
        ' Of the three rows, the two identical ones fold into one, leaving 2.
        Assert.Equal(2, DataTableFun.GetDistinctDT(dt).Rows.Count)
    End Sub

End Class
