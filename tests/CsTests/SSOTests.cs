/*
 * Checks how SSOControlBiz and SingleSignOnBase provision single sign-on users and look up
 * departments, against a SQL Server database reached through Db.ConnStr. The constructor resets
 * and seeds the tables. Each test then calls the business methods and reads the tables back
 * through Rows to check exactly what was written or returned.
 */
using System.Data;
using System.Data.SqlClient;
using BL.SSO.Biz;
using Xunit;

namespace CsTests
{
    public class SSOTests
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test starts from the same seed:
        /// employee E001 as user number 4, departments 10, 7 and A1, and one mapping from SSO-D10
        /// to 10. The deletes come first so rows left by other tests cannot change counts or the
        /// next number.
        /// </summary>
        public SSOTests()
        {
            Db.Exec("DELETE FROM sysBaseUser", "DELETE FROM basPayName", "DELETE FROM codDepartName", "DELETE FROM codExchangeDepCode",
                "INSERT INTO sysBaseUser (PK_usrNo, empCode, usrName, depCode) VALUES (4, 'E001', N'王小明', '10')",
                "INSERT INTO codDepartName (dptCode, dptName) VALUES ('10', N'會計室'), ('7', N'人事室'), ('A1', N'秘書室')",
                "INSERT INTO codExchangeDepCode (excDepCode, depCode) VALUES ('SSO-D10', '10')");
        }

        private static DataTable Rows(string sql)
        {
            // The adapter opens and closes its own connection while filling the table, so no
            // connection stays open between asserts.
            using (var da = new SqlDataAdapter(sql, Db.ConnStr)) { var dt = new DataTable(); da.Fill(dt); return dt; }
        }

        [Fact]
        public void CheckSSOUser_And_InsertData_InsertsANewEmployeeWithTheMappedDepartment()
        {
            Assert.True(new SSOControlBiz().CheckSSOUser_And_InsertData("S-77", "E002", "李大華", "SSO-D10", "會計室"));
            var dt = Rows("SELECT PK_usrNo, usrUserID, usrName, depCode FROM sysBaseUser WHERE empCode = 'E002'");
            Assert.Single(dt.Rows);
            // The seeded user holds number 4, so 5 shows the new user gets the next number, and
            // depCode 10 comes from the SSO-D10 mapping.
            Assert.Equal(5, dt.Rows[0]["PK_usrNo"]);
            Assert.Equal("S-77", dt.Rows[0]["usrUserID"]);
            Assert.Equal("李大華", dt.Rows[0]["usrName"]);
            Assert.Equal("10", dt.Rows[0]["depCode"]);
        }

        [Fact]
        public void CheckSSOUser_And_InsertData_LeavesAnExistingEmployeeAsHeIs()
        {
            var biz = new SSOControlBiz();
            // E001 already exists, so the call still returns true but leaves it untouched:
            // usrUserID stays null and depCode stays 10 despite the unmapped SSO-D99. Inserting
            // E003 twice yields only one row, giving a total of 2.
            Assert.True(biz.CheckSSOUser_And_InsertData("S-01", "E001", "王小明", "SSO-D99", "其他"));
            Assert.True(biz.CheckSSOUser_And_InsertData("S-02", "E003", "陳一", "SSO-D10", "會計室"));
            Assert.True(biz.CheckSSOUser_And_InsertData("S-02", "E003", "陳一", "SSO-D10", "會計室"));
            var dt = Rows("SELECT empCode, usrUserID, depCode FROM sysBaseUser ORDER BY empCode");
            Assert.Equal(2, dt.Rows.Count);
            Assert.Equal(System.DBNull.Value, dt.Rows[0]["usrUserID"]);
            Assert.Equal("10", dt.Rows[0]["depCode"]);
            Assert.Equal("E003", dt.Rows[1]["empCode"]);
        }

        [Fact]
        public void CheckSSOUser_And_InsertData_WithoutAMappingInsertsAnEmptyDepartment()
        {
            Assert.True(new SSOControlBiz().CheckSSOUser_And_InsertData("S-78", "E004", "林二", "SSO-D99", "其他"));
            // With no mapping for SSO-D99, depCode is stored as an empty string, not as NULL.
            Assert.Equal("", Rows("SELECT depCode FROM sysBaseUser WHERE empCode = 'E004'").Rows[0][0]);
        }

        [Fact]
        public void Lookups_AnswerFoundAndNotFound()
        {
            var biz = new SSOControlBiz();
            var sso = new SingleSignOnBase();
            Assert.True(biz.Check_codExchangeDepCode_Exists_excDepCode("SSO-D10"));
            Assert.False(biz.Check_codExchangeDepCode_Exists_excDepCode("SSO-D99"));
            // The SingleSignOnBase lookups return the matched code, or an empty string when none
            // matches, where SSOControlBiz returns a bool.
            Assert.Equal("10", sso.Check_codExchangeDepCode_Exists_excDepCode("SSO-D10"));
            Assert.Equal("", sso.Check_codExchangeDepCode_Exists_excDepCode("SSO-D99"));
            Assert.True(biz.Check_codDepartName_Exists_DepName("x", "人事室"));
            Assert.False(biz.Check_codDepartName_Exists_DepName("x", "總務室"));
            Assert.Equal("7", sso.Check_codDepartName_Exists_DepName("人事室"));
            Assert.Equal("", sso.Check_codDepartName_Exists_DepName("總務室"));
            Assert.True(sso.Check_sysBaseUser_Exists_SSOUser("E001"));
            Assert.False(sso.Check_sysBaseUser_Exists_SSOUser("E009"));
        }

        [Fact]
        public void Insert_basPayName_WritesThePayeeUnderTheEmployeeNumber()
        {
            new SingleSignOnBase().Insert_basPayName(Db.ConnStr, "S-79", "E005", "張三", "10");
            var dr = Rows("SELECT payCode, empCode, payName, payAliasNo, dptCode FROM basPayName").Rows[0];
            // The employee number fills both payCode and empCode, and the SSO user id goes into
            // payAliasNo.
            Assert.Equal(new object[] { "E005", "E005", "張三", "S-79", "10" }, dr.ItemArray);
        }

        [Fact]
        public void Insert_codDepartName_GivesTheNameTheNextNumericCode()
        {
            var sso = new SingleSignOnBase();
            sso.Insert_codDepartName(Db.ConnStr, "總務室");
            // Expecting 11 means the new code is one past 10, the largest numeric seeded code, so
            // the text-larger 7 and the non-numeric A1 do not decide it.
            Assert.Equal("11", sso.Check_codDepartName_Exists_DepName("總務室"));
        }

        [Fact]
        public void Insert_codExchangeDepCode_MapsTheExternalCode()
        {
            var sso = new SingleSignOnBase();
            sso.Insert_codExchangeDepCode(Db.ConnStr, "SSO-D07", "7");
            // The new mapping is read back through the lookup that user provisioning relies on.
            Assert.Equal("7", sso.Check_codExchangeDepCode_Exists_excDepCode("SSO-D07"));
        }
    }
}
