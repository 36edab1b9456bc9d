/*
 * Checks BL.Emp.BIZ's record-keeping on seeded employees. It covers the CRUD classes and business
 * methods for training, employees, deputies, logins, payees, managers, rewards and punishments,
 * gifts, bonuses, insurance differences, probation assessments, rank levels and code lookups. The
 * constructor passes session values to Web.Begin and wipes and reseeds the shared tables, so each
 * test starts from four employees, two departments and two payees. Most tests insert through a
 * CRUD class, read the rows back with Rows, and delete them again. Val reads single database
 * values that no select method shows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using BL.Emp.BIZ;
using Xunit;
using Crud = BL.Emp.BIZ.CRUD;

namespace CsTests
{
    /// <summary>BL.Emp.BIZ's record-keeping jobs on employees E1, E2 (department D1), E3 (D1, left) and E4 (D2).</summary>
    public class EmpRecordTests
    {
        public EmpRecordTests()
        {
            // Same session values as the export tests; login_UserName is the user stamped as
            // ModifyUser.
            Web.Begin(("default_Year", 113), ("default_Month", 5), ("login_UserName", "tester"));
            // E3 has left (flag '1'), while E2's flag is NULL. P1 and P4 link payees to E1 and E4
            // for the manager tests.
            Db.Exec("DELETE FROM basEmployee", "DELETE FROM codDepartName", "DELETE FROM basPayName", "DELETE FROM codDepMgr", "DELETE FROM sysBaseUser",
                "DELETE FROM basEmpRPData", "DELETE FROM codRPData", "DELETE FROM codClassData", "DELETE FROM basFestivalGift", "DELETE FROM basSearchBonus",
                "DELETE FROM formInsDifData", "DELETE FROM basInsPayData", "DELETE FROM basIncomeTax", "DELETE FROM basIncomeTaxDetail", "DELETE FROM basEmpTraing",
                "DELETE FROM basTrialAssess", "DELETE FROM basEmpRankLevelCtrl", "DELETE FROM codCountryData", "DELETE FROM codZipName", "DELETE FROM basBaseData",
                "INSERT INTO basEmployee (empCode, empNum, empName, empDepCode, empLeaveFlag, empEMail, empTrialDate) VALUES ('E1', 'N1', N'王一', 'D1', '0', 'e1@x', '2024-05-01'),"
                + " ('E2', 'N2', N'李二', 'D1', NULL, 'e2@x', NULL), ('E3', 'N3', N'陳三', 'D1', '1', NULL, NULL), ('E4', 'N4', N'林四', 'D2', '0', NULL, NULL)",
                "INSERT INTO codDepartName (dptCode, dptName) VALUES ('D1', N'人事'), ('D2', N'會計')",
                "INSERT INTO basPayName (payCode, empCode, payKind, payName) VALUES ('P1', 'E1', 1, N'王一'), ('P4', 'E4', 1, N'林四')");
        }

        /// <summary>
        /// Joins rows with ";" and columns with ",". NULL becomes "null", a DateTime becomes its
        /// date only, and anything else uses ToString, so decimals keep their database scale, such
        /// as "2000.00".
        /// </summary>
        static string Rows(DataTable dt, params string[] cols) =>
            string.Join(";", dt.Rows.Cast<DataRow>().Select(r => string.Join(",", cols.Select(c => r[c] == DBNull.Value ? "null" : r[c] is DateTime d ? d.ToString("yyyy-MM-dd") : r[c].ToString()))));

        /// <summary>A new row of the table with the values, added to it.</summary>
        static DataRow Add(DataTable dt, params (string Col, object Val)[] vals)
        {
            var r = dt.NewRow();
            foreach (var (c, v) in vals) r[c] = v;
            dt.Rows.Add(r);
            // The row is returned so a test can change it and save again.
            return r;
        }

        /// <summary>
        /// As in the export tests, NULL and no row both read as "".
        /// </summary>
        static string Val(string sql) { using (var cn = new SqlConnection(Db.ConnStr)) { cn.Open(); return Convert.ToString(new SqlCommand(sql, cn).ExecuteScalar()); } }

        [Fact]
        public void IncomeTaxIndex_RebuiltFromTheDetails()
        {
            // A123 has two months in 2024 and one in 2023, and the index already holds an OLD row
            // for 2024.
            Db.Exec("INSERT INTO basIncomeTaxDetail (IncomYearMon, IncomID, TaxNo, TaxKindNo, empCode, empName, IncomSum, IncomTax, IncomPay) VALUES"
                + " ('202401', 'A123', '50', '1', 'E1', N'王一', 30000, 1000, 29000), ('202402', 'A123', '50', '1', 'E1', N'王一', 32000, 1200, 30800),"
                + " ('202302', 'A123', '50', '1', 'E1', N'王一', 1, 1, 1)",
                "INSERT INTO basIncomeTax (IncomYear, IncomID, TaxNo, TaxKindNo, IncomStartDate, IncomEndDate, IncomSum) VALUES ('2024', 'OLD', '50', '1', '202401', '202412', 5)");

            // Clearing the range first removes OLD, so only the rebuilt row remains.
            Crud.basIncomeTax.DeleteIncomeTaxData("202401", "202412");
            // One row is rebuilt for A123 from the two months in range: 30000 + 32000 = 62000
            // income, 1000 + 1200 = 2200 tax and 29000 + 30800 = 59800 paid. It runs from the
            // first month found to the last, and the 2023 month is left out.
            Assert.Equal(1, Crud.basIncomeTax.IncomeTaxDetail2IncomeTax("2024", "202401", "202412"));

            Assert.Equal("A123,62000,2200,59800,202401,202402", Rows(Crud.basIncomeTax.SelectData("2024"), "IncomID", "IncomSum", "IncomTax", "IncomPay", "IncomStartDate", "IncomEndDate"));
            // Each detail year is listed with its ROC year, newest first: 2024 is 113.
            Assert.Equal("2024,113;2023,112", Rows(Crud.basIncomeTaxDetail.SelectYear(), "IncomYear", "IncomYearChinese"));
            Assert.Equal(1, Crud.basIncomeTax.DeleteData("2024", "A123", "50", "1"));
            Assert.Empty(Crud.basIncomeTax.SelectData("2024").Rows);
        }

        [Fact]
        public void Training_GroupReplacedReportedAndDeleted()
        {
            var ds = new DataSet();
            // The always-false filter returns an empty table that carries the schema.
            var dt = Crud.basEmpTraing.SelectData(null, "AND 1=2", null);
            dt.TableName = "basEmpTraing";
            ds.Tables.Add(dt);
            Add(dt, ("traNo", "T1"), ("traGroupNo", "G1"), ("empCode", "E1"), ("traDate", new DateTime(2024, 3, 1)), ("traKind", "1"), ("traName", "Excel"), ("traMoney", 12345m));
            Add(dt, ("traNo", "T2"), ("traGroupNo", "G1"), ("empCode", "E2"), ("traDate", new DateTime(2024, 3, 1)), ("traKind", "1"), ("traName", "Excel"), ("traMoney", 500m));
            BLEmpTraing.InsertData(ds);
            // traName "xc" matches Excel as a substring, and the rows come joined with each
            // employee's number and name.
            Assert.Equal("T1,N1,王一;T2,N2,李二", Rows(Crud.basEmpTraing.SelectDataWithSearch(new Dictionary<string, string> { { "traName", "xc" } }), "traNo", "empNum", "empName"));
            Assert.Equal("T2", Rows(Crud.basEmpTraing.SelectDataWithSearch(new Dictionary<string, string> { { "empName", "李" } }), "traNo"));

            // T2 is removed from the table, not marked deleted. After UpdateData it is gone from
            // the database too, so the update rewrites the rows from the table.
            dt.Rows.RemoveAt(1);
            dt.Rows[0]["traName"] = "Word";
            BLEmpTraing.UpdateData(ds);
            Assert.Equal("T1,Word", Rows(Crud.basEmpTraing.SelectData(), "traNo", "traName"));
            // The report total is formatted with a thousands separator, so 12345 reads "12,345"
            // and shows up here as two comma-joined parts.
            Assert.Equal("N1,12,345", Rows(BLEmpTraing.RptTrainging(new Dictionary<string, string> { { "empNum", "N1" } }), "empNum", "總金額"));

            BLEmpTraing.DeleteData("T1");
            Assert.Empty(Crud.basEmpTraing.SelectData().Rows);
            var bad = new DataSet();
            bad.Tables.Add(dt.Clone());
            Add(bad.Tables[0], ("traNo", "T3"));
            // A row with no employee is refused, and the message begins with the first numbered
            // check.
            Assert.StartsWith("1.尚未選擇員工！", Assert.Throws<Exception>(() => BLEmpTraing.InsertData(bad)).Message);
        }

        [Fact]
        public void Employee_KeptUpdatedAndDeleted()
        {
            var dt = Crud.basEmployee.SelectData(null, "AND 1=2", null);
            Add(dt, ("empCode", "E9"), ("empNum", "N9"), ("empName", "趙九"), ("empDepCode", "D2"), ("empBirthday", new DateTime(1990, 1, 2)));
            Assert.Equal(1, Crud.basEmployee.InsertData(dt));
            // No order is asked for: the rows are compared sorted.
            Assert.Equal("E4,N4;E9,N9", string.Join(";", Rows(Crud.basEmployee.SelectData(null, "D2"), "empCode", "empNum").Split(';').OrderBy(r => r)));
            // false leaves out E3, the employee who left; E2's NULL flag counts as still employed.
            Assert.Equal("E1;E2;E4;E9", string.Join(";", Rows(Crud.basEmployee.SelectData(false), "empCode").Split(';').OrderBy(r => r)));
            // D1's list also leaves out E3, and its text is "empNum empName".
            Assert.Equal("E1,N1 王一;E2,N2 李二", Rows(Crud.basEmployee.SelectDDLData("D1"), "value", "text"));

            // Accepting the insert turns the edit into a Modified row, which UpdateData saves as
            // an update.
            dt.AcceptChanges();
            dt.Rows[0]["empName"] = "趙久";
            Crud.basEmployee.UpdateData(dt);
            // The class code is set through a column-to-value dictionary for the given empCode.
            Crud.basEmployee.UpdateClassCodeData(new Dictionary<string, object> { { "empCode", "E9" }, { "empClassCode", "C7" } });
            Assert.Equal("趙久,C7,1990-01-02", Rows(Crud.basEmployee.SelectData("E9", null), "empName", "empClassCode", "empBirthday"));

            Assert.Equal(1, Crud.basEmployee.DeleteData("E9"));
            Assert.Empty(Crud.basEmployee.SelectData("E9", null).Rows);
        }

        [Fact]
        public void DeputyList_AddsOtherDepartmentsManagersForAManager()
        {
            // E1 (P1) manages D1, and E4 (P4) manages D2.
            Db.Exec("INSERT INTO codDepMgr (dptCode, payCode) VALUES ('D1', 'P1'), ('D2', 'P4')");
            Assert.True(Crud.codDepMgr.IsDepMgr("P1"));
            // For manager E1, the list is D1's current staff plus other departments' managers,
            // tagged after the name, so E4 appears although E4 is in D2.
            Assert.Equal("E1,N1 王一;E2,N2 李二;E4,N4 林四【主管】", Rows(Crud.basEmployee.SelectDDLatmAgentEmpData("E1", "D1"), "value", "text"));
            // E2 manages nothing, so no other manager is added; with true, the leaver E3 is listed
            // as well.
            Assert.Equal("E1;E2;E3", Rows(Crud.basEmployee.SelectDDLatmAgentEmpData("E2", "D1", true), "value"));
        }

        [Fact]
        public void LeaverLogin_LockedAndUnlocked()
        {
            Db.Exec("INSERT INTO sysBaseUser (PK_usrNo, usrAlias, usrPwd, empCode) VALUES (1, 'wang', 'pw', 'E1'), (2, 'li', 'pw2', 'E2')");
            var dt = Crud.basEmployee.SelectData("E1", null);
            dt.Rows[0]["empLeaveFlag"] = "1";
            // Marking E1 as left locks E1's login by wrapping its password in $$.
            Assert.Equal(1, Crud.basEmployee.UpdateSysBaseUserLeaveData(dt));
            Assert.Equal("$$pw$$", Val("SELECT usrPwd FROM sysBaseUser WHERE PK_usrNo = 1"));
            // Saved again while the employee is still gone: the login stays locked once.
            Crud.basEmployee.UpdateSysBaseUserLeaveData(dt);
            // The wrapping is applied once, not again on each save.
            Assert.Equal("$$pw$$", Val("SELECT usrPwd FROM sysBaseUser WHERE PK_usrNo = 1"));

            dt.Rows[0]["empLeaveFlag"] = "0";
            // The DataRow overload undoes the lock when the flag goes back to "0". E2's login was
            // never touched.
            Crud.basEmployee.UpdateSysBaseUserLeaveData(dt.Rows[0]);
            Assert.Equal("pw,pw2", Rows(Crud.sysBaseUser.SelectDataWithSearch(null), "usrPwd").Replace(";", ","));
        }

        [Fact]
        public void Users_KeptWithTheirNumberInTheListText()
        {
            var dt = Crud.sysBaseUser.SelectEmptyDataByStringType();
            // usrLevel "" is stored as NULL, as the read below shows.
            Add(dt, ("PK_usrNo", "7"), ("usrAlias", "chen"), ("usrPwd", "x"), ("usrLevel", ""), ("usrDefYear", "113"));
            Assert.Equal(1, Crud.sysBaseUser.InsertData(dt));
            // The list text puts the user number before the alias.
            Assert.Equal("7,7 chen", Rows(Crud.sysBaseUser.SelectDDLData(7), "value", "text"));

            dt.Rows[0]["usrName"] = "陳";
            Crud.sysBaseUser.UpdateData(dt);
            Assert.Equal("陳,113,null", Rows(Crud.sysBaseUser.SelectData(7), "usrName", "usrDefYear", "usrLevel"));
            Assert.Equal(1, Crud.sysBaseUser.DeleteData(7));
        }

        [Fact]
        public void PayNames_KeptAndFoundByEmployee()
        {
            var dt = Crud.basPayName.SelectEmptyDataByStringType();
            // payCreateDTime is given as text and comes back as a date.
            Add(dt, ("payCode", "P9"), ("empCode", "E2"), ("payKind", "1"), ("payName", "李二"), ("payCreateDTime", "2024/05/01"));
            Assert.Equal(1, Crud.basPayName.InsertData(dt));
            Assert.Equal("P9,李二", Rows(Crud.basPayName.SelectDataByEmpCode("E2"), "payCode", "payName"));
            dt.Rows[0]["payName"] = "李貳";
            Crud.basPayName.UpdateData(dt.Rows[0]);
            Assert.Equal("李貳,2024-05-01", Rows(Crud.basPayName.SelectData("P9"), "payName", "payCreateDTime"));
            Assert.Equal(1, Crud.basPayName.DeleteData("P9"));
        }

        [Fact]
        public void DepartmentManagers_KeptWithTheirEmployee()
        {
            var dt = Crud.codDepMgr.SelectEmptyDataByStringType();
            Add(dt, ("dptCode", "D2"), ("payCode", "P4"));
            Assert.Equal(1, Crud.codDepMgr.InsertData(dt));
            // The manager row is read together with the employee and name behind its payCode.
            Assert.Equal("D2,P4,E4,林四", Rows(Crud.codDepMgr.SelectExtData("D2"), "dptCode", "payCode", "empCode", "empName"));
            // After AcceptChanges, the payCode change updates the existing D2 row. Update returns
            // 1 although no row keyed D2/P1 existed yet, so the row is found through its original
            // key. The join then shows E1.
            dt.AcceptChanges();
            dt.Rows[0]["payCode"] = "P1";
            Assert.Equal(1, Crud.codDepMgr.UpdateData(dt));
            Assert.Equal("D2,P1,E1,王一", Rows(Crud.codDepMgr.SelectExtData("D2"), "dptCode", "payCode", "empCode", "empName"));
            Assert.Equal(1, Crud.codDepMgr.DeleteData("D2", "P1"));
            Assert.Empty(Crud.codDepMgr.SelectData().Rows);
        }

        /// <summary>
        /// Two entries for E1 on the same day: B01 with class 1, and A03 with no class but tied to
        /// salary batch 202405/010-01.
        /// </summary>
        static void AddRP()
        {
            Db.Exec("INSERT INTO codRPData (RPCode, RPName) VALUES ('A03', N'補發'), ('B01', N'嘉獎')", "INSERT INTO codClassData (clsCode, clsName) VALUES ('1', N'平時')");
            var dt = Crud.basEmpRPData.SelectEmptyDataByStringType();
            Add(dt, ("empCode", "E1"), ("RPDate", "2024/05/02"), ("RPCode", "B01"), ("RPGroupNo", "1"), ("RPCount", "2"), ("RPMoney", "1000"), ("RPClassCode", "1"));
            Add(dt, ("empCode", "E1"), ("RPDate", "2024/05/02"), ("RPCode", "A03"), ("RPGroupNo", "1"), ("RPCount", "1"), ("RPMoney", "500"),
                ("empYearMon", "202405"), ("SalaryCode", "010-01"));
            Crud.basEmpRPData.InsertData(dt);
        }

        [Fact]
        public void RewardsAndPunishments_KeptGroupedStampedAndReported()
        {
            AddRP();
            // The code and class names are joined in, with NULL where a row has no class.
            Assert.Equal("B01,嘉獎,平時;A03,補發,null".Split(';').OrderBy(s => s), Rows(Crud.basEmpRPData.SelectCodExtData("E1", "1"), "RPCode", "RPName", "clsName").Split(';').OrderBy(s => s));
            // Grouped per employee: counts 2 + 1 = 3 and money 1000 + 500 = 1500.
            Assert.Equal("E1,3,1500", Rows(Crud.basEmpRPData.SelectGroupData("E1"), "empCode", "RPCount", "RPMoney").Replace(".00", ""));

            var rd = Crud.basEmpRPData.SelectEmptyData();
            Add(rd, ("empYearMon", "202405"), ("SalaryCode", "010-01"), ("empCode", "E1"), ("RPCode", "A03"), ("empRemitdate", new DateTime(2024, 5, 10)),
                ("empRemitNo", "R1"), ("empRemitbat", "01"), ("ModifyUser", "tester"));
            // The stamp matches on year-month, salary code, employee and code, so only A03 gets
            // it.
            Assert.Equal(1, Crud.basEmpRPData.UpdateRemitData(rd));
            Assert.Equal("A03,2024-05-10,R1;B01,null,null", Rows(Crud.basEmpRPData.SelectData("E1", new DateTime(2024, 5, 2)), "RPCode", "empRemitDate", "empRemitNo"));
            // Cancelling clears the stamp again and reports one row.
            Assert.Equal(1, Crud.basEmpRPData.CancelRemit("202405", "010-01", "E1", "A03", "tester"));
            Assert.Equal("null", Rows(Crud.basEmpRPData.SelectData("E1", new DateTime(2024, 5, 2), "A03"), "empRemitNo"));

            Assert.Equal("N1,人事,嘉獎", Rows(BLRptBasEmpRPData.GetBasEmpRPDataRptDT("AND A.RPCode = 'B01'"), "empNum", "dptName", "RPName"));
            // Both of E1's rows are deleted.
            Assert.Equal(2, Crud.basEmpRPData.DeleteData("E1"));
        }

        [Fact]
        public void RewardMail_FlagTakesTheRowOffTheList()
        {
            AddRP();
            var list = Crud.basEmpRPData.SelectSendMailListData();
            // Both unsent rows are listed with the employee's address.
            Assert.Equal("e1@x;e1@x", Rows(list, "empEMail"));
            list.Rows[0]["RPEmailFlag"] = "1";
            Assert.Equal(1, Crud.basEmpRPData.UpdateEmailFlagData(list.Rows[0]));
            // The flagged row drops off the unfiltered list.
            Assert.Single(Crud.basEmpRPData.SelectSendMailListData().Rows);
            // The filtered overload, called with these arguments, still returns the flagged row.
            Assert.Single(Crud.basEmpRPData.SelectSendMailListData("N1", "王", "D1", "", "0").Rows.Cast<DataRow>().Where(r => r["RPEmailFlag"].ToString() == "1"));

            // A row the database refuses (a flag longer than its column) is an error, not a row skipped.
            list = Crud.basEmpRPData.SelectSendMailListData();
            list.Rows[0]["RPEmailFlag"] = new string('1', 51);
            Assert.Throws<System.Data.SqlClient.SqlException>(() => Crud.basEmpRPData.UpdateEmailFlagData(list));
        }

        [Fact]
        public void RewardCodes_Kept()
        {
            var dt = Crud.codRPData.SelectEmptyDataByStringType();
            Add(dt, ("RPCode", "C01"), ("RPName", "記功"));
            Assert.Equal(1, Crud.codRPData.InsertData(dt));
            dt.Rows[0]["RPName"] = "記大功";
            Crud.codRPData.UpdateData(dt);
            Assert.Equal("C01,C01 記大功", Rows(Crud.codRPData.SelectDDLData(), "value", "text"));
            Assert.Equal(1, Crud.codRPData.DeleteData("C01"));
        }

        [Fact]
        public void FestivalGifts_KeptAndMailFlagged()
        {
            var dt = Crud.basFestivalGift.SelectEmptyDataByStringType();
            Add(dt, ("formYearMon", "202405"), ("empCode", "E1"), ("fgfKind", "1"), ("empBoundYear", "113"), ("fgfMoney", "2000"));
            Assert.Equal(1, Crud.basFestivalGift.InsertData(dt));
            // The unsent gift is listed with the employee's name and address.
            var list = Crud.basFestivalGift.SelectSendMailListData();
            Assert.Equal("E1,王一,e1@x", Rows(list, "empCode", "empName", "empEMail"));
            list.Rows[0]["fgfEmailFlag"] = "1";
            Assert.Equal(1, Crud.basFestivalGift.UpdateEmailFlagData(list));
            // Once flagged, the gift leaves the list, and the flag stays on the stored row.
            Assert.Empty(Crud.basFestivalGift.SelectSendMailListData().Rows);
            Assert.Equal("2000.00,1", Rows(Crud.basFestivalGift.SelectData("202405", "E1"), "fgfMoney", "fgfEmailFlag"));
            Assert.Equal(1, Crud.basFestivalGift.DeleteData("202405"));
        }

        [Fact]
        public void AnnualBonus_KeptAndMailFlagged()
        {
            var dt = Crud.basSearchBonus.SelectEmptyDataByStringType();
            Add(dt, ("formYearMon", "202401"), ("empCode", "E2"), ("srhBnsObjNum", "3"), ("srhBnsObjMoney", "9000"));
            Assert.Equal(1, Crud.basSearchBonus.InsertData(dt));
            var list = Crud.basSearchBonus.SelectSendMailListData();
            list.Rows[0]["srhBnsEmailFlag"] = "1";
            Assert.Equal(1, Crud.basSearchBonus.UpdateEmailFlagData(list));
            // The flag saved through the list is on the stored row.
            Assert.Equal("3,9000.00,1", Rows(Crud.basSearchBonus.SelectData("202401", "E2"), "srhBnsObjNum", "srhBnsObjMoney", "srhBnsEmailFlag"));
            Assert.Equal(1, Crud.basSearchBonus.DeleteData("202401", "E2"));
        }

        [Fact]
        public void InsuranceDifferences_KeptListedAndStamped()
        {
            var dt = Crud.formInsDifData.SelectEmptyDataByStringType();
            Add(dt, ("YearMon", "202405"), ("InsKind", "L"), ("InsMID", "M1"), ("empCode", "E1"), ("Inspay", "700"), ("ModifyYearMon", "202405"), ("SalaryCode", "010-01"));
            Assert.Equal(1, Crud.formInsDifData.InsertData(dt));
            // The value joins YearMon, InsKind and InsMID with colons, and the text adds the
            // employee.
            Assert.Equal("202405:L:M1,202405:L:M1 E1", Rows(Crud.formInsDifData.SelectDDLData(), "value", "text"));

            var rd = Crud.formInsDifData.SelectEmptyDataByStringType();
            Add(rd, ("ModifyYearMon", "202405"), ("SalaryCode", "010-01"), ("empCode", "E1"), ("empRemitNo", "R7"));
            // The stamp is found by ModifyYearMon, SalaryCode and empCode, and the amount is kept.
            Assert.Equal(1, Crud.formInsDifData.UpdateRemitData(rd));
            Assert.Equal("700,R7", Rows(Crud.formInsDifData.SelectData("202405", "L", "M1"), "Inspay", "empRemitNo"));

            Db.Exec("INSERT INTO basInsPayData (YearMon, InsKind, InsMID) VALUES ('202405', 'L', 'M1')");
            var pd = Crud.basInsPayData.SelectData("202405", "L", "M1");
            pd.Rows[0]["empRemitNo"] = "R8";
            // The number is written from the row that was read back and edited.
            Assert.Equal(1, Crud.basInsPayData.UpdateRemitData(pd));
            Assert.Equal("R8", Rows(Crud.basInsPayData.SelectData("202405", "L", "M1"), "empRemitNo"));
            Assert.Equal(1, Crud.formInsDifData.DeleteData("202405"));
        }

        [Fact]
        public void ProbationAssessments_NumberedPagedAndListed()
        {
            var dt = Crud.basTrialAssess.SelectbasTrialAssessDT("AND 1=2");
            // The first number for E1 is 1.
            Add(dt, ("formYearMon", "202405"), ("empCode", "E1"), ("trlNo", Crud.basTrialAssess.GetNewTrlNo("E1")), ("trlPostponeFlag", "1"));
            Crud.basTrialAssess.InsertbasTrialAssessDT(dt);
            // After one insert the next number is 2. The same row is then inserted again under the
            // new number and month.
            dt.Rows[0]["trlNo"] = Crud.basTrialAssess.GetNewTrlNo("E1");
            Assert.Equal(2, dt.Rows[0]["trlNo"]);
            dt.Rows[0]["formYearMon"] = "202406";
            dt.Rows[0]["trlPostponeFlag"] = "0";
            Crud.basTrialAssess.InsertbasTrialAssessDT(dt);
            dt.Rows[0]["trlResult"] = "通過";
            Crud.basTrialAssess.UpdatebasTrialAssessDT(dt);

            // On page 1 of E1's rows the later month comes first and gets RowID 1.
            Assert.Equal("1,202406,2,通過;2,202405,1,null", Rows(Crud.basTrialAssess.SelectbasTrialAssessPageDT("AND A.empCode = @emp", 1, 5,
                new Dictionary<string, string> { { "@emp", "E1" } }, null), "RowID", "formYearMon", "trlNo", "trlResult"));
            // These arguments return only the row numbered 2.
            Assert.Equal("2,202405", Rows(Crud.basTrialAssess.SelectbasTrialAssessPageDT("", 2, 2, null, null), "RowID", "formYearMon"));
            // Only trial 1 was flagged as postponed.
            Assert.Equal("1", Rows(Crud.basTrialAssess.SelectEmpPostponeDT("E1"), "trlNo"));
            Assert.Equal("王一,人事", Rows(Crud.basTrialAssess.RptbasTrialAssessDT("202406", "E1", "2"), "empName", "dptName"));
            // E1's two assessments are counted per employee, with the department name.
            Assert.Equal("E1,人事,2", Rows(BLRptTrialEmpList.GetTrialEmpListDT(""), "empCode", "dptName", "trlCount"));
        }

        [Fact]
        public void RankLevels_KeptWithTheRateAsAFraction()
        {
            var dt = Crud.basEmpRankLevelCtrl.SelectbasEmpRankLevelCtrlDT(null, "AND 1=2", null);
            // The rate column is turned into text so the percentage can be entered as "25".
            dt.Columns["rlcRate"].DataType = typeof(string);
            Add(dt, ("rlcRankCode", "R1"), ("rlcLevelCode", "1"), ("rlcRate", "25"));
            Add(dt, ("rlcRankCode", "R1"), ("rlcLevelCode", "2"), ("rlcRate", "0"));
            Crud.basEmpRankLevelCtrl.InsertbasEmpRankLevelCtrlDT(dt);
            // The rate is stored as a fraction with four decimals: 25 becomes 0.2500 and 0 becomes
            // 0.0000.
            Assert.Equal("1,0.2500;2,0.0000", Rows(Crud.basEmpRankLevelCtrl.SelectbasEmpRankLevelCtrlDT(null, "AND A.rlcRankCode = 'R1'", "A.rlcLevelCode"), "rlcLevelCode", "rlcRate"));
            // Only level 2 is removed, leaving one row.
            Crud.basEmpRankLevelCtrl.DeletebasEmpRankLevelCtrlDT("AND A.rlcLevelCode = '2'");
            Assert.Single(Crud.basEmpRankLevelCtrl.SelectbasEmpRankLevelCtrlDT(null, null, null).Rows);
        }

        [Fact]
        public void CodeLookups_ReadTheirTables()
        {
            // XX is stopped ('1') and TW is not; zip 100 is level 2 and zip 1 is level 1.
            Db.Exec("INSERT INTO codCountryData (ctryCode, ctryName, StopFlag) VALUES ('TW', N'台灣', NULL), ('XX', N'停用', '1')",
                "INSERT INTO codClassData (clsCode, clsName) VALUES ('1', N'平時')",
                "INSERT INTO codZipName (zipCode, zipLevel, zipPost) VALUES ('100', '2', '100'), ('1', '1', NULL)",
                "INSERT INTO basBaseData (basCode, basName) VALUES ('1', N'本會')");
            Assert.Equal("D1,D1 人事", Rows(Crud.codDepartName.SelectDDLData("D1"), "value", "text"));
            Assert.Equal("會計", Rows(Crud.codDepartName.SelectData("D2"), "dptName"));
            Assert.Equal("TW", Rows(Crud.codCountryData.SelectData(), "ctryCode"));
            // A stopped country is not returned even when asked for by its code.
            Assert.Empty(Crud.codCountryData.SelectData("XX").Rows);
            Assert.Equal("平時", Rows(Crud.codClassData.SelectData(), "clsName"));
            Assert.Equal("100", Rows(Crud.codZipName.SelectDataByZipLevel("2"), "zipCode"));
            Assert.Equal("1", Rows(Crud.codZipName.SelectDataWithKey("1"), "zipLevel"));
            Assert.Equal("本會", Rows(Crud.basBaseData.SelectBasBaseDataDT(), "basName"));
        }
    }
}
