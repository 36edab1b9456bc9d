Imports System.IO
Imports System.Web
Imports BL.ObbeNor.Biz

''' <summary>
''' Checks CheckTrlData's travel-expense checks and roll-ups against one seeded batch (year 112,
''' number 1, pay 1), whose two visa lines and two trip details each total 1000. xUnit builds a new
''' instance for each test, so the constructor resets the tables every time. Each test then changes
''' one column to push a case across a boundary. The ChkTrl1Process tests first make a current
''' HttpContext with Web.Begin, so that script alerts written to the response can be read back. The
''' ready-flag tests also pass their own connection and transaction, to show the updates act on the
''' caller's uncommitted rows.
''' </summary>
Public Class CheckTrlDataTests

    ''' <summary>
    ''' Expected text when the trip total and the visa total differ; it is compared character for
    ''' character, so any change of wording in CheckTrlData breaks these tests.
    ''' </summary>
    Private Const Unequal As String = "出差旅費與動支金額不相等，請修改資料後再存檔。"
    ''' <summary>
    ''' Expected inside a script alert when the traveller has no basPayBank row and the batch is
    ''' routed to petty cash.
    ''' </summary>
    Private Const PettyCash As String = "因為出差人員沒有銀行帳號(員工編號)，因此本筆資料將會進入零用金流程。"

    Public Sub New()
        ' Runs in order on one connection: deletes first, then inserts. Visa lines are 600 + 400 =
        ' 1000. Trip 1 has one detail of 500 (air 300 + stay 200), and trip 2 has one detail of
        ' 500 (rail 500), so the trips also total 1000. Traveller E01 has no basPayBank row, which
        ' makes the petty-cash route the starting case.
        Db.Exec("DELETE FROM actMain", "DELETE FROM actMain1", "DELETE FROM actVisa", "DELETE FROM actPay", "DELETE FROM actPayVisa",
                "DELETE FROM actPayTrl", "DELETE FROM actPayDtlTrl", "DELETE FROM basPayBank", "DELETE FROM actMainStage", "DELETE FROM actPayStage",
                "INSERT INTO actMain (acmYear, acmNo, acmProdLevelKind) VALUES (112, 1, '1')",
                "INSERT INTO actVisa (acmYear, acmNo, acvNo, acvMoney) VALUES (112, 1, 1, 600), (112, 1, 2, 400)",
                "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpPayNoPrv) VALUES (112, 1, 112, 1, 0, 1)",
                "INSERT INTO actPayVisa (acmYear, acmNo, acmNo1, acvNo, acpPayYear, acpPayNo, acpPayNoPrv, acvMoney) VALUES (112, 1, 0, 1, 112, 1, 1, 600), (112, 1, 0, 2, 112, 1, 1, 400)",
                "INSERT INTO actPayTrl (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpTrlEmpCode, acpPayNoPrv) VALUES (112, 1, 0, 112, 1, 'E01', 1)",
                "INSERT INTO actPayDtlTrl (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpPayNoPrv, acpTrlNo, acdNo, acdMoney, acdTrlTAir, acdTrlStay, acdTrlTRail) VALUES " &
                "(112, 1, 0, 112, 1, 1, 1, 1, 500, 300, 200, NULL), (112, 1, 0, 112, 1, 1, 2, 1, 500, NULL, NULL, 500)")
    End Sub

    <Fact>
    Public Sub UpdateMainTableMoneyTrl2_ChecksAllTripsAndRollsUpTheTotals()
        ' Filled through a ByRef argument; the test below shows it is set even when the check
        ' throws.
        Dim total As Double
        CheckTrlData.ChkTotalMoneyTrl2(112, 1, 0, 112, 1, total)
        Assert.Equal(1000.0, total)
        ' Writes the same checked total, 1000, into the trip header, actMain and actPay.
        CheckTrlData.UpdateMainTableMoneyTrl2(112, 1, 0, 112, 1)
        ' CDec makes the comparison independent of the column's SQL numeric type.
        Assert.Equal(1000D, CDec(Db.Value("SELECT acpTrlMoney FROM actPayTrl")))
        Assert.Equal(1000D, CDec(Db.Value("SELECT acmMoney FROM actMain")))
        Assert.Equal(1000D, CDec(Db.Value("SELECT acpMoney FROM actPay")))
    End Sub

    <Fact>
    Public Sub ChkTotalMoneyTrl2_RefusesUnequalAndZeroTotals()
        ' The visa total becomes 700 + 400 = 1100 against trip details of 1000.
        Db.Exec("UPDATE actPayVisa SET acvMoney = 700 WHERE acvNo = 1")
        Dim total As Double
        Assert.Equal(Unequal, Assert.Throws(Of Exception)(Sub() CheckTrlData.ChkTotalMoneyTrl2(112, 1, 0, 112, 1, total)).Message)
        ' The trip sum is still returned although the check failed.
        Assert.Equal(1000.0, total)
        ' With no visa or detail rows, both totals are 0. They are equal, yet the zero-total
        ' message is raised instead.
        Db.Exec("DELETE FROM actPayVisa", "DELETE FROM actPayDtlTrl")
        Assert.Equal("出差旅費和動支金額不得為零，請修改資料後再存檔。", Assert.Throws(Of Exception)(Sub() CheckTrlData.ChkTotalMoneyTrl2(112, 1, 0, 112, 1, total)).Message)
    End Sub

    <Fact>
    Public Sub UpdateMainTableMoney_ChecksAndRollsUpByPayNumber()
        ' Unlike the Trl2 variant, takes no acmNo1 argument.
        CheckTrlData.UpdateMainTableMoney(112, 1, 112, 1)
        Assert.Equal(1000D, CDec(Db.Value("SELECT acpTrlMoney FROM actPayTrl")))
        Assert.Equal(1000D, CDec(Db.Value("SELECT acpMoney FROM actPay")))
        ' The trips now total 500 + 1 = 501 against visa lines of 1000.
        Db.Exec("UPDATE actPayDtlTrl SET acdMoney = 1 WHERE acpTrlNo = 2")
        ' The literal is written out instead of reusing Unequal, because the two texts differ by
        ' one character.
        Assert.Equal("出差旅費與動支金額不相等，請修改資料後在存檔。", Assert.Throws(Of Exception)(Sub() CheckTrlData.UpdateMainTableMoney(112, 1, 112, 1)).Message)
    End Sub

    <Fact>
    Public Sub ChkTrl1Process_RoutesToPettyCashOnlyWithoutBankAccountUpTo10000()
        ' The returned writer receives whatever the response sends.
        Dim page As StringWriter = Web.Begin()
        CheckTrlData.ChkTrl1Process(112, 1, 112, 1)
        ' Kinds lists actPay's visa kind and process type, then actMain's. "1 0 1 0" means petty
        ' cash: no bank account, and 1000 is within 10000.
        Assert.Equal("1 0 1 0", Kinds())
        ' The response holds its output until flushed, so the writer is empty before this call.
        HttpContext.Current.Response.Flush()
        Assert.Contains("alert(""" & PettyCash & """)", page.ToString())

        ' The visa total becomes 9600.01 + 400 = 10000.01, just over 10000, so petty cash no
        ' longer applies even without a bank account.
        Db.Exec("UPDATE actPayVisa SET acvMoney = 9600.01 WHERE acvNo = 1")
        CheckTrlData.ChkTrl1Process(112, 1, 112, 1)
        Assert.Equal("0 0 0 0", Kinds())

        ' Giving E01 a bank row and bringing the visa total back to 1000 selects the other route.
        Db.Exec("INSERT INTO basPayBank (payCode, paydNo, paydDepositorNo) VALUES ('E01', 1, '123-456')", "UPDATE actPayVisa SET acvMoney = 600 WHERE acvNo = 1")
        ' A fresh context, so the page holds only this call's output.
        page = Web.Begin()
        CheckTrlData.ChkTrl1Process(112, 1, 112, 1)
        Assert.Equal("0 1 0 1", Kinds())
        HttpContext.Current.Response.Flush()
        Assert.DoesNotContain("alert", page.ToString())
    End Sub

    ' Connections open to the stand-in now; the pool keeps a closed one open for the next call.
    Private Shared Function OpenConnections() As Integer
        ' Takes the port after the comma in "host,port"; a data source without a comma makes the
        ' index fail. It is formatted as four hex digits to match /proc/net/tcp, so 1433 becomes
        ' ":0599".
        Dim port As String = ":" & CInt(New SqlConnectionStringBuilder(Db.ConnStr).DataSource.Split(","c)(1)).ToString("X4")
        ' After the header line, field 2 is the remote address:port and field 3 the socket state,
        ' where "01" means established; this reads a Linux-only file.
        Return File.ReadLines("/proc/net/tcp").Skip(1).Select(Function(l) l.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).
            Count(Function(f) f(2).EndsWith(port) AndAlso f(3) = "01")
    End Function

    <Fact>
    Public Sub ChkTrl1Process_ClosesItsOwnConnection_AndReportsAFailedUpdate()
        Web.Begin()
        CheckTrlData.ChkTrl1Process(112, 1, 112, 1)
        ' Taken after one call, so that the pooled connection already exists; two more calls must
        ' not raise the count.
        Dim open As Integer = OpenConnections()
        CheckTrlData.ChkTrl1Process(112, 1, 112, 1)
        CheckTrlData.ChkTrl1Process(112, 1, 112, 1)
        Assert.Equal(open, OpenConnections())

        ' Existing rows are set to '0' first, so adding the check does not fail. The check then
        ' rejects the '1' that the petty-cash update writes.
        Db.Exec("UPDATE actPay SET acpProdVisaKind = '0'", "ALTER TABLE actPay ADD CONSTRAINT CK_actPay_test CHECK (acpProdVisaKind <> '1')")
        Try
            Assert.Throws(Of SqlException)(Sub() CheckTrlData.ChkTrl1Process(112, 1, 112, 1))
        Finally
            ' Dropped in Finally, so the constraint cannot outlive this test and block later
            ' tests' writes.
            Db.Exec("ALTER TABLE actPay DROP CONSTRAINT CK_actPay_test")
        End Try
        ' The connection is released even when the update throws.
        Assert.Equal(open, OpenConnections())
    End Sub

    <Fact>
    Public Sub UpdateActReadyFlag_SetsTheFlagWhereAStageRowMatchesWithBlankWildcards()
        ' A blank acmProdKind in the stage row matches anything, but its acmKidNum K9 differs from
        ' actMain's K1, so the flag is cleared to "0".
        Db.Exec("UPDATE actMain SET acmReadyFlag = '1', acmKidNum = 'K1'", "INSERT INTO actMainStage (stgNo, acmKidNum, acmProdKind) VALUES (1, 'K9', '')")
        CheckTrlData.UpdateActReadyFlag("actMainStage", "actMain", 112, 1)
        Assert.Equal("0", Db.Value("SELECT acmReadyFlag FROM actMain"))
        ' A blank acmKidNum matches as well, so every stage column now matches and the flag is
        ' set.
        Db.Exec("UPDATE actMainStage SET acmKidNum = ''")
        CheckTrlData.UpdateActReadyFlag("actMainStage", "actMain", 112, 1)
        Assert.Equal("1", Db.Value("SELECT acmReadyFlag FROM actMain"))
    End Sub

    <Fact>
    Public Sub UpdatePayReadyFlag_MatchesTheSubCaseValuesBeforeTheCases()
        ' actPay now points to sub-case 1, whose level kind is '2', while actMain's is '1'. A
        ' stage row asking for '1' therefore fails, showing that the sub-case value is the one
        ' compared.
        Db.Exec("UPDATE actPay SET acmNo1 = 1, acpReadyFlag = '1'", "INSERT INTO actMain1 (acmYear, acmNo, acmNo1, acmProdLevelKind) VALUES (112, 1, 1, '2')",
                "INSERT INTO actPayStage (stgNo, acmProdLevelKind, acmKidNum) VALUES (1, '1', '')")
        CheckTrlData.UpdatePayReadyFlag("actPayStage", "actPay", 112, 1)
        Assert.Equal("0", Db.Value("SELECT acpReadyFlag FROM actPay"))
        ' Matching the sub-case's '2' sets the flag.
        Db.Exec("UPDATE actPayStage SET acmProdLevelKind = '2'")
        CheckTrlData.UpdatePayReadyFlag("actPayStage", "actPay", 112, 1)
        Assert.Equal("1", Db.Value("SELECT acpReadyFlag FROM actPay"))
    End Sub

    <Fact>
    Public Sub ReadyFlags_SetOnRowsOfTheCallersTransaction()
        ' Stage rows with only a blank acmKidNum match any row.
        Db.Exec("INSERT INTO actMainStage (stgNo, acmKidNum) VALUES (1, '')", "INSERT INTO actPayStage (stgNo, acmKidNum) VALUES (1, '')")
        Using cn As New SqlConnection(Db.ConnStr)
            cn.Open()
            Dim tr = cn.BeginTransaction()
            ' These rows exist only inside the open transaction. Db.Value, on another connection,
            ' cannot see them until Commit.
            Using cm As New SqlCommand("INSERT INTO actMain (acmYear, acmNo, acmReadyFlag) VALUES (112, 2, '0'); " &
                                       "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpReadyFlag) VALUES (112, 2, 112, 1, 0, '0')", cn, tr)
                cm.ExecuteNonQuery()
            End Using
            CheckTrlData.UpdateActReadyFlag("actMainStage", "actMain", 112, 2, parSqlCn:=cn, parSqlTrans:=tr)
            CheckTrlData.UpdatePayReadyFlag("actPayStage", "actPay", 112, 2, parSqlCn:=cn, parSqlTrans:=tr)
            ' Committing is what lets the Db.Value reads see both flags.
            tr.Commit()
        End Using
        Assert.Equal("1 1", Db.Value("SELECT acmReadyFlag FROM actMain WHERE acmNo = 2") & " " & Db.Value("SELECT acpReadyFlag FROM actPay WHERE acmNo = 2"))
    End Sub

    ''' <summary>
    ''' Db.Value returns only the first row, which is enough because the seeded tables each hold a
    ''' single row.
    ''' </summary>
    Private Shared Function Kinds() As String
        Return String.Join(" ", Db.Value("SELECT acpProdVisaKind FROM actPay"), Db.Value("SELECT acpProcessType FROM actPay"),
                           Db.Value("SELECT acmProdVisaKind FROM actMain"), Db.Value("SELECT acmProcessType FROM actMain"))
    End Function

End Class
