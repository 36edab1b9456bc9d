/*
 * Checks BL.Emp.BIZ's export jobs against seeded tables. These are the bank transfer file built
 * from a fixed-width layout, the remittance number written back to the source tables, the HTML
 * remittance sheet, date codes, pick lists, layout and code upkeep, and the 250-byte income tax
 * file. The constructor passes the session values to Web.Begin, keeps the writer it returns for
 * the sheet's HTML, and wipes and reseeds every table involved. Field widths in these files are
 * counted in Big5 bytes, where a Chinese character takes two, so the asserts measure and slice
 * bytes rather than characters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using BL.Emp.BIZ;
using Xunit;
using Crud = BL.Emp.BIZ.CRUD;

namespace CsTests
{
    /// <summary>BL.Emp.BIZ's export jobs: May 2024 (113/05) salary batch 010-01 of E1 (payee at the paying bank 004) and E2 (at bank 812).</summary>
    public class EmpExportTests
    {
        /// <summary>
        /// Code page 950 is Big5.
        /// </summary>
        static readonly Encoding Big5 = Encoding.GetEncoding(950);
        /// <summary>
        /// Collects what the code under test writes as the page response; RemittanceSheet reads the
        /// sheet from it.
        /// </summary>
        readonly System.IO.StringWriter response;

        public EmpExportTests()
        {
            // The seeded rows use empYearMon 202405, the month these session values select.
            response = Web.Begin(("default_Year", 113), ("default_Month", 5), ("login_UserName", "tester"));
            // Only the 010-01 rows make up the salary batch. The 020-01 row must stay unstamped,
            // while 060-01 and 090-01 serve the bonus and gift kinds. Layout 0040001 is the one in
            // use (UseFlag '1'), with header, detail and trailer as row positions 2, 1 and 3;
            // layout 0070001 is off. Codes 11 and 14 have no source field. The same-bank fee for
            // 004 is 10, and the fee from 004 into 812 is 15.
            Db.Exec("DELETE FROM basEmployee", "DELETE FROM salyMainData", "DELETE FROM salyPayItemData", "DELETE FROM basBankDFTop", "DELETE FROM basBankDFDetail",
                "DELETE FROM codBankDFColumn", "DELETE FROM cspAccNo", "DELETE FROM cspRemitFee", "DELETE FROM formInsDifData", "DELETE FROM basEmpRPData",
                "DELETE FROM basSearchBonus", "DELETE FROM basFestivalGift", "DELETE FROM basIncomeTax",
                "INSERT INTO basEmployee (empCode, empNum, empName) VALUES ('E1', 'N1', N'王一'), ('E2', 'N2', N'李二')",
                "INSERT INTO salyMainData (empYearMon, empCode, SalaryCode, empPayr, paydBankSubNo, paydBankName, empPostAcc, paydDepositor) VALUES"
                + " ('202405', 'E1', '010-01', 30000, '0040123', N'台銀', '11112222', N'王一'), ('202405', 'E2', '010-01', 25000, '8120456', N'台新', '33334444', N'李二'),"
                + " ('202405', 'E1', '020-01', 9999, '0040123', N'台銀', '11112222', N'王一'), ('202405', 'E1', '060-01', 5000, '0040123', N'台銀', '11112222', N'王一'),"
                + " ('202405', 'E2', '090-01', 2000, '8120456', N'台新', '33334444', N'李二')",
                "INSERT INTO basBankDFTop (BankNo, BankName, BranchNo, PayBankAccount, CompanyNo, YearLength, UseFlag, DoubleBytes) VALUES"
                + " ('0040001', N'臺灣銀行', '0001', '123456789012', '12345678', '2', '1', 1), ('0070001', N'一銀', '0001', '9', '9', '4', '0', 0)",
                "INSERT INTO codBankDFColumn (cbcCode, cbcName, cbcField) VALUES ('01', N'帳號', 'empPostAcc'), ('02', N'日期', '匯款日期'), ('03', N'金額', 'empPayr'),"
                + " ('04', N'戶名', 'paydDepositor'), ('05', N'總金額', '轉帳總金額'), ('06', N'總筆數', '轉帳總筆數'), ('11', N'付款帳號', NULL), ('14', N'銀行', NULL)",
                "INSERT INTO basBankDFDetail (BankNo, OrderNo, RowPosition, VariableName, FieldSize, DecimalNum, Alignment, FillContent, DefaultValue) VALUES"
                + " ('0040001', 1, '2', '14', 3, NULL, '1', NULL, NULL), ('0040001', 2, '2', '11', 12, NULL, '1', NULL, NULL), ('0040001', 3, '2', '02', 7, NULL, '1', NULL, NULL),"
                + " ('0040001', 4, '1', '01', 14, NULL, '2', '0', NULL), ('0040001', 5, '1', '03', 10, 2, '2', '0', NULL), ('0040001', 6, '1', '04', 10, NULL, '1', NULL, NULL),"
                + " ('0040001', 7, '3', '06', 5, NULL, '2', '0', NULL), ('0040001', 8, '3', '05', 12, 0, '2', '0', NULL), ('0040001', 9, '3', NULL, 3, NULL, '1', NULL, 'END'),"
                + " ('0070001', 1, '1', '01', 99, NULL, '1', NULL, NULL)",
                "INSERT INTO cspAccNo (AccNo, accFee) VALUES ('004', 10)", "INSERT INTO cspRemitFee (AccNo, BillBankNo, Fee) VALUES ('004', '812', 15)");
        }

        /// <summary>
        /// kind picks the salary code prefix, and tranType picks which payees go in. In these tests
        /// "1" keeps the payee at the paying bank, "2" keeps the one at another bank, and "" keeps
        /// both.
        /// </summary>
        static Dictionary<string, string> Batch(string kind, string tranType) => new Dictionary<string, string> {
            { "EmpProvideKind", kind }, { "empRemitbat", "01" }, { "empRemitdate", "2024/05/10" }, { "empRemitNO", "R1" }, { "RemitName", "本會" }, { "tranType", tranType } };

        /// <summary>
        /// Empty entries are dropped, so a closing line break adds no line.
        /// </summary>
        static string[] Lines(string text) => text.Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);

        /// <summary>The line's bytes (Big5) from start on, as text.</summary>
        static string Bytes(string line, int start, int length) => Big5.GetString(Big5.GetBytes(line), start, length);

        /// <summary>
        /// Convert.ToString turns both DBNull and a missing row into "", so an empty result means
        /// NULL or nothing found.
        /// </summary>
        static string Val(string sql) { using (var cn = new SqlConnection(Db.ConnStr)) { cn.Open(); return Convert.ToString(new SqlCommand(sql, cn).ExecuteScalar()); } }

        [Fact]
        public void TransferFile_SameBank_HeaderDetailTrailerWithTheFeeTakenOff()
        {
            bool doubleBytes;
            var lines = Lines(BLSaly.ExportData(Batch("010", "1"), out doubleBytes));

            // The flag follows the layout's DoubleBytes column.
            Assert.True(doubleBytes);
            // The header holds bank 004 in 3 bytes, the paying account in 12 and the date in 7 (3
            // + 12 + 7 = 22). The detail holds the account right-aligned and zero-filled to 14,
            // then the amount in 10 with two implied decimals (30000 less the fee of 10 = 29990),
            // then the name padded to 10 bytes (4 for the two characters plus 6 spaces). The
            // trailer holds the count 00001 in 5, the total 29990 with no decimals in 12, and the
            // default END in 3.
            Assert.Equal(new[] { "0041234567890121130510", "000000111122220002999000王一      ", "00001000000029990END" }, lines);
            Assert.Equal(new[] { 22, 34, 20 }, lines.Select(l => Big5.GetByteCount(l)));
        }

        [Fact]
        public void TransferFile_OtherBank_TakesTheFeeOfThePayeesBank()
        {
            bool doubleBytes;
            var lines = Lines(BLSaly.ExportData(Batch("010", "2"), out doubleBytes));
            // E2 is paid at bank 812, so the 004-to-812 fee of 15 is taken off: 25000 - 15 =
            // 24985.
            Assert.Equal(new[] { "0041234567890121130510", "000000333344440002498500李二      ", "00001000000024985END" }, lines);
        }

        [Fact]
        public void TransferFile_WritesTheRemittanceBackToTheFiveTables()
        {
            // Rows in the other tables are tied to E1's and E2's batches so the export can stamp
            // them.
            Db.Exec("INSERT INTO formInsDifData (YearMon, InsKind, InsMID, empCode, ModifyYearMon, SalaryCode) VALUES ('202404', 'L', 'M1', 'E1', '202405', '010-01')",
                "INSERT INTO basEmpRPData (empCode, RPDate, RPCode, empYearMon, SalaryCode) VALUES ('E1', '2024-04-01', 'A03', '202405', '010-01')",
                "INSERT INTO basSearchBonus (formYearMon, empCode, empYearMon, SalaryCode) VALUES ('202401', 'E1', '202405', '060-01')",
                "INSERT INTO basFestivalGift (formYearMon, empCode, fgfKind, empBoundYear, empYearMon, SalaryCode) VALUES ('202405', 'E2', '1', '113', '202405', '090-01')");
            bool doubleBytes;
            // The files are ignored; only what each kind writes back is checked.
            foreach (var kind in new[] { "010", "060", "090" }) BLSaly.ExportData(Batch(kind, ""), out doubleBytes);

            // empNotUpdate is set to 1 along with the remittance number and batch.
            Assert.Equal("1,R1,01", Val("SELECT empNotUpdate + ',' + empRemitNO + ',' + empRemitbat FROM salyMainData WHERE empCode = 'E2' AND SalaryCode = '010-01'"));
            Assert.Equal(new DateTime(2024, 5, 10), Convert.ToDateTime(Val("SELECT empRemitdate FROM salyMainData WHERE empCode = 'E2' AND SalaryCode = '010-01'")));
            // The 020-01 row belongs to no exported kind, so its number stays NULL.
            Assert.Equal("", Val("SELECT empRemitNO FROM salyMainData WHERE SalaryCode = '020-01'"));
            Assert.Equal("R1", Val("SELECT empRemitNo FROM formInsDifData"));
            // ModifyUser comes from the session's login_UserName.
            Assert.Equal("R1,01,tester", Val("SELECT empRemitNo + ',' + empRemitbat + ',' + ModifyUser FROM basEmpRPData"));
            Assert.Equal("R1,01,tester", Val("SELECT empRemitNo + ',' + empRemitbat + ',' + ModifyUser FROM basSearchBonus"));
            Assert.Equal(new DateTime(2024, 5, 10), Convert.ToDateTime(Val("SELECT empRemitDate FROM basFestivalGift WHERE empRemitNo = 'R1'")));
        }

        [Fact]
        public void TransferFile_NoLayoutInUse_StopsAndStampsNothing()
        {
            Db.Exec("UPDATE basBankDFTop SET UseFlag = '0'");
            bool doubleBytes;
            // With no layout in use the export throws before stamping anything, and the next line
            // checks that: MAX over numbers that are all NULL reads as "".
            Assert.Equal("請聯絡系統管理員設定電子匯款帳戶！", Assert.Throws<Exception>(() => BLSaly.ExportData(Batch("010", ""), out doubleBytes)).Message);
            Assert.Equal("", Val("SELECT MAX(empRemitNO) FROM salyMainData"));
        }

        [Fact]
        public void RemittanceSheet_RowsAndTotalInTheResponse()
        {
            BLSaly.PrintData(Batch("010", ""));
            string sheet = response.ToString();

            // Each row holds the remittance date in ROC form, a running number, branch, bank name,
            // account, net amount, fee, depositor, and the RemitName from the batch.
            Assert.Contains("<td>113/05/10</td><td>0001</td><td>0040123</td><td>台銀</td><td>11112222</td><td>29990.00</td><td>10.00</td><td>王一</td><td>本會</td>", sheet);
            Assert.Contains("<td>113/05/10</td><td>0002</td><td>8120456</td><td>台新</td><td>33334444</td><td>24985.00</td><td>15.00</td><td>李二</td><td>本會</td>", sheet);
            Assert.Contains("<td>合計</td><td>　資料筆數： 2 筆", sheet);
            // 29990 + 24985 = 54975, and the fees are 10 + 15 = 25.
            Assert.Contains("匯款金額： 54,975 元", sheet);
            Assert.Contains("手續費： 25 元", sheet);
            // Kind 030 has no rows, so printing throws.
            Assert.Equal("沒有資料可以列印！", Assert.Throws<Exception>(() => BLSaly.PrintData(Batch("030", ""))).Message);
        }

        [Fact]
        public void DateString_EachType()
        {
            var d = new DateTime(2024, 5, 10);
            // As the expected values show, type 1 is the ROC date zero-padded to eight digits, 2
            // the seven-digit ROC date, 3 its last six digits, and 4 the Gregorian yyyyMMdd. An
            // unknown type gives "".
            Assert.Equal(new[] { "01130510", "1130510", "130510", "20240510", "" }, new[] { "1", "2", "3", "4", "9" }.Select(t => BLSaly.GetDateString(d, t)));
        }

        [Fact]
        public void PickLists_BatchesOfTheSessionMonth()
        {
            Assert.Equal(6, Crud.salyMainData.SelectProvideKindData().Rows.Count);
            // Kind 010 has only batch 01 in the session month.
            Assert.Equal("01", string.Join(";", Crud.salyMainData.SelectRemitbatData("010").Rows.Cast<DataRow>().Select(r => r["value"])));
            Db.Exec("INSERT INTO salyPayItemData (empYearMon, empCode, SalaryCode, payItemNO, payItemNOSour, payItemMoney) VALUES"
                + " ('202401', 'E1', '010-01', '2091', '209', 100), ('202402', 'E1', '010-01', '2091', '209', 50), ('202402', 'E1', '010-01', '300', '300', 7)");
            // E1's items whose source item is 209 within 202401 to 202412 are summed: 100 + 50 =
            // 150. Item 300 is left out.
            Assert.Equal("150.00", Crud.salyMainData.SelectPayItemMoneyGroupByEmpCodeDataSumByPayItemNOSour("E1", "209", "202401", "202412").Rows[0]["SalaryPay"].ToString());
        }

        [Fact]
        public void Layout_SavedReformedAndDeleted()
        {
            var ds = new DataSet();
            // A string-typed empty table, so values can be set as text.
            var top = Crud.basBankDFTop.SelectEmptyDataByStringType();
            top.TableName = "basBankDFTop";
            var det = Crud.basBankDFDetail.SelectEmptyData();
            det.TableName = "basBankDFDetail";
            ds.Tables.Add(top);
            ds.Tables.Add(det);
            var t = top.NewRow(); t["BankNo"] = "8120001"; t["BankName"] = "台新"; t["UseFlag"] = "0"; t["DoubleBytes"] = "0"; top.Rows.Add(t);
            // Orders 1, 2 and 4 lie on row 1 with sizes 3, 5 and 2; order 3 is alone on row 2.
            foreach (var (order, pos, size) in new[] { (1, "1", 3), (2, "1", 5), (3, "2", 4), (4, "1", 2) })
            {
                var r = det.NewRow(); r["BankNo"] = "8120001"; r["OrderNo"] = order; r["RowPosition"] = pos; r["FieldSize"] = size; det.Rows.Add(r);
            }
            BLSalySettings.InsertData(ds);
            // Start positions are zero-based and run per row in order. Row 1 gives 0, then 0 + 3 =
            // 3, then 3 + 5 = 8; row 2's only field starts at 0.
            Assert.Equal("1:1:0;2:1:3;4:1:8;3:2:0", string.Join(";", Crud.basBankDFDetail.SelectData("8120001").Rows.Cast<DataRow>()
                .OrderBy(r => r["RowPosition"]).ThenBy(r => r["OrderNo"]).Select(r => r["OrderNo"] + ":" + r["RowPosition"] + ":" + r["StartPosition"])));

            // Order 2 is taken out of the table, not marked deleted. Yet after UpdateData it is
            // gone from the database and row 1 reflows to 0 and 3, so the bank's details are
            // rewritten from the table.
            det.Rows.RemoveAt(1);
            BLSalySettings.UpdateData(ds, new BL.Emp.BIZ.DataModel.basBankDFTop { BankNo = "8120001" });
            Assert.Equal("0,3", string.Join(",", Crud.basBankDFDetail.SelectData("8120001").Rows.Cast<DataRow>().Where(r => r["RowPosition"].ToString() == "1").Select(r => r["StartPosition"]).OrderBy(x => x)));

            // Deleting the top also deletes the bank's details.
            BLSalySettings.DeleteData(new BL.Emp.BIZ.DataModel.basBankDFTop { BankNo = "8120001" });
            Assert.Empty(Crud.basBankDFTop.SelectData("8120001").Rows);
            Assert.Empty(Crud.basBankDFDetail.SelectData("8120001").Rows);
        }

        [Fact]
        public void FieldCodesAndFees_Kept()
        {
            var dt = Crud.codBankDFColumn.SelectEmptyDataByStringType();
            var r = dt.NewRow(); r["cbcCode"] = "20"; r["cbcName"] = "身分證"; r["cbcField"] = "empID"; dt.Rows.Add(r);
            // Insert and delete report the number of rows they touched.
            Assert.Equal(1, Crud.codBankDFColumn.InsertData(dt));
            r["cbcField"] = "empNID";
            Crud.codBankDFColumn.UpdateData(dt);
            Assert.Equal("empNID", Crud.codBankDFColumn.SelectData("20").Rows[0]["cbcField"]);
            Assert.Equal(1, Crud.codBankDFColumn.DeleteData("20"));
            // Fees come back as decimals.
            Assert.Equal(10m, Crud.cspAccNo.SelectData("004").Rows[0]["accFee"]);
            Assert.Equal(15m, Crud.cspRemitFee.SelectData("004", "812").Rows[0]["Fee"]);
        }

        [Fact]
        public void IncomeTaxFile_250ByteLinesFor50And9AAnd54CAnd50E()
        {
            // Four payees, one per format. The 50 row is E1, who also has a 209 pay item of 45000.
            // The 9A row has a kind number of its own, the 54C row has an ID kind of 1 and
            // dividend figures, and the 50E row has bonus shares and a price.
            Db.Exec("INSERT INTO salyPayItemData (empYearMon, empCode, SalaryCode, payItemNO, payItemNOSour, payItemMoney) VALUES ('202402', 'E1', '020-01', '2091', '209', 45000)",
                "INSERT INTO basIncomeTax (IncomYear, IncomID, TaxNo, TaxKindNo, TaxIDKind, empCode, empName, empAddr, IncomSum, IncomTax, IncomPay, IncomStartDate, IncomEndDate,"
                + " TaxPayRate, shareTimes, exRightsDate, cashDividend, shareDividend, shareCnt) VALUES"
                + " ('2024', 'A123456789', '50', '1', '0', 'E1', N'王一', N'台北市1號', 600000.4, 12000, 588000, '202401', '202412', NULL, NULL, NULL, NULL, NULL, NULL),"
                + " ('2024', 'B223456789', '9A', '9A1', '0', 'E2', N'李二', N'台中市', 80000, 8000, 72000, '202403', '202403', NULL, NULL, NULL, NULL, NULL, NULL),"
                + " ('2024', 'C123456789', '54C', '1', '1', NULL, N'陳三', N'高雄市', 5000, 0, 5000, NULL, NULL, 1.5, '1', '20240315', 3000, 2000, 200)",
                "INSERT INTO basIncomeTax (IncomYear, IncomID, TaxNo, TaxKindNo, TaxIDKind, bonusDate, bonusShare, bonusPrice) VALUES ('2024', 'D123456789', '50E', '1', '0', '20240715', 100, 12.5)");
            var ds = new DataSet();
            // The header row gives the year, the order of the lines, the tax office code and the
            // unit code.
            var head = ds.Tables.Add("basIncomeTax");
            foreach (var c in new[] { "IncomYear", "OrderBy", "TaxOrg", "Code" }) head.Columns.Add(c);
            head.Rows.Add("2024", "IncomID, TaxNo", "a10", "12345678");

            var lines = Lines(BLIncomeTax.ExportData(ds));
            // The last four bytes of each line hold today's month and day, so the expected line is
            // built at run time.
            string today = DateTime.Now.ToString("MMdd");

            // Each line is exactly 250 bytes, whatever its mix of Chinese and ASCII.
            Assert.Equal(new[] { 250, 250, 250, 250 }, lines.Select(l => Big5.GetByteCount(l)));
            // In order: office code upper-cased, serial 00000001, unit code, format right-aligned
            // in 3, ID, and ID kind. Then come sum, tax and net, each zero-filled to 10 with the
            // .4 gone. The address's digit becomes full-width, the period is the start and end as
            // ROC year and month, and the 45000 pay item follows.
            Assert.Equal("A10" + "00000001" + "12345678" + " 50" + "A123456789" + "0" + "0000600000" + "0000012000" + "0000588000" + "A123456789  B 113"
                + "王一".PadRight(38) + "台北市１號".PadRight(55)
                + "1130111312" + "0000045000".PadRight(49) + "     " + "  " + today, lines[0]);
            // For 9A, the slot at bytes 63 to 74 holds the kind number, left-aligned.
            Assert.Equal("9A1         ", Bytes(lines[1], 63, 12));
            Assert.Equal("C54C123456789", lines[2].Substring(19, 13));
            // Rate 1.5 appears as 0150, then shareTimes 1, then the ex-rights date as ROC year 113
            // and month-day.
            Assert.Equal("01501113" + "0315", Bytes(lines[2], 63, 12));
            // Cash dividend, share dividend and share count, each zero-filled to 10.
            Assert.Equal("0000003000" + "0000002000" + "0000000200", Bytes(lines[2], 190, 30));
            // 50E: shares, the ROC year and the month-day with its leading zero, the price with three decimals.
            Assert.Equal("0000000100" + "113" + "0715" + "0000012500" + "".PadRight(22), Bytes(lines[3], 190, 49));
        }
    }
}
