/*
 * Each test starts from one seeded act case (year 113, case 10), calls a BL.Act.WS builder, query
 * or CRUD method against it, and asserts on the DataTable columns that come back. The constructor
 * wipes and reseeds every table these tests read, so all facts begin from the same rows. Some
 * facts insert extra rows before calling, such as a third payment, a second case part or lines
 * filed under case 11. Col and Digits flatten a column, or the D1 to D10 columns, into one string
 * so that each assertion compares a single value.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using BL.Act.WS;
using ToolsFun;
using Xunit;
using C = BL.Act.WS.CRUD;

namespace CsTests
{
    /// <summary>BL.Act.WS's flag, vendor, print-data and stage-query jobs on one case: payment 1 (an e-payment of two lines,
    /// 6000 + 4000) and payment 2 (a provisional payment of 5000 on an 'A' plan), with payment methods and a contract part.</summary>
    public class ActReportTests
    {
        /// <summary>
        /// xUnit builds a new instance for every fact, so this reseed runs before each test and
        /// rows one test adds never reach another.
        /// </summary>
        public ActReportTests()
        {
            // All seeded years and code versions use 113, the same value handed to Web.Begin as
            // default_Year.
            Web.Begin(("default_Year", 113));
            // The deletes run before the inserts so keys left by an earlier run cannot collide.
            // Payment 1's two actPayVisa lines (6000 + 4000) add up to its acpMoney of 10000.
            // Payment 2's single 5000 line sits on plan 'A01', which has no codPlanCode row.
            // actVisa is not seeded here.
            Db.Exec("DELETE FROM actMain", "DELETE FROM actMain2", "DELETE FROM actVisa", "DELETE FROM actVisa2", "DELETE FROM actPay", "DELETE FROM actPayVisa",
                "DELETE FROM actPayAttPaidFrom", "DELETE FROM codPlanCode", "DELETE FROM codOutlayCode", "DELETE FROM codDepartName", "DELETE FROM codActKidOutlayCode",
                "DELETE FROM codPayFactory", "DELETE FROM tsbPayAttPaidFrom",
                "INSERT INTO actMain (acmYear, acmNo, acmWordNum, acmMoney, acmAgentName, acmWorkUnitNo, acmBgtUnitNo, acmWorkUserNo, acmSubMemo, acmActKind)"
                    + " VALUES (113, 10, 'W-10', 30000, 'Lin', 'D1', 'D1', 'U7', 'petty', '0')",
                "INSERT INTO codDepartName VALUES ('D1', 'Forestry Office')",
                "INSERT INTO actMain2 (acmYear, acmNo, acmNo1, acmNo2, acmProdCaseNum, acmProdCaseName, acmProdCaseMoney) VALUES (113, 10, 1, 0, 'K-1', 'Bridge', 30000)",
                "INSERT INTO actVisa2 (acmYear, acmNo, acmNo1, acmNo2, acvNo, acvNo1, acvNo2, acvMoney) VALUES (113, 10, 1, 0, 1, 1, 1, 30000)",
                "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpPayNoPrv, acpMoney, acpType, acpMarkDate, acpMemo, acpEtcPayment, acpEtcPayWordNum)"
                    + " VALUES (113, 10, 113, 1, 1, 1, 10000, '2', '2024-03-05', 'Survey', '1', 'E-1')",
                "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpPayNoPrv, acpMoney, acpType, acpMarkDate, acpMemo, acpPrePayName)"
                    + " VALUES (113, 10, 113, 2, 1, 2, 5000, '1', '2024-04-10', 'Advance', 'Chen')",
                "INSERT INTO actPayVisa (acmYear, acmNo, acvNo, acpPayYear, acpPayNo, acvPlanCode, acvOutlayYear, acvOutlayCode, acvMoney, acvDesc, acvMoneyPer)"
                    + " VALUES (113, 10, 1, 113, 1, '10101', 113, '5101', 6000, 'County A', 0.6), (113, 10, 2, 113, 1, '10101', 113, '5102', 4000, '', 0.4),"
                    + " (113, 10, 1, 113, 2, 'A01', 113, '5101', 5000, '', 1)",
                "INSERT INTO codPlanCode (codCodeVer, plnPlanCode, plnPlanName) VALUES (113, '1', 'General'), (113, '101', 'Admin'), (113, '10101', 'Office')",
                "INSERT INTO codOutlayCode (codCodeVer, oulOutlayCode, oulOutlayName) VALUES (113, '5101', 'Travel'), (113, '5102', 'Meals')",
                "INSERT INTO actPayAttPaidFrom (acmYear, acmNo, acmNo1, acpPayYear, acpPayNo, acpPayNo1, acpPayNoPrv, acpOption, acpWho, acpWho2, acpWho3, acpFullTxt)"
                    + " VALUES (113, 10, 1, 113, 1, 0, 1, '0', 'cheque', NULL, NULL, 'Paid by cheque'), (113, 10, 1, 113, 1, 0, 1, '6', '1', '10000', 'first', 'Paid by cheque'),"
                    + " (113, 10, 1, 113, 2, 0, 2, '6', '2', '5000', 'second', NULL)");
        }

        /// <summary>
        /// Values are joined with commas in row order, and an empty table gives "".
        /// </summary>
        static string Col(DataTable dt, string col) => string.Join(",", dt.Rows.Cast<DataRow>().Select(r => r[col].ToString()));

        /// <summary>
        /// The seeded amounts show the digit columns holding the amount from the ones place upward,
        /// followed by '$'. For example, 10000 reads "00001$" and 5000 reads "0005$".
        /// </summary>
        static string Digits(DataRow r) => string.Concat(Enumerable.Range(1, 10).Select(i => r["D" + i].ToString()));

        [Fact]
        public void AgencyCaseFlagFollowsTheTrl2OutlayCodes()
        {
            // This gives the case an actVisa line on outlay 5101 and files 5101 under 'Trl2', so
            // the check finds a Trl2 outlay code.
            Db.Exec("INSERT INTO actVisa (acmYear, acmNo, acvNo, acvOutlayYear, acvOutlayCode) VALUES (113, 10, 1, 113, '5101')",
                "INSERT INTO codActKidOutlayCode (acmKidNum, SubKid, acvOutlayYear, acvOutlayCode) VALUES ('Trl2', 'A', 113, '5101')");
            // CheckUpdateAcmActKindValDT takes the connection and transaction by ref. Committing
            // here makes its update visible to Flag, which reads on its own connection.
            void Check()
            {
                var cn = MsDbFun.NewConn();
                cn.Open();
                var tr = cn.BeginTransaction();
                BLActApply.CheckUpdateAcmActKindValDT(113, 10, ref cn, ref tr);
                tr.Commit();
                cn.Close();
            }
            Check();
            // The seeded acmActKind is '0', so a result of "1" shows the check set it.
            Assert.Equal("1", Flag());
            // 5999 has no Trl2 mapping, and the check must turn the flag back to "0", not just
            // leave it set.
            Db.Exec("UPDATE actVisa SET acvOutlayCode = '5999'");
            Check();
            Assert.Equal("0", Flag());
        }

        /// <summary>
        /// Flag reads through a fresh SqlConnection, outside any transaction opened by the check.
        /// </summary>
        static string Flag()
        {
            using (var cn = new SqlConnection(Db.ConnStr))
            using (var cm = new SqlCommand("SELECT acmActKind FROM actMain WHERE acmYear = 113 AND acmNo = 10", cn))
            {
                cn.Open();
                return cm.ExecuteScalar().ToString();
            }
        }

        [Fact]
        public void VendorCodeMustBeUnique()
        {
            // Vendor builds a one-row DataSet from SelectEmptyData's schema. The table is named
            // codPayFactory, the same name as the table these calls work on.
            DataSet Vendor(int no, string code)
            {
                var ds = new DataSet();
                var dt = C.codPayFactory.SelectEmptyData();
                dt.TableName = "codPayFactory";
                dt.Rows.Add(dt.NewRow());
                dt.Rows[0]["cpfNo"] = no; dt.Rows[0]["cpfCode"] = code; dt.Rows[0]["cpfName"] = "Vendor " + no;
                ds.Tables.Add(dt);
                return ds;
            }
            BLPayFactory.InsertData(Vendor(1, "12345678"));
            // The second vendor has a different cpfNo but the same cpfCode, and it must be
            // rejected with the duplicate-code message.
            var ex = Assert.ThrowsAny<Exception>(() => BLPayFactory.InsertData(Vendor(2, "12345678")));
            Assert.Contains("1. 廠商代碼不可以重複！", ex.Message);
            // Only cpfNo 1 remains, so the rejected insert left no row behind.
            Assert.Equal("1", Col(C.codPayFactory.SelectData(), "cpfNo"));
            var upd = Vendor(1, "12345678");
            upd.Tables[0].Rows[0]["cpfName"] = "Renamed";
            BLPayFactory.UpdateData(upd, null);
            Assert.Equal("Renamed", C.codPayFactory.SelectData(1).Rows[0]["cpfName"]);
            // The delete needs only the key, carried on a DataModel object.
            BLPayFactory.DeleteData(new BL.Act.WS.DataModel.codPayFactory { cpfNo = 1 });
            Assert.Equal(0, C.codPayFactory.SelectData().Rows.Count);
        }

        [Fact]
        public void VoucherGen01()
        {
            // Single fails the test unless payment 1 yields exactly one voucher row.
            var r = BLRptGen01.GetPrintData(113, 10, 113, 1, 1, 1, 0, null).Tables[0].Rows.Cast<DataRow>().Single();
            Assert.Contains("Office", r["計畫科目"].ToString());
            // The outlay names of the payment's lines are joined with '\n' in line order.
            Assert.Equal("Travel\nMeals", r["用途別科目"]);
            Assert.Equal("00001$", Digits(r));
            // The marker comes from acpEtcPayment = '1' on payment 1.
            Assert.Equal("(電子支付)", r["類型"]);
            // Options '0' and '6' have actPayAttPaidFrom rows and get a check mark plus their
            // acpWho text. Option 1 has no row, so its column is empty.
            Assert.Equal("ˇ|cheque|ˇ|1|", r["付款方式0"] + "|" + r["說明0"] + "|" + r["付款方式6"] + "|" + r["說明6"] + "|" + r["付款方式1"]);
            Assert.Equal("W-10|E-1|Survey|Paid by cheque|Lin", r["動支編號"] + "|" + r["電子支付號碼"] + "|" + r["用途摘要"] + "|" + r["付款說明"] + "|" + r["AgentName"]);
            // Payment 2 has acpType '1' and is marked as provisional.
            Assert.Equal("(暫付)", BLRptGen01.GetPrintData(113, 10, 113, 2, 2, 1, 0, new List<string> { "1" }).Tables[0].Rows[0]["類型"]);
        }

        [Fact]
        public void CommonVoucherGen01Common()
        {
            // This variant returns the DataTable itself and prefixes each outlay name with its
            // code.
            var r = BLRptGen01Common.GetPrintData(113, 10, 113, 1, 1, 1, 0).Rows.Cast<DataRow>().Single();
            Assert.Equal("00001$", Digits(r));
            Assert.Equal("5101 Travel\n5102 Meals", r["用途別科目"]);
            Assert.Equal("W-10", r["動支編號"]);
            // Passing "1" as the final argument leaves payment 1 with no rows.
            Assert.Equal(0, BLRptGen01Common.GetPrintData(113, 10, 113, 1, 1, 1, 0, "1").Rows.Count);
            // "0005$" is payment 2's 5000 in the reversed digit layout.
            Assert.Equal("0005$", Digits(BLRptGen01Common.GetPrintData(113, 10, 113, 2, 2, 1, 0, new List<string> { "1" }).Rows[0]));
        }

        [Fact]
        public void PaymentStatementGen02()
        {
            // The statement gives one row per payment of part 1 up to payment 2.
            var rows = BLRptGen02.GetPrintData("W-10", 113, 10, 1, null, 113, 2, 0, 0).Tables[0].Rows.Cast<DataRow>().ToList();
            // PayThisTime is each payment's own amount, and TotalPay runs on from the previous
            // row: 10000, then 10000 + 5000 = 15000.
            Assert.Equal("10000,5000", string.Join(",", rows.Select(r => decimal.Parse(r["PayThisTime"].ToString()).ToString("0"))));
            Assert.Equal("10000,15000", string.Join(",", rows.Select(r => decimal.Parse(r["TotalPay"].ToString()).ToString("0"))));
            // The date is shown with the year as 113. The AgentName column carries the department
            // name from codDepartName.
            Assert.Equal("113 年 3 月 5 日|K-1|Bridge|Forestry Office", rows[0]["日期"] + "|" + rows[0]["案號"] + "|" + rows[0]["案名"] + "|" + rows[0]["AgentName"]);
            Assert.Equal("30000", decimal.Parse(rows[0]["acmMoney"].ToString()).ToString("0"));
            // Each option-'6' row becomes one stage line built from acpWho, acpWho3 and acpWho2
            // with thousands separators, joined by '\n'.
            Assert.Equal("第 1 期： first 10,000 元。\n第 2 期： second 5,000 元。", rows[0]["付款說明"]);
            // Stored payment-method rows are looked up by the "year-case" key together with the
            // report type.
            Db.Exec("INSERT INTO tsbPayAttPaidFrom (tsbKeys, tsbRptType, acpOption, acpWho) VALUES ('113-10', 2, '0', 'cheque')");
            Assert.Equal("cheque", BLRptGen02.GettsbPayAttPaidFromDT("113-10", 2).Rows[0]["acpWho"]);
        }

        [Fact]
        public void CostSharingSheetGen03()
        {
            // The cost-sharing sheet has one row per line of payment 1, numbered through DataNo.
            var rows = BLRptGen03.GetPrintData(113, 10, 113, 1, 1, 1, 0, null).Tables[0].Rows.Cast<DataRow>().ToList();
            Assert.Equal("1,2", Col(rows[0].Table, "DataNo"));
            // Only Admin and Office appear, the names of plans 101 and 10101, separated by '\r';
            // General, the name of plan '1', is not included.
            Assert.Equal("Admin\rOffice", rows[0]["計畫名稱"]);
            // The second row carries CTotalMoney 10000, the payment total, not its own 4000 line.
            Assert.Equal("10000", decimal.Parse(rows[1]["CTotalMoney"].ToString()).ToString("0"));
            Assert.Equal("113 年 3 月 5 日|113 年度 3 月份|Meals", rows[1]["acpPayDate"] + "|" + rows[1]["DataYearMonth"] + "|" + rows[1]["用途別名稱"]);
            // Payment 2 produces no sharing rows.
            Assert.Equal(0, BLRptGen03.GetPrintData(113, 10, 113, 2, 2, 1, 0, null).Tables[0].Rows.Count);
        }

        [Fact]
        public void VoucherRowIsOnePaymentWhateverItsPlans()
        {
            // Payment 3 splits 9800 across plans 10101 and 10102 (6300 + 3500).
            Db.Exec("INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acpPayNoPrv, acpMoney, acpType, acpMarkDate, acpPrePayName)"
                    + " VALUES (113, 10, 113, 3, 1, 3, 9800, '1', '2024-05-02', 'Wu')",
                "INSERT INTO actPayVisa (acmYear, acmNo, acvNo, acpPayYear, acpPayNo, acvPlanCode, acvOutlayYear, acvOutlayCode, acvMoney)"
                    + " VALUES (113, 10, 1, 113, 3, '10101', 113, '5101', 6300), (113, 10, 2, 113, 3, '10102', 113, '5101', 3500)");
            var r = BLRptGen01.GetPrintData(113, 10, 113, 3, 3, 1, 0, null).Tables[0].Rows.Cast<DataRow>().Single();
            // Even with two plans there is still one voucher row. The plan column points to the
            // sharing sheet, and the digits read 9800 as "0089$".
            Assert.Equal("詳支出科目分攤表|0089$|(暫付)|3", r["計畫科目"] + "|" + Digits(r) + "|" + r["類型"] + "|" + r["GroupNo"]);
            Assert.Equal(9800m, decimal.Parse(BLRptGen06.GetPrintData(113, 10, 113, 3, 3, 1, 0).Tables[0].Rows.Cast<DataRow>().Single()["CMoney"].ToString()));
        }

        [Fact]
        public void SubCaseStatementKeepsItsOwnPartAndTotal()
        {
            // This adds part 2/1 worth 120000 and a 4100 payment filed only under it.
            Db.Exec("INSERT INTO actMain2 (acmYear, acmNo, acmNo1, acmNo2, acmProdCaseNum, acmProdCaseName, acmProdCaseMoney) VALUES (113, 10, 2, 1, 'K-2', 'Dam', 120000)",
                "INSERT INTO actVisa2 (acmYear, acmNo, acmNo1, acmNo2, acvNo, acvNo1, acvNo2, acvMoney) VALUES (113, 10, 2, 1, 1, 1, 1, 120000)",
                "INSERT INTO actPay (acmYear, acmNo, acpPayYear, acpPayNo, acmNo1, acmNo2, acpPayNoPrv, acpMoney, acpMarkDate) VALUES (113, 10, 113, 3, 2, 1, 3, 4100, '2024-06-03')");
            var r = BLRptGen02.GetPrintData("W-10", 113, 10, 2, 1, 113, 3, 0, 0).Tables[0].Rows.Cast<DataRow>().Single();
            // The row carries part 2's case number, name and money. Its TotalPay starts at 4100,
            // so part 1's payments are not counted.
            Assert.Equal("K-2|Dam|120000|4100|4100", string.Join("|", r["案號"], r["案名"], decimal.Parse(r["acmMoney"].ToString()).ToString("0"),
                decimal.Parse(r["PayThisTime"].ToString()).ToString("0"), decimal.Parse(r["TotalPay"].ToString()).ToString("0")));
        }

        [Fact]
        public void LinesFiledUnderTheCaseThroughAcmNoPrvBelongToIt()
        {
            // These lines belong to case 11 but name case 10 through acmNoPrv.
            Db.Exec("INSERT INTO actPayVisa (acmYear, acmNo, acmNoPrv, acvNo, acpPayYear, acpPayNo, acvPlanCode, acvOutlayYear, acvOutlayCode, acvMoney)"
                    + " VALUES (113, 11, 10, 1, 113, 1, '10101', 113, '5101', 2500)",
                "INSERT INTO actVisa2 (acmYear, acmNo, acmNoPrv, acmNo1, acmNo2, acvNo, acvNo1, acvNo2, acvMoney) VALUES (113, 11, 10, 1, 0, 1, 1, 1, 2500)");
            var dt = BLRptGen11.GetPrintData(113, 10, 113, 1, 1, 1, 0, null).Tables[0];
            // The 2500 line adds no row, since Travel already has one, but it raises CTotalMoney
            // from 10000 to 12500.
            Assert.Equal("Travel,Meals|12500", Col(dt, "用途別名稱") + "|" + decimal.Parse(dt.Rows[0]["CTotalMoney"].ToString()).ToString("0"));
            // Case 11's actVisa2 row, linked through acmNoPrv, shows up as a second K-1 row.
            Assert.Equal("K-1,K-1", Col(C.MainStage.SelectMainVisa2Data(113, 10, 1), "acmProdCaseNum"));
        }

        [Fact]
        public void SharingAgencySheetGen031()
        {
            var rows = BLRptGen031.GetPrintData(113, 10, 113, 1, 1, 1, 0, null).Tables[0].Rows.Cast<DataRow>().ToList();
            Assert.Equal("County A,Lin", Col(rows[0].Table, "分攤機關名稱"));
            // The expense date is zero-padded, while the year-month column is not.
            Assert.Equal("113 年 03 月 05 日|113 年 3 月|K-1|Bridge", rows[0]["支出日期"] + "|" + rows[0]["所屬年度月份"] + "|" + rows[0]["案號"] + "|" + rows[0]["案名"]);
            Assert.Equal(0.6m, decimal.Parse(rows[0]["分攤比例"].ToString()));
            // On this sheet acpMoney is the line amount, 4000, not the payment's 10000.
            Assert.Equal(4000m, decimal.Parse(rows[1]["acpMoney"].ToString()));
        }

        [Fact]
        public void AdvanceReceiptGen06()
        {
            // The borrower comes from acpPrePayName. The unit is the codDepartName row for work
            // unit D1.
            var r = BLRptGen06.GetPrintData(113, 10, 113, 2, 2, 1, 0).Tables[0].Rows.Cast<DataRow>().Single();
            Assert.Equal("Chen|Forestry Office|ˇ|2", r["具借人"] + "|" + r["單位"] + "|" + r["付款方式6"] + "|" + r["說明6"]);
            Assert.Equal(5000m, decimal.Parse(r["CMoney"].ToString()));
            // Every token is separated by two ideographic spaces (U+3000), and the month is
            // zero-padded.
            Assert.Equal("中\u3000\u3000華\u3000\u3000民\u3000\u3000國\u3000\u3000113\u3000\u3000年\u3000\u300004\u3000\u3000月\u3000\u300010\u3000\u3000日", r["借據日期"]);
        }

        [Fact]
        public void OutlayListGen11()
        {
            // The outlay list gives one row per outlay code of payment 1.
            var dt = BLRptGen11.GetPrintData(113, 10, 113, 1, 1, 1, 0, null).Tables[0];
            Assert.Equal("1,2", Col(dt, "DataNo"));
            Assert.Equal("Travel,Meals", Col(dt, "用途別名稱"));
            Assert.Equal("10000", decimal.Parse(dt.Rows[0]["CTotalMoney"].ToString()).ToString("0"));
        }

        [Fact]
        public void PettyCashCash06()
        {
            // For part 1 the petty-cash query returns three rows.
            var dt = BLRptCash06.GetPrintData(113, 10, 1).Tables[0];
            Assert.Equal(3, dt.Rows.Count);
            // The borrower column holds acmWorkUserNo, and acpSubMemo holds the case's acmSubMemo.
            Assert.Equal("W-10|petty|U7|Forestry Office|Lin", dt.Rows[0]["動支編號"] + "|" + dt.Rows[0]["acpSubMemo"] + "|" + dt.Rows[0]["具借人"] + "|" + dt.Rows[0]["單位"] + "|" + dt.Rows[0]["AgentName"]);
        }

        [Fact]
        public void StageQueries()
        {
            Assert.Equal("1,2,2", Col(C.PayStage.SelectBaseData(113, 10), "Type"));
            Assert.Equal("5101,5102", Col(C.PayStage.SelectBaseDataByPayNo(113, 10, 113, 1, new List<string> { "2" }), "acvOutlayCode"));
            Assert.Equal("K-1", C.MainStage.SelectMainVisa2Data(113, 10, 1).Rows[0]["acmProdCaseNum"]);
            // No row comes back because the constructor seeds no actVisa rows.
            Assert.Equal(0, C.MainStage.SelectMainVisaData(113, 10).Rows.Count);
            // Payment 2 has one outlay code and payment 1 has two, as the next line checks.
            Assert.Equal("1", Col(C.RptGen.SelectGen01_3Data(113, 10, 113, 2, 2, "1"), "用途別個數"));
            Assert.Equal("2", Col(C.RptGen.SelectGen01_1Data(113, 10, 113, 1, 1, null), "用途別個數"));
            Assert.Equal("10101", Col(C.RptGen.SelectGen01_2Data(113, 10, 113, 1, 1, null), "PlanCode"));
            Assert.Equal("3", Col(C.RptCash.SelectCash06Data(113, 10, 1), "acmNo1").Split(',').Length.ToString());
            // The lookup goes by word number "W-10". Splitting on '.' keeps only the integer part
            // of TotalPay.
            Assert.Equal("10000", Col(C.ServerFuncs.fn_GetActSourPayDTData("W-10", null, null, 113, 1), "TotalPay").Split('.')[0]);
        }
    }
}
