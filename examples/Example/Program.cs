/*
 * Sets up a fake web request and session, then runs a series of steps against one database. Each
 * step clears and seeds a few tables with raw SQL, calls one business method and prints the result
 * to the console. Host must run first, because it sets HttpContext.Current, which holds the
 * working year 112 in the session. Some steps reuse rows from earlier steps, so their order
 * matters: step 37 reads the actVisa rows from step 19, and step 44 changes the actPayVisa row
 * from step 30.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.SessionState;
using System.Web.UI.WebControls;

// One typical job of each part, on a few rows of its own, against the running SQL Server stand-in.
static class Program
{
    static void Main()
    {
        // Runs before any business call, so every call below finds the current context and session
        // already in place.
        Host(112);

        // Seeds voucher 112-1 with two lines of 600 and 400, for units D01 and D02, so the check
        // for D01 has exactly one line from another unit.
        Sql("DELETE FROM actVisa", "DELETE FROM actMain",
            "INSERT INTO actMain (acmYear, acmNo, acmWordNum, acmUnitPassFlag) VALUES (112, 1, 'W-1', '1')",
            "INSERT INTO actVisa (acmYear, acmNo, acvNo, acvBgtDepCode, acvPlanCode, acvOutlayYear, acvOutlayCode, acvMoney) VALUES " +
            "(112, 1, 1, 'D01', 'P1', 112, '5101', 600), (112, 1, 2, 'D02', 'P1', 112, '5102', 400)");
        Console.WriteLine("BL.ActFun.Biz: other units' lines of voucher 112-1 for D01: " + BL.ActFun.Biz.DataChecker.CheckAutoDepPassByDepUser(112, 1, "D01"));

        Sql("DELETE FROM codDepartName", "INSERT INTO codDepartName (dptCode, dptName) VALUES ('D01', 'Accounting'), ('D02', 'Personnel')");
        var ddl = new DropDownList();
        // The list is passed by ref and is read again afterwards, so its Items and SelectedValue
        // reflect whatever the call left in it.
        BL.SetDLLData.Biz.codDepartName.LoadDDLDepName(ref ddl, "2", "D02", true);
        Console.WriteLine("BL.SetDLLData.Biz: departments: " + string.Join(", ", ddl.Items.Cast<ListItem>().Select(i => i.Value + "=" + i.Text)) + "; selected " + ddl.SelectedValue);

        // The travel detail's 700 + 300 equals the visa's 1000, so the travel total and the visa
        // total agree.
        Sql("DELETE FROM actPayVisa", "DELETE FROM actPayDtlTrl",
            "INSERT INTO actPayVisa (acmYear, acmNo, acmNo1, acvNo, acpPayYear, acpPayNo, acpPayNoPrv, acvMoney) VALUES (112, 1, 0, 1, 112, 1, 1, 1000)",
            "INSERT INTO actPayDtlTrl (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpPayNoPrv, acpTrlNo, acdNo, acdTrlTAir, acdTrlStay) VALUES (112, 1, 0, 112, 1, 1, 1, 1, 700, 300)");
        // Starts at 0 and receives the total through the ref argument.
        double trl = 0;
        BL.ObbeNor.Biz.CheckTrlData.ChkTotalMoneyTrl2(112, 1, 0, 112, 1, ref trl);
        Console.WriteLine("BL.ObbeNor.Biz: travel total of pay 112-1 equals its visas: " + trl);

        // Reads the actVisa rows seeded at the first step. Each column named below must exist in
        // the returned table, or the DataRow indexer throws.
        var codes = BL.ActBudgetCheck.Biz.ActDataFun.GetActVisaDT(112, 1);
        Console.WriteLine("BL.ActBudgetCheck.Biz: budget-code set of case 112-1: " + string.Join("; ", codes.Rows.Cast<DataRow>().Select(r => r["acvPlanCode"] + "/" + r["acvOutlayCode"] + "/" + r["acvBgtDepCode"])));

        // Clearing chkActBgtCode first means the row printed next can only come from the call on
        // the following line.
        Sql("DELETE FROM chkActBgtCode", "DELETE FROM codOutlayCode", "INSERT INTO codOutlayCode (codCodeVer, oulOutlayCode, oulOutlayName) VALUES (112, '5101', 'Travel')");
        BL.Budget.BIZ.BLBudget.InitCheckOverBgtConfigDataByOutlayCode();
        // The CASTs are needed because SQL Server would otherwise try to convert the text to a
        // number when it meets + between a number and text.
        Console.WriteLine("BL.Budget.BIZ: seeded control rule: " + Sql1("SELECT CAST(codCodeVer AS varchar) + '-' + CAST(chsNo AS varchar) + ' ' + chkOulCode FROM chkActBgtCode"));

        // The UPDATE has no WHERE, so it sets every actPayVisa row to outlay 112/5101. Only the
        // row from the travel step exists, and its outlay code matches the one seeded above.
        Sql("DELETE FROM actPay", "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpPayNoPrv, acpMoney, acpType) VALUES (112, 1, 112, 1, 0, 1, 1000, '2')",
            "UPDATE actPayVisa SET acvOutlayYear = 112, acvOutlayCode = '5101'");
        var list = BL.Act.WS.BLRptGen11.GetPrintData(112, 1, 112, 1, 1, 0, 0, null).Tables[0];
        Console.WriteLine("BL.Act.WS: outlay list of pay 112-1: " + string.Join("; ", list.Rows.Cast<DataRow>().Select(r => r["DataNo"] + " " + r["用途別名稱"] + " " + r["CTotalMoney"])));

        Sql("DELETE FROM mmsGroupMember", "DELETE FROM mmsGroupName", "DELETE FROM mmsMsgTemplate", "DELETE FROM basPayName",
            "INSERT INTO basPayName (payCode, payName, payEMail) VALUES ('A01', 'Lin', 'lin@example.com')",
            "INSERT INTO mmsGroupName (msgGroupNo, msgGroupName) VALUES (1, 'Staff')", "INSERT INTO mmsGroupMember (msgGroupNo, payCode) VALUES (1, 'A01')",
            "INSERT INTO mmsMsgTemplate (mmtNo, mmtContent, mmtMode) VALUES (1, 'Dear {payName}, the budget is ready.', '')");
        string error = BL.Message.BIZ.BLMail.SendMailByMmtNo(1, "Budget", 1);
        // Takes the newest .eml file by write time. Last throws if the pickup directory holds no
        // mail.
        var mail = new DirectoryInfo(PickupDirectory()).GetFiles("*.eml").OrderBy(f => f.LastWriteTimeUtc).Last();
        // The first blank line separates the headers from the body, and index 1 keeps everything
        // after it.
        string body = File.ReadAllText(mail.FullName).Split(new[] { "\r\n\r\n" }, 2, StringSplitOptions.None)[1].Trim();
        // A body that is not valid Base64 raises FormatException and is kept as plain text.
        try { body = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(body)); } catch (FormatException) { }
        Console.WriteLine("BL.Message.BIZ: template mail (" + (error == "" ? "sent" : error) + "): " + body);

        // Layout 1 puts both fields on row 1: acct with length 8, and amt with length 10, 2
        // decimals and fill character '0'.
        Sql("DELETE FROM rmtMediaDetail", "DELETE FROM rmtMediaFile", "INSERT INTO rmtMediaFile (rmfNo, rmfFileName, rmfYearFormat) VALUES (1, 'PAY', 0)",
            "INSERT INTO rmtMediaDetail (rmfNo, rmdNo, rmdRowPosition, rmdDBFieldName, rmdDataType, rmdDecimalDigits, rmdFieldLength, rmdFillContent, rmdAlignment) VALUES " +
            "(1, 1, '1', 'acct', NULL, 0, 8, NULL, '1'), (1, 2, '1', 'amt', '1', 2, 10, '0', '2')");
        var payees = new DataTable();
        // The column names match the rmdDBFieldName values of the layout seeded above.
        payees.Columns.Add("acct"); payees.Columns.Add("amt");
        payees.Rows.Add("12345", "1000.5"); payees.Rows.Add("67890", "20.05");
        Console.Write("BL.Remit.Biz: media file:\n" + BL.Remit.Biz.MediaFileFun.GetMediaFile(1, ref payees));

        // The detail rows name their fields through the codes '01' and '03', which codBankDFColumn
        // maps to the salyMainData columns empPostAcc and empPayr.
        Sql("DELETE FROM salyMainData", "DELETE FROM basBankDFTop", "DELETE FROM basBankDFDetail", "DELETE FROM codBankDFColumn", "DELETE FROM cspAccNo",
            "INSERT INTO salyMainData (empYearMon, empCode, SalaryCode, empPayr, paydBankSubNo, empPostAcc, paydDepositor) VALUES ('202305', 'E1', '010-01', 30000, '0040123', '11112222', 'Lin')",
            "INSERT INTO basBankDFTop (BankNo, BankName, BranchNo, PayBankAccount, CompanyNo, YearLength, UseFlag, DoubleBytes) VALUES ('0040001', 'Bank', '0001', '123456789012', '12345678', '2', '1', 0)",
            "INSERT INTO codBankDFColumn (cbcCode, cbcName, cbcField) VALUES ('01', 'Account', 'empPostAcc'), ('03', 'Amount', 'empPayr')",
            "INSERT INTO basBankDFDetail (BankNo, OrderNo, RowPosition, VariableName, FieldSize, DecimalNum, Alignment, FillContent) VALUES ('0040001', 1, '1', '01', 14, NULL, '2', '0'), ('0040001', 2, '1', '03', 10, 2, '2', '0')",
            "INSERT INTO cspAccNo (AccNo, accFee) VALUES ('004', 10)");
        bool doubleBytes;
        Console.Write("BL.Emp.BIZ: bank transfer file:\n" + BL.Emp.BIZ.BLSaly.ExportData(new System.Collections.Generic.Dictionary<string, string> { { "EmpProvideKind", "010" },
            { "empRemitbat", "01" }, { "empRemitdate", "2023/05/10" }, { "empRemitNO", "R1" }, { "RemitName", "Example" }, { "tranType", "1" } }, out doubleBytes));

        // Clearing sysBaseUser means the query at the end of this step sees only the user created
        // by the next call.
        Sql("DELETE FROM sysBaseUser", "DELETE FROM codExchangeDepCode", "INSERT INTO codExchangeDepCode (excDepCode, depCode) VALUES ('SSO-D01', 'D01')");
        new BL.SSO.Biz.SSOControlBiz().CheckSSOUser_And_InsertData("S-1", "E001", "Lin", "SSO-D01", "Accounting");
        Console.WriteLine("BL.SSO.Biz: provisioned user: " + Sql1("SELECT empCode + ' ' + usrName + ' ' + depCode FROM sysBaseUser"));
    }

    // The web host's part: a current request with a session holding the working year.
    static void Host(int year)
    {
        var domain = AppDomain.CurrentDomain;
        // Overwrites any existing web.config with the program's own configuration file, so code
        // that looks for web.config in the base directory finds the same settings.
        File.Copy(domain.SetupInformation.ConfigurationFile, Path.Combine(domain.BaseDirectory, "web.config"), true);
        domain.SetData(".appPath", domain.BaseDirectory);
        domain.SetData(".appVPath", "/");
        domain.SetData(".:!MonoAspNetHostedApp!:.", "yes");
        var context = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(new StringWriter()));
        // Attaches an in-process, writable session with a 20-minute timeout, so context.Session is
        // usable on the next lines.
        SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("example", new SessionStateItemCollection(),
            new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
        context.Session["default_Year"] = year;
        context.Session["default_Month"] = 5;
        context.Session["login_UserName"] = "example";
        // Published last, after the session values are set.
        HttpContext.Current = context;
    }

    static string PickupDirectory() =>
        ((System.Net.Configuration.SmtpSection)ConfigurationManager.GetSection("system.net/mailSettings/smtp")).SpecifiedPickupDirectory.PickupDirectoryLocation;

    /// <summary>
    /// Runs the statements in order on one connection, with no transaction. If one fails, the later
    /// statements do not run and the earlier ones stay applied.
    /// </summary>
    static void Sql(params string[] sqls)
    {
        using (var cn = new SqlConnection(ConfigurationManager.ConnectionStrings["SqlDbConnStr"].ConnectionString))
        {
            cn.Open();
            foreach (var sql in sqls) new SqlCommand(sql, cn).ExecuteNonQuery();
        }
    }

    /// <summary>
    /// Returns the first column of the first row, or null when the query returns no rows. A null
    /// prints as an empty string in the concatenations above.
    /// </summary>
    static object Sql1(string sql)
    {
        using (var cn = new SqlConnection(ConfigurationManager.ConnectionStrings["SqlDbConnStr"].ConnectionString))
        {
            cn.Open();
            return new SqlCommand(sql, cn).ExecuteScalar();
        }
    }
}
