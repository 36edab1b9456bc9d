/*
 * Builds a fixed-width tax declaration text file. It reads header settings from the first row of a
 * basIncomeTax table, queries the year's records with the tax organisation and code added as
 * constant columns, and writes one line per record. Each line is assembled field by field in the
 * byte positions named by the inline comments, with MyLibrary.StringExt.FixLengthByBytes fitting
 * every value to its width. Years are converted by subtracting 1911, the three money fields are
 * rounded to whole numbers and zero-filled, some fields pull extra salary data through
 * salyMainData, and the first 80 characters of each line are upper-cased. The whole build runs
 * inside one TransactionScope.
 */
using System;
using System.Data;
using System.Transactions;
using System.Text;
using Microsoft.VisualBasic;

using MyLibrary;

using BL.Emp.BIZ.CRUD;

namespace BL.Emp.BIZ
{
    /// <summary>
    /// 扣繳憑單所得稅申報媒體檔 [製作]
    /// </summary>
    public class BLIncomeTax
    {
        /// <summary>
        /// 轉出薪資媒體檔
        /// </summary>
        /// <param name="pDs"></param>
        public static string ExportData(DataSet pDs)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {

                    String TableName = "";
                    StringBuilder sbStrtext = null;

                    TableName = "basIncomeTax";
                    if (pDs.Tables.Contains(TableName))
                    {

                        // Only the first row of this table is read, and it must exist, since
                        // Rows[0] supplies every setting.
                        DataTable dtHeader = pDs.Tables[TableName];

                        // 先取得年度
                        string Year = dtHeader.Rows[0]["IncomYear"].ToString();

                        // 再取得民國年，2011=100
                        int ROCyear = int.Parse(dtHeader.Rows[0]["IncomYear"].ToString()) - 1911;
                        // The converted year goes into positions 78-80 of every line and is fitted
                        // to three positions there.
                        string NowROCYear = ROCyear.ToString();

                        // 排序
                        string OrderBy = dtHeader.Rows[0]["OrderBy"].ToString();

                        // 【格式申報扣縳義務人註冊分支機構全銜銷售額媒體申報前號碼國稅局地區】
                        string TaxOrg = dtHeader.Rows[0]["TaxOrg"].ToString();

                        // 【所得稅扣繳請單申報書用戶編號110】
                        string Code = dtHeader.Rows[0]["Code"].ToString();

                        // TaxOrg and Code become literal columns of the query, with single quotes
                        // doubled so a quote in either value stays inside the literal. Each
                        // returned row then carries them for positions 1-3 and 12-19.
                        string SELECT = "*, '" + TaxOrg.Replace("'", "''") + "' AS TaxOrg, '" + Code.Replace("'", "''") + "' AS Code";
                        // Year filters the records and OrderBy sets their order, and that order
                        // also fixes the sequence numbers written into positions 4-11.
                        DataTable dt = basIncomeTax.SelectData(Year, SELECT, null, OrderBy);

                        sbStrtext = new StringBuilder();

                        // When no record matches, the result is an empty string.
                        if (dt != null && dt.Rows.Count > 0)
                        {
                            foreach (DataRow dr in dt.Rows)
                            {
                                // RedundanceWord is reset before each field that builds its value
                                // conditionally, so a value from one field never carries into the
                                // next.
                                string RedundanceWord = "";
                                #region 製作媒體明細

                                // Positions 4-11 hold the row's 1-based index within dt, filled
                                // with '0', so the first row gets 00000001.
                                StringBuilder sRow = new StringBuilder();

                                //1-3 申報扣繳單位或機關看格式代碼
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(dr["TaxOrg"].ToString(), 3));

                                //4-11 全年格式資料的總筆數固定編8
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(
                                                (dr.Table.Rows.IndexOf(dr) + 1).ToString(),
                                                8,
                                                true,
                                                '0' //填補首碼
                                                )
                                            );

                                //12-19 扣繳義務人統一編號或所得稅納稅人個人稅籍編號(註)
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(dr["Code"].ToString(), 8));

                                //20 填補扣查單位或機關代號(3~9碼者適用)
                                RedundanceWord = "";
                                // Each listed three-character code contributes its third
                                // character, so 95A gives A. Every other code gives a space.
                                switch (dr["TaxNo"].ToString())
                                {
                                    case "95A":
                                    case "95B":
                                    case "54C":
                                    case "50E":
                                    case "54F":
                                    case "52H":
                                    case "51I":
                                    case "51J":
                                    case "51K":
                                    case "51L":
                                    case "54Y":
                                        RedundanceWord = dr["TaxNo"].ToString().Substring(2, 1);
                                        break;
                                    default:
                                        RedundanceWord = " ";
                                        break;
                                }
                                // Any other three-character code ending in D also yields D, which
                                // replaces the space set by the default branch.
                                if (dr["TaxNo"].ToString().Length == 3)
                                {
                                    if (dr["TaxNo"].ToString().Substring(2, 1) == "D")
                                    {
                                        RedundanceWord = "D";
                                    }
                                }
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 1));

                                //21-22 扣繳憑單單位或機關代號
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(dr["TaxNo"].ToString(), 2));

                                //23-32 2003年後扣繳憑單編號
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(dr["IncomID"].ToString(), 10));

                                //33 所得人扣繳原因碼
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(dr["TaxIDKind"].ToString(), 1));

                                //34-43 給付金額(左靠右填0，將小數度數至整數)
                                decimal TaxSum = 0m;
                                // TryParse leaves the value at 0 when the text is empty or not a
                                // number, so a bad amount is written as zeros instead of failing.
                                decimal.TryParse(dr["IncomSum"].ToString(), out TaxSum);
                                // AwayFromZero rounds halves up in magnitude, so 1234.5 becomes
                                // 1235 and -2.5 becomes -3. The result has no decimal point before
                                // it is zero-filled to ten positions.
                                TaxSum = Math.Round(TaxSum, MidpointRounding.AwayFromZero);
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(TaxSum.ToString(), 10, true, '0'));

                                //44-53 扣繳稅額(左靠右填0，小數位數四捨五入)
                                decimal TaxInc = 0m;
                                // The tax amount follows the same parse, round and zero-fill rule
                                // as the payment amount.
                                decimal.TryParse(dr["IncomTax"].ToString(), out TaxInc);
                                TaxInc = Math.Round(TaxInc, MidpointRounding.AwayFromZero);
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(TaxInc.ToString(), 10, true, '0'));

                                //54-63 應匯繳稅額小數位數四捨五入
                                decimal TaxPay = 0m;
                                decimal.TryParse(dr["IncomPay"].ToString(), out TaxPay);
                                TaxPay = Math.Round(TaxPay, MidpointRounding.AwayFromZero);
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(TaxPay.ToString(), 10, true, '0'));

                                //64-75 請參照各格式申報代號說明第82-93欄位"所得的註記事項"
                                RedundanceWord = "";
                                // Codes not listed here fall to the default and repeat IncomID.
                                // This includes the three-character codes from position 20, apart
                                // from 54C.
                                switch (dr["TaxNo"].ToString())
                                {
                                    case "51":
                                        RedundanceWord = dr["TaxHouseNo"].ToString();
                                        break;
                                    case "9A":
                                    case "9B":
                                    case "92":
                                        RedundanceWord = dr["TaxKindNo"].ToString();
                                        break;
                                    case "54C":
                                        // The rate is formatted with two decimals, the point is
                                        // removed and the result is zero-filled to four. So 1.5
                                        // gives 1.50, then 150, then 0150. A rate below 1 loses
                                        // its leading zero under #.#0, so 0.25 gives .25, then 25,
                                        // then 0025.
                                        string taxPayRate = MyLibrary.StringExt.FixLengthByBytes(decimal.Parse(dr["TaxPayRate"].ToString()).ToString("#.#0").Replace(".", ""), 4, true, '0');
                                        string exTimes = dr["shareTimes"].ToString();
                                        // exRightsDate is read as a four-digit year followed by
                                        // the rest of the date. The year minus 1911 is zero-filled
                                        // to three and the remainder is appended unchanged. The
                                        // Parse calls here throw on empty or non-numeric text,
                                        // which aborts the whole export.
                                        int exYear = int.Parse(dr["exRightsDate"].ToString().Substring(0, 4)) - 1911;
                                        string exDate = dr["exRightsDate"].ToString().Substring(4);

                                        RedundanceWord = taxPayRate + exTimes + MyLibrary.StringExt.FixLengthByBytes(exYear.ToString(), 3, true, '0') + exDate;
                                        break;
                                    default:
                                        RedundanceWord = dr["IncomID"].ToString();
                                        break;
                                }
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 12));

                                //76 別欄註記
                                sRow.Append('B', 1);

                                //77 固定為空白
                                sRow.Append(' ', 1);

                                //78-80 民國年度
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(NowROCYear, 3));


                                //81-120所得人姓名中英文姓名在前右靠左填空白
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(Strings.StrConv(dr["empName"].ToString(), VbStrConv.Wide, 0), 40));

                                //121-180房屋租金/營利所得戶籍地址
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(Strings.StrConv(dr["empAddr"].ToString(), VbStrConv.Wide, 0), 60));

                                //181-190營利所得起迄(格式YYYMMEEYMM)用來註記信託財產年度給付與出售日期(給付起迄日期)
                                RedundanceWord = "";
                                // Both dates must be exactly six characters, read as year then
                                // month. Each becomes the year minus 1911 zero-filled to three
                                // plus the two-digit month, giving ten characters together.
                                // Otherwise the field is left blank.
                                if (dr["IncomStartDate"].ToString().Length == 6 && dr["IncomEndDate"].ToString().Length == 6)
                                {
                                    int IncomStartDateYear = int.Parse(dr["IncomStartDate"].ToString().Substring(0, 4)) - 1911;
                                    string IncomStartDateYearMonth = MyLibrary.StringExt.FixLengthByBytes(IncomStartDateYear.ToString(), 3, true, '0') + dr["IncomStartDate"].ToString().Substring(4, 2);

                                    int IncomEndDateYear = int.Parse(dr["IncomEndDate"].ToString().Substring(0, 4)) - 1911;
                                    string IncomEndDateYearMonth = MyLibrary.StringExt.FixLengthByBytes(IncomEndDateYear.ToString(), 3, true, '0') + dr["IncomEndDate"].ToString().Substring(4, 2);

                                    RedundanceWord = IncomStartDateYearMonth + IncomEndDateYearMonth;
                                }
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 10));

                                //191-239  請參照各格式申報代號說明第177-225欄位
                                RedundanceWord = "";
                                switch (dr["TaxNo"].ToString())
                                {
                                    case "50":
                                        // For code 50 the amount is the sum salyMainData returns
                                        // for this employee, the item code 209 and months 01
                                        // through 12 of IncomYear. A missing result gives 0.
                                        DataTable dtBonus = salyMainData.SelectPayItemMoneyGroupByEmpCodeDataSumByPayItemNOSour(dr["empCode"].ToString(), "209", dr["IncomYear"].ToString() + "01", dr["IncomYear"].ToString() + "12");
                                        if (dtBonus != null && dtBonus.Rows.Count > 0)
                                        {
                                            // The # format shows no decimals and prints zero as an
                                            // empty string, so a zero sum still comes out as all
                                            // zeros after the ten-place fill.
                                            RedundanceWord = decimal.Parse(dtBonus.Rows[0]["SalaryPay"].ToString()).ToString("#");
                                        }
                                        else
                                        {
                                            RedundanceWord = "0";
                                        }
                                        RedundanceWord = MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 10, true, '0');
                                        break;
                                    case "50E":
                                        // bonusDate must be eight characters; otherwise year and
                                        // date are empty strings and the year goes through GetInt.
                                        string BonusYear = dr["bonusDate"].ToString().Length == 8 ? dr["bonusDate"].ToString().Substring(0, 4) : String.Empty;
                                        string BonusDate = dr["bonusDate"].ToString().Length == 8 ? dr["bonusDate"].ToString().Substring(4) : String.Empty;
                                        // The value is built from four parts in order. First the
                                        // share count, zero-filled to ten. Then the year minus
                                        // 1911, zero-filled to three, followed by the rest of the
                                        // date. Last the price with three decimals and the point
                                        // removed, zero-filled to ten, so 12.5 gives 12.500 and
                                        // then 0000012500.
                                        RedundanceWord = dr["bonusShare"].ToString().FixLengthByBytes(10, true, '0') + (BonusYear.GetInt() - 1911).ToString().FixLengthByBytes(3, true, '0') + BonusDate +
                                                         decimal.Parse(dr["bonusPrice"].ToString()).ToString("#.##0").Replace(".", "").FixLengthByBytes(10, true, '0');

                                        break;
                                    case "54F":
                                        // Only TaxIDKind 4 to 9 fill the two credit amounts, ten
                                        // positions each. Other kinds leave the field blank.
                                        switch (dr["TaxIDKind"].ToString())
                                        {
                                            case "4":
                                            case "5":
                                            case "6":
                                            case "7":
                                            case "8":
                                            case "9":
                                                RedundanceWord = decimal.Parse(dr["TaxCredit"].ToString()).ToString("#").FixLengthByBytes(10, true, '0') +
                                                                 decimal.Parse(dr["ProfitTaxCredit"].ToString()).ToString("#").FixLengthByBytes(10, true, '0');
                                                break;
                                        }
                                        break;
                                    case "54C":
                                        // Only TaxIDKind 0, 1 and 3 fill cash dividend, stock
                                        // dividend and share count, ten positions each and 30 in
                                        // all. Other kinds leave the field blank.
                                        switch (dr["TaxIDKind"].ToString())
                                        {
                                            case "0":
                                            case "1":
                                            case "3":
                                                RedundanceWord = decimal.Parse(dr["cashDividend"].ToString()).ToString("#").FixLengthByBytes(10, true, '0') +
                                                                     decimal.Parse(dr["shareDividend"].ToString()).ToString("#").FixLengthByBytes(10, true, '0') +
                                                                     decimal.Parse(dr["shareCnt"].ToString()).ToString("#").FixLengthByBytes(10, true, '0');

                                                break;
                                        }
                                        break;
                                    default:
                                        RedundanceWord = "";
                                        break;
                                }
                                // Whatever branch ran, the value is fitted to the 49 positions of
                                // this field.
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 49));

                                //240 非居住者免扣繳註記
                                RedundanceWord = "";
                                // Kinds 5 to 9 are marked N, and the two fields that follow test
                                // the same set of kinds.
                                switch (dr["TaxIDKind"].ToString())
                                {
                                    case "5":
                                    case "6":
                                    case "7":
                                    case "8":
                                    case "9":
                                        RedundanceWord = "N";
                                        break;
                                    default:
                                        RedundanceWord = "";
                                        break;
                                }
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 1));

                                //241-242 非居住者之註冊國籍地區(扣繳原因碼選5,6,7,8,9時必須申報)
                                RedundanceWord = "";
                                switch (dr["TaxIDKind"].ToString())
                                {
                                    case "5":
                                    case "6":
                                    case "7":
                                    case "8":
                                    case "9":
                                        // A blank country code falls back to ZZ.
                                        RedundanceWord = !string.IsNullOrEmpty(dr["ctryCode"].ToString()) ? dr["ctryCode"].ToString() : "ZZ";
                                        break;
                                    default:

                                        RedundanceWord = "";
                                        break;
                                }
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 2));

                                //243-244非居住者給付終益代號(扣繳原因碼選5,6,7,8,9時必須申報)
                                RedundanceWord = "";
                                switch (dr["TaxIDKind"].ToString())
                                {
                                    case "5":
                                    case "6":
                                    case "7":
                                    case "8":
                                    case "9":
                                        RedundanceWord = dr["TaxACode"].ToString();
                                        break;
                                    default:
                                        RedundanceWord = "";
                                        break;
                                }
                                sRow.Append(MyLibrary.StringExt.FixLengthByBytes(RedundanceWord, 2));

                                //245-246 固定為空白   
                                sRow.Append(' ', 2);
                                //247-250 日期
                                sRow.Append(DateTime.Now.Month.ToString("00") + DateTime.Now.Day.ToString("00"));
                                #endregion

                                // Positions 247-250 come from the clock at export time, as month
                                // then day, not from the record. Only the first 80 characters are
                                // upper-cased, which leaves the full-width name, address and later
                                // fields as built. The row must be at least 80 characters long for
                                // ToString(0, 80).
                                sbStrtext.AppendLine(sRow.ToString(0, 80).ToUpper() + sRow.ToString(80, sRow.Length - 80));
                            }
                        }
                    }
                    // An exception before this point, including a Parse failure on a single row,
                    // discards the whole text.
                    ts.Complete();
                    return sbStrtext.ToString();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

    }
}
