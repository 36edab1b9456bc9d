Imports System.Transactions
Imports BL.ActFun.Biz

''' <summary>
''' Checks DataChecker's counts over batch 112/7, whose visa lines belong to units A1, B1, B1 and
''' none, plus a B1 line in batch 8 that must never count. The counts are of lines belonging to
''' units other than the one given: A1 sees both B1 lines but not the unit-less one. The last three
''' tests show a check reading through a passed connection and transaction, inside an ambient
''' TransactionScope, and against a user's dated power rows.
''' </summary>
Public Class DataCheckerTests

    Public Sub New()
        Db.Exec("DELETE FROM actVisa", "DELETE FROM actMain", "DELETE FROM sysUserPower",
                "INSERT INTO actMain (acmYear, acmNo, acmWordNum, acmUnitPassFlag) VALUES (112, 7, 'W-7', NULL)",
                "INSERT INTO actVisa (acmYear, acmNo, acvNo, acvBgtDepCode) VALUES (112, 7, 1, 'A1'), (112, 7, 2, 'B1'), (112, 7, 3, 'B1'), (112, 7, 4, NULL), (112, 8, 1, 'B1')")
    End Sub

    <Fact>
    Public Sub CheckAutoDepPassByDepUser_CountsOtherUnitsLinesOfTheBatch()
        Assert.Equal(2, DataChecker.CheckAutoDepPassByDepUser(112, 7, "A1"))
        Assert.Equal(1, DataChecker.CheckAutoDepPassByDepUser(112, 7, "B1"))
        Assert.Equal(0, DataChecker.CheckAutoDepPassByDepUser(112, 9, "A1"))
    End Sub

    <Fact>
    Public Sub CheckDepPassByOtherDep_CountsOnlyWhenTheUnitPassFlagIsSet()
        ' A NULL or '0' unit pass flag gives 0 whatever the lines hold; only '1' gives the count
        ' of 2.
        Assert.Equal(0, DataChecker.CheckDepPassByOtherDep(112, 7, "A1"))
        Db.Exec("UPDATE actMain SET acmUnitPassFlag = '0' WHERE acmNo = 7")
        Assert.Equal(0, DataChecker.CheckDepPassByOtherDep(112, 7, "A1"))
        Db.Exec("UPDATE actMain SET acmUnitPassFlag = '1' WHERE acmNo = 7")
        Assert.Equal(2, DataChecker.CheckDepPassByOtherDep(112, 7, "A1"))
    End Sub

    <Fact>
    Public Sub Checks_SeeTheCallersUncommittedRows()
        Using cn As New SqlConnection(Db.ConnStr)
            cn.Open()
            Dim tr As SqlTransaction = cn.BeginTransaction()
            ' The uncommitted C1 line raises A1's count from 2 to 3, but only through the passed
            ' connection and transaction.
            Using cm As New SqlCommand("INSERT INTO actVisa (acmYear, acmNo, acvNo, acvBgtDepCode) VALUES (112, 7, 5, 'C1')", cn, tr)
                cm.ExecuteNonQuery()
            End Using
            Assert.Equal(3, DataChecker.CheckAutoDepPassByDepUser(112, 7, "A1", cn, tr))
            ' Rolling back restores the count of 2.
            tr.Rollback()
        End Using
        Assert.Equal(2, DataChecker.CheckAutoDepPassByDepUser(112, 7, "A1"))
    End Sub

    <Fact>
    Public Sub Checks_JoinTheAmbientTransactionScope()
        Using scope As New TransactionScope()
            ' The helper's insert and the check's query both enlist in the scope. Disposing the
            ' scope without Complete rolls the insert back, so the count returns to 2.
            MyDBTools.DBSQLTool.GetDBExec("INSERT INTO actVisa (acmYear, acmNo, acvNo, acvBgtDepCode) VALUES (112, 7, 5, 'C1')")
            Assert.Equal(3, DataChecker.CheckAutoDepPassByDepUser(112, 7, "A1"))
        End Using
        Assert.Equal(2, DataChecker.CheckAutoDepPassByDepUser(112, 7, "A1"))
    End Sub

    <Fact>
    Public Sub CheckActNotPowerCnt_CountsLinesOutsideTheUsersPower()
        ' User 5 holds power 3 over unit B1 for all of 2023.
        Db.Exec("INSERT INTO sysUserPower (usrNo, usePowerNo, depCode, upwAddPrvFlag, upwSDate, upwEDate) VALUES (5, 3, 'B1', '0', '2023-01-01', '2023-12-31')")
        ' On 2023/06/01 the B1 lines are covered, leaving A1 and the unit-less line: 2. A third
        ' argument of 1, a date outside the range, or another user counts all 4 lines, and an
        ' unknown word number counts none.
        Assert.Equal(2, DataChecker.CheckActNotPowerCnt(112, "W-7", 0, 5, 3, "2023/06/01"))
        Assert.Equal(4, DataChecker.CheckActNotPowerCnt(112, "W-7", 1, 5, 3, "2023/06/01"))
        Assert.Equal(4, DataChecker.CheckActNotPowerCnt(112, "W-7", 0, 5, 3, "2024/01/02"))
        Assert.Equal(4, DataChecker.CheckActNotPowerCnt(112, "W-7", 0, 6, 3, "2023/06/01"))
        Assert.Equal(0, DataChecker.CheckActNotPowerCnt(112, "W-9", 0, 5, 3, "2023/06/01"))
    End Sub

End Class
