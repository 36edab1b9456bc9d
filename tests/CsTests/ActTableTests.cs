/*
 * Runs the CRUD classes of BL.Act.WS against a live database, with one test per table. The
 * constructor sets default_Year to 113 and empties every table these tests write to, and xUnit
 * builds a new instance for each test, so each test starts on empty tables. Rows fills a CRUD
 * class's all-text empty table from "col=value;col=value" strings. S builds a search dictionary
 * from the same form, and Col joins one result column so a single Assert checks both the values
 * and their order. Inside a test the steps follow one another: insert, read by key, search,
 * update, page, then delete, and each step relies on the rows left by the steps before it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Transactions;
using Xunit;
using C = BL.Act.WS.CRUD;

namespace CsTests
{
    /// <summary>BL.Act.WS's table jobs: insert, read back by key, search, update, page, delete through CRUD.&lt;table&gt;.</summary>
    public class ActTableTests
    {
        public ActTableTests()
        {
            Web.Begin(("default_Year", 113));
            // Clearing all of these tables keeps counts independent of which test ran earlier,
            // such as the 0 rows at the end of ActFee and the row positions in each paged result.
            Db.Exec("DELETE FROM actFee", "DELETE FROM actStudy", "DELETE FROM actTaxi", "DELETE FROM actMeetingMeal", "DELETE FROM actPayAttPaidFrom",
                "DELETE FROM codActKidOutlayCode", "DELETE FROM codOutlayCode", "DELETE FROM codOutlayCodePN", "DELETE FROM codPayFactory",
                "DELETE FROM codPlanCode", "DELETE FROM codPlanCodeDtl", "DELETE FROM codPlanCodePN", "DELETE FROM Commoncode", "DELETE FROM actMain");
        }

        /// <summary>The rows ("col=value;col=value") put into the page's all-text table.</summary>
        static DataTable Rows(DataTable dt, params string[] rows)
        {
            // Each string becomes one new row, and any column it does not name stays DBNull;
            // "acmYear=113;acpFeeNo=1", for example, sets just those two columns.
            foreach (var r in rows)
            {
                var dr = dt.NewRow();
                // Each pair is split at '='; piece 0 names the column and piece 1 is its value, so
                // a value cannot contain ';' or '='. A column the table lacks makes the DataRow
                // indexer throw.
                foreach (var kv in r.Split(';')) dr[kv.Split('=')[0]] = kv.Split('=')[1];
                dt.Rows.Add(dr);
            }
            return dt;
        }

        /// <summary>
        /// A pair without '=' throws IndexOutOfRangeException, and a repeated key throws from
        /// ToDictionary.
        /// </summary>
        static Dictionary<string, string> S(string pairs) => pairs.Split(';').ToDictionary(kv => kv.Split('=')[0], kv => kv.Split('=')[1]);

        /// <summary>
        /// Values keep the result's row order, so "1,2" and "2,1" are different outcomes; an empty
        /// result gives "".
        /// </summary>
        static string Col(DataTable dt, string col) => string.Join(",", dt.Rows.Cast<DataRow>().Select(r => r[col].ToString()));

        [Fact]
        public void ActFee()
        {
            // This actMain row exists only for act 5; SelectExtDataByActKey reads its acmWordNum
            // back below.
            Db.Exec("INSERT INTO actMain (acmYear, acmNo, acmWordNum) VALUES (113, 5, 'W-5')");
            // InsertData returns 2 for the two rows. Only the first row points at act 5, and the
            // second points at act 6, which has no actMain row.
            Assert.Equal(2, C.actFee.InsertData(Rows(C.actFee.SelectEmptyDataByStringType(), "acmYear=113;acpFeeNo=1;acmNo=5;CaseNo=F-01;Applydate=2024/03/01",
                "acmYear=113;acpFeeNo=2;acmNo=6;CaseNo=F-02;Applydate=2024/05/01")));
            Assert.Equal("F-01", C.actFee.SelectData(113, 1).Rows[0]["CaseNo"]);
            // "F-0" partly matches both CaseNos. The date range keeps only fee 1 (2024/03/01), and
            // the start date is given in the 113/ form while the end uses 2024/.
            Assert.Equal("1", Col(C.actFee.SelectDataWithSearch(S("CaseNo=F-0;ApplydateS=113/02/01;ApplydateE=2024/03/31")), "acpFeeNo"));
            Assert.Equal("W-5", C.actFee.SelectExtDataByActKey(113, 5).Rows[0]["acmWordNum"]);
            var dt = C.actFee.SelectData(113, 1);
            dt.Rows[0]["CaseNo"] = "F-09";
            Assert.Equal(1, C.actFee.UpdateData(dt));
            Assert.Equal("F-09", C.actFee.SelectData(113, 1).Rows[0]["CaseNo"]);
            // The arguments are page 2 with size 1, so this returns the second row of the result;
            // "1" shows that fee 2 comes first.
            Assert.Equal("1", Col(C.actFee.SelectDataWithSearchByPage(S("acmYear=113"), 2, 1), "acpFeeNo"));
            // Only fee 1 belongs to act 5, so deleting by act key removes a single row.
            Assert.Equal(1, C.actFee.DeleteDataByActKey(113, 5));
            Assert.Equal(1, C.actFee.DeleteData(113, 2));
            // Fee 2 was deleted by its own key on the line above, so the table is now empty.
            Assert.Equal(0, C.actFee.SelectData().Rows.Count);
        }

        [Fact]
        public void ActStudy()
        {
            // Both rows belong to act 5, so reading and deleting by act key below each count 2.
            C.actStudy.InsertData(Rows(C.actStudy.SelectEmptyDataByStringType(), "acmYear=113;acpStdNo=1;acmNo=5;CaseNo=S-01;Applydate=2024/03/01",
                "acmYear=113;acpStdNo=2;acmNo=5;CaseNo=S-02;Applydate=2024/05/01"));
            Assert.Equal("S-02", C.actStudy.SelectData(113, 2).Rows[0]["CaseNo"]);
            // "S-" matches both CaseNos; the April–May range leaves only study 2.
            Assert.Equal("2", Col(C.actStudy.SelectDataWithSearch(S("CaseNo=S-;ApplydateS=2024/04/01;ApplydateE=2024/05/31")), "acpStdNo"));
            var dt = C.actStudy.SelectData(113, 2);
            dt.Rows[0]["CaseNo"] = "S-09";
            // Here UpdateData takes a single DataRow rather than the table.
            C.actStudy.UpdateData(dt.Rows[0]);
            // After the rename to S-09 both rows still match "S-0"; page 2 with size 1 gives study
            // 1.
            Assert.Equal("1", Col(C.actStudy.SelectDataWithSearchByPage(S("CaseNo=S-0"), 2, 1), "acpStdNo"));
            Assert.Equal(2, C.actStudy.SelectExtDataByActKey(113, 5).Rows.Count);
            Assert.Equal(2, C.actStudy.DeleteDataByActKey(113, 5));
        }

        [Fact]
        public void ActTaxi()
        {
            // Two detail rows (1 and 2) under taxi 1 and case T-01, with amounts 150 and 275.
            C.actTaxi.InsertData(Rows(C.actTaxi.SelectEmptyDataByStringType(), "acmYear=113;acpTaxiNo=1;acpTaxiDNo=1;acmNo=7;CaseNo=T-01;Applydate=2024/03/01;amount=150",
                "acmYear=113;acpTaxiNo=1;acpTaxiDNo=2;acmNo=7;CaseNo=T-01;Applydate=2024/03/02;amount=275"));
            // The expected value is boxed as decimal, so the amount column must come back as
            // decimal.
            Assert.Equal(275m, C.actTaxi.SelectData(113, 1, 2).Rows[0]["amount"]);
            // Start and end are the same day, and row 2 dated 03/02 is still found, so that day
            // counts as inside the range.
            Assert.Equal("2", Col(C.actTaxi.SelectDataWithSearch(S("CaseNo=T-01;ApplydateS=113/03/02;ApplydateE=113/03/02")), "acpTaxiDNo"));
            // "27" finds 275 but not 150, so the amount filter matches part of the number and is
            // not an equality test.
            Assert.Equal("2", Col(C.actTaxi.SelectDataWithSearch(S("amount=27")), "acpTaxiDNo"));
            var dt = C.actTaxi.SelectData(113, 1, 1);
            dt.Rows[0]["amount"] = 160m;
            C.actTaxi.UpdateData(dt);
            // SelectExtData reads the same three-part key and sees the update.
            Assert.Equal(160m, C.actTaxi.SelectExtData(113, 1, 1).Rows[0]["amount"]);
            Assert.Equal("1", Col(C.actTaxi.SelectDataWithSearchByPage(S("acmYear=113"), 2, 1), "acpTaxiDNo"));
            Assert.Equal(2, C.actTaxi.DeleteDataByActKey(113, 7));
        }

        [Fact]
        public void ActMeetingMeal()
        {
            // Only meal 1 has a time of day (12:30) and acmAtt1 = 1.
            C.actMeetingMeal.InsertData(Rows(C.actMeetingMeal.SelectEmptyDataByStringType(), "acmYear=113;acmNo=1;acmNo1=1;acmMealPlace=Hall A;acmMealDTime=2024/03/01 12:30;acmAtt1=1",
                "acmYear=113;acmNo=1;acmNo1=2;acmMealPlace=Hall B;acmMealDTime=2024/06/01"));
            Assert.Equal("Hall B", C.actMeetingMeal.SelectData(113, 1, 2).Rows[0]["acmMealPlace"]);
            // The end date 2024/03/01 still catches meal 1 at 12:30 that day, and acmAtt1 = 1 is
            // an additional condition.
            Assert.Equal("1", Col(C.actMeetingMeal.SelectDataWithSearch(S("acmMealPlace=Hall;acmMealDTimeS=2024/02/01;acmMealDTimeE=2024/03/01;acmAtt1=1")), "acmNo1"));
            var dt = C.actMeetingMeal.SelectData(113, 1, 2);
            dt.Rows[0]["acmMealPlace"] = "Hall C";
            C.actMeetingMeal.UpdateData(dt);
            Assert.Equal("Hall C", C.actMeetingMeal.SelectData(113, 1, 2).Rows[0]["acmMealPlace"]);
            Assert.Equal("1", Col(C.actMeetingMeal.SelectDataWithSearchByPage(S("acmYear=113"), 2, 1), "acmNo1"));
            // Deleting with only year and act number removes both meals (acmNo1 1 and 2).
            Assert.Equal(2, C.actMeetingMeal.DeleteData(113, 1));
        }

        [Fact]
        public void ActPayAttPaidFrom()
        {
            // Both rows share act 113/1/0 and pay year 113 and differ in pay number, previous
            // number and option; row 2 leaves acpWho2 and acpWho3 unset.
            C.actPayAttPaidFrom.InsertData(Rows(C.actPayAttPaidFrom.SelectEmptyDataByStringType(),
                "acmYear=113;acmNo=1;acmNo1=0;acpPayYear=113;acpPayNo=1;acpPayNo1=0;acpPayNoPrv=1;acpOption=6;acpWho=1;acpWho2=500;acpWho3=first",
                "acmYear=113;acmNo=1;acmNo1=0;acpPayYear=113;acpPayNo=2;acpPayNo1=0;acpPayNoPrv=2;acpOption=0;acpWho=cheque"));
            // The full key is eight values: act year, number and sub-number, pay year, number and
            // sub-number, previous number, and the option as text.
            Assert.Equal("first", C.actPayAttPaidFrom.SelectData(113, 1, 0, 113, 1, 0, 1, "6").Rows[0]["acpWho3"]);
            // "cheq" is part of row 2's acpWho "cheque".
            Assert.Equal("2", Col(C.actPayAttPaidFrom.SelectDataWithSearch(S("acpWho=cheq")), "acpPayNo"));
            // With act 113/1/0 and pay 113/2, both pay numbers 1 and 2 come back in ascending
            // order.
            Assert.Equal("1,2", Col(C.actPayAttPaidFrom.SelectHistoryData(113, 1, 0, 113, 2), "acpPayNo"));
            var dt = C.actPayAttPaidFrom.SelectData(113, 1, 0, 113, 1, 0, 1, "6");
            dt.Rows[0]["acpWho2"] = "600";
            C.actPayAttPaidFrom.UpdateData(dt);
            // The value is compared as the string "600", so acpWho2 reads back as text.
            Assert.Equal("600", C.actPayAttPaidFrom.SelectData(113, 1, 0, 113, 1, 0, 1, "6").Rows[0]["acpWho2"]);
            Assert.Equal("2", Col(C.actPayAttPaidFrom.SelectDataWithSearchByPage(S("acmYear=113"), 2, 1), "acpPayNo"));
            // The delete uses the full eight-part key and removes only row 1.
            Assert.Equal(1, C.actPayAttPaidFrom.DeleteData(113, 1, 0, 113, 1, 0, 1, "6"));
        }

        [Fact]
        public void CodActKidOutlayCode()
        {
            C.codActKidOutlayCode.InsertData(Rows(C.codActKidOutlayCode.SelectEmptyDataByStringType(),
                "acmKidNum=Trl2;SubKid=A;acvOutlayYear=113;acvOutlayCode=5101;acvOutlayName=Travel", "acmKidNum=Trl2;SubKid=A;acvOutlayYear=113;acvOutlayCode=5102;acvOutlayName=Meals"));
            // The key is kid, sub-kid, year and outlay code.
            Assert.Equal("Meals", C.codActKidOutlayCode.SelectData("Trl2", "A", 113, "5102").Rows[0]["acvOutlayName"]);
            // Both codes of kid Trl2 in 113 are counted.
            Assert.Equal(2, C.codActKidOutlayCode.SelectCount("Trl2", 113));
            // "01" is part of 5101 and not of 5102.
            Assert.Equal("5101", Col(C.codActKidOutlayCode.SelectDataWithSearch(S("acvOutlayCode=01;acvOutlayYear=113")), "acvOutlayCode"));
            // The sub-kid is passed as "" and both rows under sub-kid A still come back; each
            // item's value is "year:code" and its text is "code name".
            Assert.Equal("113:5101|5101 Travel,113:5102|5102 Meals", string.Join(",", C.codActKidOutlayCode.SelectDDLData("Trl2", "", 113).Rows.Cast<DataRow>().Select(r => r["value"] + "|" + r["text"])));
            var dt = C.codActKidOutlayCode.SelectData("Trl2", "A", 113, "5102");
            dt.Rows[0]["acvOutlayName"] = "Food";
            C.codActKidOutlayCode.UpdateData(dt);
            // "Trl" partly matches Trl2; page 2 with size 1 gives 5101.
            Assert.Equal("5101", Col(C.codActKidOutlayCode.SelectDataWithSearchByPage(S("acmKidNum=Trl"), 2, 1), "acvOutlayCode"));
            // Deleting by kid alone removes both of its codes.
            Assert.Equal(2, C.codActKidOutlayCode.DeleteData("Trl2"));
        }

        [Fact]
        public void CodOutlayCodeLevels()
        {
            // The codes form levels by prefix: 5, then 51, then 5101. Code 6 is a separate
            // top-level code.
            C.codOutlayCode.InsertData(Rows(C.codOutlayCode.SelectEmptyDataByStringType(), "codCodeVer=113;oulOutlayCode=5;oulOutlayName=Costs;oulCreateDate=2024/01/01",
                "codCodeVer=113;oulOutlayCode=51;oulOutlayName=Staff;oulCreateDate=2024/01/02", "codCodeVer=113;oulOutlayCode=5101;oulOutlayName=Travel;oulCreateDate=2024/02/01",
                "codCodeVer=113;oulOutlayCode=6;oulOutlayName=Other;oulCreateDate=2024/02/01"));
            // Starting from 5101, each shorter prefix that is a code comes back, top level first.
            Assert.Equal("5,51,5101", Col(C.codOutlayCode.SelectAllLevelData(113, "5101"), "oulOutlayCode"));
            // With no level list and no separator, all levels are joined with "-".
            Assert.Equal("Costs-Staff-Travel", C.codOutlayCode.GetLevelConcatName(113, "5101", null, null));
            // Levels are counted from 1, so 2 and 3 pick Staff and Travel.
            Assert.Equal("Staff/Travel", C.codOutlayCode.GetLevelConcatName(113, "5101", new List<int> { 2, 3 }, "/"));
            // A level counted from the end is worked out anew for each code, and the caller's list stays as given.
            var last = new List<int> { -1 };
            // For 5101, level -1 is its third level; the same list then gives 51's second level.
            Assert.Equal("Travel", C.codOutlayCode.GetLevelConcatName(113, "5101", last));
            Assert.Equal("Staff", C.codOutlayCode.GetLevelConcatName(113, "51", last));
            Assert.Equal(new[] { -1 }, last);
            // "rav" is part of Travel. Code 6 shares the 2024/02/01 date but its name does not
            // match.
            Assert.Equal("5101", Col(C.codOutlayCode.SelectDataWithSearch(S("codCodeVer=113;oulOutlayName=rav;oulCreateDateS=2024/02/01;oulCreateDateE=2024/02/01")), "oulOutlayCode"));
            var dt = C.codOutlayCode.SelectData(113, "6");
            dt.Rows[0]["oulOutlayName"] = "Misc";
            C.codOutlayCode.UpdateData(dt);
            Assert.Equal("Misc", C.codOutlayCode.SelectData(113, "6").Rows[0]["oulOutlayName"]);
            // Page 3 with size 1 is the third of the four rows, which is 51 here.
            Assert.Equal("51", Col(C.codOutlayCode.SelectDataWithSearchByPage(S("codCodeVer=113"), 3, 1), "oulOutlayCode"));
            Assert.Equal(1, C.codOutlayCode.DeleteData(113, "6"));
        }

        [Fact]
        public void CodOutlayCodePN()
        {
            C.codOutlayCodePN.InsertData(Rows(C.codOutlayCodePN.SelectEmptyDataByStringType(), "codCodeVer=113;oulOutlayCode=P1;oulOutlayName=North;oulCreateDate=2024/01/01",
                "codCodeVer=113;oulOutlayCode=P2;oulOutlayName=South;oulCreateDate=2024/03/01"));
            // The key is code version and code.
            Assert.Equal("South", C.codOutlayCodePN.SelectData(113, "P2").Rows[0]["oulOutlayName"]);
            // "P" matches both codes; the February–March range keeps only P2.
            Assert.Equal("P2", Col(C.codOutlayCodePN.SelectDataWithSearch(S("codCodeVer=113;oulOutlayCode=P;oulCreateDateS=2024/02/01;oulCreateDateE=2024/03/31")), "oulOutlayCode"));
            var dt = C.codOutlayCodePN.SelectData(113, "P2");
            dt.Rows[0]["oulOutlayName"] = "East";
            C.codOutlayCodePN.UpdateData(dt);
            Assert.Equal("East", C.codOutlayCodePN.SelectData(113, "P2").Rows[0]["oulOutlayName"]);
            Assert.Equal("P1", Col(C.codOutlayCodePN.SelectDataWithSearchByPage(S("codCodeVer=113"), 2, 1), "oulOutlayCode"));
            // Deleting by version alone removes both codes.
            Assert.Equal(2, C.codOutlayCodePN.DeleteData(113));
        }

        [Fact]
        public void CodPayFactoryLookups()
        {
            C.codPayFactory.InsertData(Rows(C.codPayFactory.SelectEmptyDataByStringType(), "cpfNo=1;cpfCode=12345678;cpfName=Acme Ltd;cpfStopFlag=0;sysCreateDTime=2024/03/01",
                "cpfNo=2;cpfCode=87654321;cpfName=Beta Co;cpfStopFlag=1;sysCreateDTime=2024/05/01"));
            // cpfNo alone is the key here.
            Assert.Equal("Acme Ltd", C.codPayFactory.SelectData(1).Rows[0]["cpfName"]);
            Assert.Equal("2", Col(C.codPayFactory.SelectExtDataByCode("87654321"), "cpfNo"));
            // An empty code gives no filter, so both factories come back.
            Assert.Equal("1,2", Col(C.codPayFactory.SelectExtDataByCode(""), "cpfNo"));
            // Only "Beta Co" contains "Co".
            Assert.Equal("2", Col(C.codPayFactory.SelectExtDataByLikeName("Co", true), "cpfNo"));
            // The name filter and the date range both point to factory 1 only.
            Assert.Equal("1", Col(C.codPayFactory.SelectDataWithSearch(S("cpfName=Acme;sysCreateDTimeS=2024/02/01;sysCreateDTimeE=2024/03/31")), "cpfNo"));
            // The list item for factory 1 has cpfNo as value and cpfCode as text.
            Assert.Equal("1|12345678", string.Join(",", C.codPayFactory.SelectDDLData(1).Rows.Cast<DataRow>().Select(r => r["value"] + "|" + r["text"])));
            var dt = C.codPayFactory.SelectData(2);
            dt.Rows[0]["cpfName"] = "Gamma Co";
            C.codPayFactory.UpdateData(dt);
            Assert.Equal("Gamma Co", C.codPayFactory.SelectExtData(2).Rows[0]["cpfName"]);
            // Filter and where clause are null, the order is A.cpfNo ascending, and page 2 with
            // size 1 gives factory 2.
            Assert.Equal("2", Col(C.codPayFactory.SelectExtPageDataByRowNumber(null, null, "A.cpfNo", 2, 1), "cpfNo"));
            Assert.Equal(1, C.codPayFactory.DeleteData(2));
        }

        [Fact]
        public void CodPlanCodeLevels()
        {
            // Plan codes form levels by prefix: 1, then 101, then 10101.
            C.codPlanCode.InsertData(Rows(C.codPlanCode.SelectEmptyDataByStringType(), "codCodeVer=113;plnPlanCode=1;plnPlanName=General;plnCreateDate=2024/01/01",
                "codCodeVer=113;plnPlanCode=101;plnPlanName=Admin;plnCreateDate=2024/01/01", "codCodeVer=113;plnPlanCode=10101;plnPlanName=Office;plnCreateDate=2024/04/01"));
            Assert.Equal("1,101,10101", Col(C.codPlanCode.SelectAllLevelData(113, "10101"), "plnPlanCode"));
            // The separator is passed as a newline, so the two level names come back on separate
            // lines.
            Assert.Equal("Admin\nOffice", C.codPlanCode.GetLevelConcatName(113, "10101", new List<int> { 2, 3 }, "\n"));
            var last = new List<int> { -1 };
            Assert.Equal("Office", C.codPlanCode.GetLevelConcatName(113, "10101", last, "\n"));
            Assert.Equal("Admin", C.codPlanCode.GetLevelConcatName(113, "101", last, "\n"));
            Assert.Equal(new[] { -1 }, last);
            // "ff" is part of Office. Both dates are in the 113/ form and bracket its 2024/04/01
            // creation date.
            Assert.Equal("10101", Col(C.codPlanCode.SelectDataWithSearch(S("codCodeVer=113;plnPlanName=ff;plnCreateDateS=113/03/01;plnCreateDateE=113/04/30")), "plnPlanCode"));
            var dt = C.codPlanCode.SelectData(113, "101");
            dt.Rows[0]["plnPlanName"] = "Administration";
            C.codPlanCode.UpdateData(dt);
            Assert.Equal("Administration", C.codPlanCode.SelectData(113, "101").Rows[0]["plnPlanName"]);
            // Page 2 with size 1 gives 101, the middle of the three codes.
            Assert.Equal("101", Col(C.codPlanCode.SelectDataWithSearchByPage(S("codCodeVer=113"), 2, 1), "plnPlanCode"));
            // Deleting by version removes all three levels at once.
            Assert.Equal(3, C.codPlanCode.DeleteData(113));
        }

        [Fact]
        public void CodPlanCodeDtl()
        {
            C.codPlanCodeDtl.InsertData(Rows(C.codPlanCodeDtl.SelectEmptyDataByStringType(), "codCodeVer=113;plnPlanCode=101;plnProdNum=P-1;plnPrjSDate=2024/01/01;plnPrjBudget=1000",
                "codCodeVer=113;plnPlanCode=102;plnProdNum=P-2;plnPrjSDate=2024/06/01;plnPrjBudget=2500"));
            // The key is code version and plan code.
            Assert.Equal("P-2", C.codPlanCodeDtl.SelectData(113, "102").Rows[0]["plnProdNum"]);
            // "P-" matches both products; the May–June range keeps plan 102.
            Assert.Equal("102", Col(C.codPlanCodeDtl.SelectDataWithSearch(S("codCodeVer=113;plnProdNum=P-;plnPrjSDateS=2024/05/01;plnPrjSDateE=2024/06/30")), "plnPlanCode"));
            // "25" finds the 2500 budget but not 1000, so this filter matches part of the number.
            Assert.Equal("102", Col(C.codPlanCodeDtl.SelectDataWithSearch(S("plnPrjBudget=25")), "plnPlanCode"));
            // The end date of the modification time takes in the whole day.
            Db.Exec("UPDATE codPlanCodeDtl SET ModifyDTime = '2024/07/01 09:30' WHERE plnPlanCode = '102'");
            Assert.Equal("102", Col(C.codPlanCodeDtl.SelectDataWithSearch(S("ModifyDTimeS=2024/07/01;ModifyDTimeE=2024/07/01")), "plnPlanCode"));
            var dt = C.codPlanCodeDtl.SelectData(113, "101");
            dt.Rows[0]["plnProdNum"] = "P-9";
            C.codPlanCodeDtl.UpdateData(dt);
            // The update is read back by the same version and code key.
            Assert.Equal("P-9", C.codPlanCodeDtl.SelectData(113, "101").Rows[0]["plnProdNum"]);
            Assert.Equal("101", Col(C.codPlanCodeDtl.SelectDataWithSearchByPage(S("codCodeVer=113"), 2, 1), "plnPlanCode"));
            // Both detail rows share version 113, so deleting by version removes 2.
            Assert.Equal(2, C.codPlanCodeDtl.DeleteData(113));
        }

        [Fact]
        public void CodPlanCodePN()
        {
            C.codPlanCodePN.InsertData(Rows(C.codPlanCodePN.SelectEmptyDataByStringType(), "codCodeVer=113;plnPlanCode=N1;plnPlanName=Forest;plnCreateDate=2024/01/01",
                "codCodeVer=113;plnPlanCode=N2;plnPlanName=River;plnCreateDate=2024/03/01"));
            // The key is code version and plan code.
            Assert.Equal("River", C.codPlanCodePN.SelectData(113, "N2").Rows[0]["plnPlanName"]);
            // "For" and the January range both point to N1 only.
            Assert.Equal("N1", Col(C.codPlanCodePN.SelectDataWithSearch(S("codCodeVer=113;plnPlanName=For;plnCreateDateS=2024/01/01;plnCreateDateE=2024/01/31")), "plnPlanCode"));
            var dt = C.codPlanCodePN.SelectData(113, "N2");
            dt.Rows[0]["plnPlanName"] = "Lake";
            C.codPlanCodePN.UpdateData(dt);
            Assert.Equal("Lake", C.codPlanCodePN.SelectData(113, "N2").Rows[0]["plnPlanName"]);
            Assert.Equal("N1", Col(C.codPlanCodePN.SelectDataWithSearchByPage(S("codCodeVer=113"), 2, 1), "plnPlanCode"));
            // With the code given, only N1 is removed.
            Assert.Equal(1, C.codPlanCodePN.DeleteData(113, "N1"));
        }

        [Fact]
        public void CommoncodeByKind()
        {
            // Pid 2 gets codeYear 112 and pid 1 gets none here; pid 3 is the only row of kind
            // Misc.
            C.Commoncode.InsertData(Rows(C.Commoncode.SelectEmptyDataByStringType(), "pid=1;code=02;codename=Bank;codekind=Pay;xorder=2",
                "pid=2;code=01;codename=Cash;codekind=Pay;xorder=1;codeYear=112", "pid=3;code=09;codename=Other;codekind=Misc"));
            // After this update, pid 1 is the only Pay row with year 113.
            Db.Exec("UPDATE Commoncode SET codeYear = '113' WHERE pid = 1");
            // Without a year both Pay codes come back as 01 then 02, an order that matches both
            // code and xorder.
            Assert.Equal("01,02", Col(C.Commoncode.SelectData("Pay"), "code"));
            // With year 113 only pid 1's code 02 remains.
            Assert.Equal("02", Col(C.Commoncode.SelectData("Pay", 113), "code"));
            Assert.Equal("Cash", C.Commoncode.SelectData("Pay", "01").Rows[0]["codename"]);
            // Each list text is the code followed by its name.
            Assert.Equal("01 Cash,02 Bank", Col(C.Commoncode.SelectDDLData("Pay"), "text"));
            // Row index 1 is the second Pay entry, Bank, and its name is in phaData.
            Assert.Equal("Bank", C.Commoncode.SelectCommoncodeDT("Pay").Rows[1]["phaData"]);
            // "a" is part of Bank and Cash but not of Other.
            Assert.Equal(2, C.Commoncode.SelectDataWithSearch(S("codename=a")).Rows.Count);
            // Page 2 with size 1 of the Pay rows gives pid 2.
            Assert.Equal("2", Col(C.Commoncode.SelectDataWithSearchByPage(S("codekind=Pay"), 2, 1), "pid"));
            var dt = C.Commoncode.SelectData("Misc");
            dt.Rows[0]["codename"] = "Others";
            C.Commoncode.UpdateData(dt);
            Assert.Equal("Others", C.Commoncode.SelectData("Misc").Rows[0]["codename"]);
        }

        [Fact]
        public void BothPagingFormsGiveTheSamePage()
        {
            // Seven fees numbered 1 to 7, all in year 113.
            C.actFee.InsertData(Rows(C.actFee.SelectEmptyDataByStringType(), Enumerable.Range(1, 7).Select(i => "acmYear=113;acpFeeNo=" + i + ";CaseNo=F-" + i).ToArray()));
            // The last two arguments are page and size: sorted 7 down to 1, page 2 of size 3 skips
            // 7,6,5 and takes 4,3,2.
            var temp = C.actFee.SelectPageDataByTempTable(null, "AND A.acmYear = 113", "A.acpFeeNo DESC", 2, 3);
            var rowNo = C.actFee.SelectPageDataByRowNumber(null, "AND A.acmYear = 113", "A.acpFeeNo DESC", 2, 3);
            Assert.Equal("4,3,2", Col(temp, "acpFeeNo"));
            Assert.Equal(Col(temp, "acpFeeNo"), Col(rowNo, "acpFeeNo"));
            // Both paging forms must return the same columns in the same order, not just the same
            // rows.
            Assert.Equal(temp.Columns.Cast<DataColumn>().Select(c => c.ColumnName), rowNo.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            // Both Ext forms are also compared here, with the first page of size 1 giving the
            // highest fee, 7.
            Assert.Equal("7", Col(C.actFee.SelectExtPageDataByTempTable(null, null, "A.acpFeeNo DESC", 1, 1), "acpFeeNo"));
            Assert.Equal("7", Col(C.actFee.SelectExtPageDataByRowNumber(null, null, "A.acpFeeNo DESC", 1, 1), "acpFeeNo"));
        }

        [Fact]
        public void InsertOfATableWhoseSecondRowFailsWritesNothing()
        {
            // Both rows use cpfNo 5, the key SelectData takes, so the second row is refused.
            var dt = Rows(C.codPayFactory.SelectEmptyDataByStringType(), "cpfNo=5;cpfCode=11111111", "cpfNo=5;cpfCode=22222222");
            Assert.ThrowsAny<Exception>(() => C.codPayFactory.InsertData(dt));
            // No rows remain, so the first row was not kept either: the insert is all or nothing.
            Assert.Equal(0, C.codPayFactory.SelectData().Rows.Count);
        }
    }
}
