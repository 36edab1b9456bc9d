/*
 * Runs BLBudget's seeding, adding and removing of over-budget check rules in chkActBgtCode, along
 * with lookups in BL.Budget.BIZ.CRUD, against a live database. The constructor sets default_Year
 * to 112, clears the tables, and seeds outlay codes 5101 and 5102 for 112 and 9 for 111, plan-PN
 * code P1, and rules chsNo 4 for 112 and chsNo 9 for 111. Rows flattens chosen columns to
 * "a,b;c,d", Rules reads year 112's rules, and PageRow builds one all-text rule row the way the
 * page sends it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using BL.Budget.BIZ;
using BL.Budget.BIZ.DataModel;
using Xunit;
using Crud = BL.Budget.BIZ.CRUD;

namespace CsTests
{
    public class BLBudgetTests
    {
        public BLBudgetTests()
        {
            Web.Begin(("default_Year", 112));
            Db.Exec("DELETE FROM chkActBgtCode", "DELETE FROM codOutlayCode", "DELETE FROM codOutlayCodePN", "DELETE FROM bgtBudget",
                "INSERT INTO codOutlayCode (codCodeVer, oulOutlayCode) VALUES (112, '5101'), (112, '5102'), (111, '9')",
                "INSERT INTO codOutlayCodePN (codCodeVer, oulOutlayCode) VALUES (112, 'P1')",
                "INSERT INTO chkActBgtCode (codCodeVer, chsNo, chkNo, chkOulCode) VALUES (112, 4, 1, '4'), (111, 9, 1, '9')");
        }

        /// <summary>
        /// DBNull prints as "null" while an empty string prints as nothing, so a seeded NULL and a
        /// blank from the page look different.
        /// </summary>
        static string Rows(DataTable dt, params string[] cols) =>
            string.Join(";", dt.Rows.Cast<DataRow>().Select(r => string.Join(",", cols.Select(c => r[c] == DBNull.Value ? "null" : r[c].ToString()))));

        /// <summary>
        /// Only version 112 rules come back, which is why rule 9 of 111 never shows.
        /// </summary>
        static DataTable Rules() => Crud.chkActBgtCode.SelectDataWithSearch(new Dictionary<string, string> { { "default_Year", "112" } });

        /// <summary>A rule as the page sends it: every column text, blanks as "".</summary>
        static DataTable PageRow(string oulCode, string flag = "1")
        {
            var dt = Crud.chkActBgtCode.SelectEmptyDataByStringType();
            var r = dt.NewRow();
            // Every column starts as "" so none stays DBNull.
            foreach (DataColumn c in dt.Columns) r[c] = "";
            r["codCodeVer"] = "112"; r["chkNo"] = "1"; r["chkOulYear"] = "112"; r["chkOulCode"] = oulCode; r["chkAutoSaveFlag"] = flag;
            dt.Rows.Add(r);
            return dt;
        }

        [Fact]
        public void Seeds_CopyTheYearsCodesUnderTheNextNumbers()
        {
            BLBudget.InitCheckOverBgtConfigDataByOutlayCode();
            BLBudget.InitCheckOverBgtConfigDataByOutlayCodePN();

            // The seeds continue numbering after the highest rule, 4: 5101 becomes 5, 5102 becomes
            // 6, and P1 becomes 7. Year 111's code 9 is not copied.
            Assert.Equal("4,null,4,null,null,null,null;5,112,5101,null,,,1;6,112,5102,null,,,1;7,112,,,null,P1,1",
                Rows(Rules(), "chsNo", "chkOulYear", "chkOulCode", "chkPlanCode", "chkPlanCodePN", "chkOulCodePN", "chkAutoSaveFlag"));
        }

        [Fact]
        public void Seed_FailingMidway_WritesNothing()
        {
            // This constraint refuses 5102, so the second seeded rule fails.
            Db.Exec("ALTER TABLE chkActBgtCode ADD CONSTRAINT CK_chkActBgtCode_test CHECK (chkOulCode <> '5102')");
            try
            {
                Assert.ThrowsAny<Exception>(() => BLBudget.InitCheckOverBgtConfigDataByOutlayCode());
            }
            finally { Db.Exec("ALTER TABLE chkActBgtCode DROP CONSTRAINT CK_chkActBgtCode_test"); }
            // Only rule 4 remains, so 5101's rule was rolled back along with the failure.
            Assert.Equal("4", Rows(Rules(), "chsNo"));
        }

        [Fact]
        public void AddAndRemove_RefuseADuplicateAndAMissingRule()
        {
            BLBudget.InsertCheckOverBgtConfigData(PageRow("5101"));
            Assert.Equal("4,4;5,5101", Rows(Rules(), "chsNo", "chkOulCode"));
            // A second add of the same code throws Exception with this exact message.
            Assert.Equal("此預算已經是管制項目，不用再設定！", Assert.Throws<Exception>(() => BLBudget.InsertCheckOverBgtConfigData(PageRow("5101"))).Message);

            // A seeded rule keeps NULL in its blank plan code: the page's "" must still remove it.
            BLBudget.InitCheckOverBgtConfigDataByOutlayCode();
            BLBudget.DeleteCheckOverBgtConfigData(PageRow("5102"));
            BLBudget.DeleteCheckOverBgtConfigData(PageRow("5101"));
            Assert.Equal("4,4", Rows(Rules(), "chsNo", "chkOulCode"));
            Assert.Equal("此預算已經不是管制項目，不用再刪除！", Assert.Throws<Exception>(() => BLBudget.DeleteCheckOverBgtConfigData(PageRow("5101"))).Message);
        }

        /// <summary>Connections open to the stand-in now; the pool keeps a closed one open for the next call.</summary>
        static int OpenConnections()
        {
            // The port after the comma in DataSource is written as four hex digits, as
            // /proc/net/tcp shows it; 1433, for example, becomes ":0599".
            string port = ":" + int.Parse(new SqlConnectionStringBuilder(Db.ConnStr).DataSource.Split(',')[1]).ToString("X4");
            // This counts entries whose remote address ends in that port and whose state is 01.
            return System.IO.File.ReadLines("/proc/net/tcp").Skip(1).Select(l => l.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                .Count(f => f[2].EndsWith(port) && f[3] == "01");
        }

        [Fact]
        public void SeedsAndAdd_CloseTheirConnections_AlsoWhenRefused()
        {
            Action[] calls = { BLBudget.InitCheckOverBgtConfigDataByOutlayCode, BLBudget.InitCheckOverBgtConfigDataByOutlayCodePN,
                () => Assert.ThrowsAny<Exception>(() => BLBudget.InsertCheckOverBgtConfigData(PageRow("5101"))) };
            foreach (var call in calls) call();
            // The first round brings the pool to a steady size, and the second round must not grow
            // it, including the refused add.
            int open = OpenConnections();
            foreach (var call in calls) call();
            Assert.Equal(open, OpenConnections());
        }

        [Fact]
        public void Crud_InsertsUpdatesFindsAndDeletesRules()
        {
            var dt = PageRow("5201");
            dt.Rows[0]["chsNo"] = "1";
            Assert.Equal(1, Crud.chkActBgtCode.InsertData(dt));
            var row = Crud.chkActBgtCode.SelectData(112, 1, 1);
            row.Rows[0]["chkMoney"] = 250m;
            Assert.Equal(1, Crud.chkActBgtCode.UpdateData(row));
            // "52" partly matches 5201, and chkMoney reads back with four decimals.
            Assert.Equal("1,5201,250.0000", Rows(Crud.chkActBgtCode.SelectDataWithSearch(new Dictionary<string, string> { { "codCodeVer", "112" }, { "chsNo", "1" }, { "chkOulCode", "52" } }), "chsNo", "chkOulCode", "chkMoney"));
            Assert.Equal(1, Crud.chkActBgtCode.DeleteData(112, 1));
            // Once rule 1 is deleted, only the seeded rule 4 remains for 112.
            Assert.Equal("4", Rows(Crud.chkActBgtCode.SelectData(112), "chsNo"));
        }

        [Fact]
        public void SelectCheckOverBgtData_ReturnsTheRulesTheCodeSetFalls()
        {
            // Rule 1 has a blank accounting kind and year 0. Rule 2's code 52 is not a prefix of
            // 5101, rule 3 has kind X, rule 4 has year 111, and rule 5 belongs to version 111.
            Db.Exec("DELETE FROM chkActBgtCode",
                "INSERT INTO chkActBgtCode (codCodeVer, chsNo, chkNo, chkOulCode, chkAccKind, chkOulYear) VALUES (112, 1, 1, '51', '', 0), (112, 2, 1, '52', NULL, NULL), (112, 3, 1, NULL, 'X', NULL), (112, 4, 1, '5101', '1', 111), (111, 5, 1, '5', NULL, NULL)");
            using (var cn = new SqlConnection(Db.ConnStr))
            {
                cn.Open();
                var tr = cn.BeginTransaction();
                // The plan code carries a quote. Only rule 1 is returned, so its 51 prefix matches
                // 5101, and its blank kind and year 0 count as any value.
                var dt = Crud.chkActBgtCode.SelectCheckOverBgtData(new OverBgtObject { CodeVer = 112, OulYear = 112, OulCode = "5101", AccKind = "1", PlanCode = "P'1" }, cn, tr);
                Assert.Equal("1", Rows(dt, "chsNo"));
            }
        }

        [Fact]
        public void BudgetSelectDataByUnique_TakesBlankPartsAsAnyValue()
        {
            Db.Exec("INSERT INTO bgtBudget (bgtYear, bgtNo, bgsNo, bgtOutlayYear, bgtPlanCode, bgtOutlayCode, bgtAccKind) VALUES (112, 1, 0, 112, 'A1', '5101', '1'), (112, 2, 0, 112, 'B1', '5101', '2'), (112, 3, 0, 112, 'B1', '5102', '1'), (112, 4, 0, 111, 'B1', '5101', '1')");
            // With a blank plan code and a null kind, budgets 1 and 2 match; budget 3 has code
            // 5102 and budget 4 has outlay year 111.
            var key = new chkActBgtCode { codCodeVer = 112, chkOulYear = 112, chkPlanCode = "", chkOulCode = "5101", chkAccKind = null };
            var dt = Crud.bgtBudget.SelectDataByUnique(key, "bgtBudget");
            // The rows are sorted by bgtNo so the expected order does not depend on the query.
            dt.DefaultView.Sort = "bgtNo";
            Assert.Equal("1;2", Rows(dt.DefaultView.ToTable(), "bgtNo"));
            // Setting the kind to 1 drops budget 2, which has kind 2.
            key.chkAccKind = "1";
            Assert.Equal("1", Rows(Crud.bgtBudget.SelectDataByUnique(key, "bgtBudget"), "bgtNo"));
        }
    }
}
