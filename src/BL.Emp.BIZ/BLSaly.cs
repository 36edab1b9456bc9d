/*
 * Builds the bank salary-remittance output for the session's current year and month. It produces
 * either a spreadsheet listing (PrintData) or a fixed-width transfer text laid out by the bank
 * format settings (ExportData). Both start from GetSalyData. GetSalyData picks the paying bank
 * from the transfer settings in use, filters salary rows by an employee list and by same-bank or
 * other-bank payees, deducts each row's transfer fee from the pay and stamps the grand totals onto
 * every row. ExportData then, inside one TransactionScope, writes the remittance date, number and
 * batch back into the salary master and into related tables for salary codes starting with 060,
 * 010 and 090. GetLineFormatString and GetDateString render one output line and its dates.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Transactions;
using MyLibrary;
using BL.Emp.BIZ.DataModel;
using BL.Emp.BIZ.CRUD;
using Sys.BusinessLayer.Info;
using System.Linq.Expressions;
using DB.Base.BIZ;


namespace BL.Emp.BIZ
{
    /// <summary>
    /// 薪資相關列印作業
    /// </summary>
    public class BLSaly
    {
        /// <summary>
        /// 銀行匯款明細列印
        /// </summary>
        /// <param name="pDty"></param>
        public static void PrintData(Dictionary<string, string> pDty)
        {
            // GetSalyData throws when no paying bank is configured, so that message reaches the
            // caller before any sheet is built.
            DataTable dt = GetSalyData(pDty);

            // An empty result stops here, so a sheet holding only the totals row is never
            // produced.
            if (dt != null && dt.Rows.Count == 0)
            {
                throw new Exception("沒有資料可以列印！");
            }

            // The sheet has its own column set; only these nine columns are filled from the salary
            // rows, some renamed or reformatted.
            DataTable dtt = new DataTable();
            dtt.Columns.Add("匯款日期");
            dtt.Columns.Add("序號4");
            dtt.Columns.Add("解付行號");
            dtt.Columns.Add("行名");
            dtt.Columns.Add("帳號");
            dtt.Columns.Add("轉帳金額");
            dtt.Columns.Add("手續費");
            dtt.Columns.Add("戶名");
            dtt.Columns.Add("專戶名稱");

            int empCount = 0;
            decimal totalMoney = 0m;
            decimal totalFee = 0m;
            foreach (DataRow dr in dt.Rows)
            {
                DataRow drr = dtt.NewRow();

                drr["匯款日期"] = BaseBiz.WDateToCDate(dr["匯款日期"].ToString());
                // The sequence number is zero-padded to four digits, e.g. "7" becomes "0007".
                drr["序號4"] = MyLibrary.StringExt.GetInt(dr["序號"].ToString()).ToString("0000");
                // Bank code and branch sub-code are joined into one paying-office number.
                drr["解付行號"] = dr["BankNo"].ToString() + dr["BankSubNo"].ToString();
                drr["行名"] = dr["paydBankName"];
                drr["帳號"] = dr["empPostAcc"];
                // empPayr is already net of the transfer fee, because GetSalyData subtracted it.
                drr["轉帳金額"] = dr["empPayr"];
                drr["手續費"] = dr["手續費"];
                drr["戶名"] = dr["paydDepositor"];
                drr["專戶名稱"] = dr["匯款人姓名"];

                dtt.Rows.Add(drr);
            }

            // Every row from GetSalyData carries the same grand totals, so reading them from the
            // first row is enough.
            if (dt.Rows.Count > 0)
            {
                empCount = StringExt.GetInt(dt.Rows[0]["轉帳總筆數"].ToString());
                totalMoney = StringExt.GetDecimal(dt.Rows[0]["轉帳總金額"].ToString());
                totalFee = StringExt.GetDecimal(dt.Rows[0]["轉帳總手續費"].ToString());
            }

            // The totals row puts its label in the sequence column and the whole summary text in
            // the bank-office column, leaving the other columns empty. Amounts use "#,0", e.g.
            // 1234567 shows as "1,234,567".
            DataRow drTotal = dtt.NewRow();
            drTotal["序號4"] = "合計";
            drTotal["解付行號"] = "　資料筆數： " + empCount + " 筆　　　　　　　　　　　"
                             + "匯款金額： " + totalMoney.ToString("#,0") + " 元　　　　　　　　　　　"
                             + "手續費： " + totalFee.ToString("#,0") + " 元";

            dtt.Rows.Add(drTotal);
            if (dtt.Rows.Count > 0)
            {
                ExcelHelper.ShowExcelObj.ShowExcel(dtt, "006_Salary.xls", null, true, null, true, null, 1, 0, "1", null, null);
            }
            else
            {
                throw new Exception("沒有資料可以列印！");
            }
        }
        /// <summary>
        /// 依照單條Excel表匯出格式，拋出相關欄位資料組成一列。
        /// </summary>
        /// <param name="psbLine">單條,需輸出的字串。</param>
        /// <param name="pdrData">單一的薪資主檔資料</param>
        /// <param name="pdvSetting">指定的行別,當作顯示順序排序 ex:RowPosition='1'[單條格式]</param>
        private static void GetLineFormatString(StringBuilder psbLine, DataRow pdrData, DataView pdvSetting)
        {
            // Each setting row is one field of the line, appended in the view's order. The
            // caller's RowFilter decides whether these are header, detail or footer fields.
            foreach (DataRowView dr in pdvSetting)
            {
                string cbcCode = dr["cbcCode"].ToString();
                // BankNo must have at least three characters or Substring throws. Only those first
                // three characters are output, and only for code 14.
                string bankNo = dr["BankNo"].ToString().Substring(0, 3);
                string bankName = dr["BankName"].ToString();
                string bankBranchNo = dr["BranchNo"].ToString();
                string acc = dr["PayBankAccount"].ToString();
                string companyNo = dr["CompanyNo"].ToString();

                string outStr = "";

                int fieldSize = StringExt.GetInt(dr["FieldSize"].ToString());
                bool isRight = dr["Alignment"].ToString() == "2";
                // FillContent, when set, must be exactly one character for char.Parse; an empty
                // setting pads with spaces. Alignment "2" means right-aligned, any other value
                // left-aligned.
                char fillContent = !string.IsNullOrEmpty(dr["FillContent"].ToString()) ? char.Parse(dr["FillContent"].ToString()) : ' ';
                int decimalNum = StringExt.GetInt(dr["DecimalNum"].ToString());
                string defValue = dr["DefaultValue"].ToString();
                // Codes 02, 11, 12, 14, 15 and 16 are fixed fields, formatted from the salary row
                // or taken from the setting row itself. Any other code reads the salary column
                // named in cbcField, or falls back to DefaultValue when cbcField is empty.
                if (cbcCode == "02")//日期格式
                {
                    // The date is read from the salary column named in cbcField and rendered in
                    // the YearLength style that GetDateString understands.
                    outStr = GetDateString(StringExt.GetDateTime(pdrData[dr["cbcField"].ToString()].ToString()), dr["YearLength"].ToString());
                }
                else if (cbcCode == "11")
                {
                    outStr = acc;
                }
                else if (cbcCode == "12")
                {
                    outStr = companyNo;
                }
                else if (cbcCode == "14")
                {
                    outStr = bankNo;
                }
                else if (cbcCode == "15")
                {
                    outStr = bankBranchNo;
                }
                else if (cbcCode == "16")
                {
                    outStr = bankName;
                }
                //薪資表欄位
                else if (!string.IsNullOrEmpty(dr["cbcField"].ToString()))
                {
                    outStr = pdrData[dr["cbcField"].ToString()].ToString();
                }
                else
                {
                    outStr = defValue;
                }

                // A non-empty DecimalNum turns the value into an implied-decimal number, because
                // the point is removed after formatting. With DecimalNum 2 the format is "#.#0",
                // so 1234.5 gives "1234.50" and then "123450". With DecimalNum 0 the format is
                // "#", which prints a zero value as an empty string that the padding then fills.
                if (!string.IsNullOrEmpty(dr["DecimalNum"].ToString()))
                {
                    string strFormat = "#";
                    if (decimalNum != 0) strFormat += "." + StringExt.Replicate("#", decimalNum - 1) + "0";

                    outStr = StringExt.GetDecimal(outStr, decimalNum).ToString(strFormat).Replace(".", "");
                }
                // FixLengthByBytes fits the text to FieldSize using the setting's alignment and
                // fill character before it is appended.
                psbLine.Append(outStr.FixLengthByBytes(fieldSize, isRight, fillContent));

            }

        }
        /// <summary>
        /// 主程式:傳入匯出條件
        /// </summary>
        /// <param name="pDty"></param>
        /// <returns></returns>
        public static string ExportData(Dictionary<string, string> pDty, out bool pDoubleBytes)
        {
            // Everything below, including the reads, runs in one ambient transaction. If any step
            // throws, Complete is never reached and every write-back is rolled back together.
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // As an out parameter, pDoubleBytes is assigned first on every path; it stays
                    // false when no bank layout rows exist.
                    pDoubleBytes = false;
                    StringBuilder sbData = new StringBuilder();
                    DataTable dtSaly = GetSalyData(pDty);
                    // One table holds the header, detail and footer field settings. The
                    // DoubleBytes flag is taken from its first row.
                    DataTable dtBank = CRUD.basBankDFTop.SelectDataAndDetail();
                    if (dtBank != null && dtBank.Rows.Count > 0)
                    {
                        pDoubleBytes = StringExt.GetBoolean(dtBank.Rows[0]["DoubleBytes"].ToString());
                        // The same DefaultView is refiltered three times. Header, detail and
                        // footer are filtered in that order, and that is the order of lines in the
                        // returned text.
                        DataView dvSetting = dtBank.DefaultView;
                        // 1:單條格式 2:檔頭格式 3:檔尾格式
                        dvSetting.RowFilter = "RowPosition='2'";
                        //檔頭
                        if (dvSetting.Count > 0 && dtSaly != null && dtSaly.Rows.Count > 0)
                        {
                            StringBuilder sbLine = new StringBuilder();
                            // Header and footer lines are both filled from the first salary row
                            // only.
                            GetLineFormatString(sbLine, dtSaly.Rows[0], dvSetting);
                            sbData.AppendLine(sbLine.ToString());
                        }

                        dvSetting.RowFilter = "RowPosition='1'";
                        //單條
                        if (dvSetting.Count > 0 && dtSaly != null && dtSaly.Rows.Count > 0)
                        {
                            // One detail line is written per salary row, in the empNum order set
                            // by GetSalyData.
                            foreach (DataRow drSaly in dtSaly.Rows)
                            {
                                StringBuilder sbLine = new StringBuilder();
                                GetLineFormatString(sbLine, drSaly, dvSetting);
                                sbData.AppendLine(sbLine.ToString());
                            }

                        }

                        dvSetting.RowFilter = "RowPosition='3'";
                        //檔尾
                        if (dvSetting.Count > 0 && dtSaly != null && dtSaly.Rows.Count > 0)
                        {
                            StringBuilder sbLine = new StringBuilder();
                            GetLineFormatString(sbLine, dtSaly.Rows[0], dvSetting);
                            sbData.AppendLine(sbLine.ToString());
                        }

                    }


                    //回寫相關的欄位
                    if (dtSaly != null && dtSaly.Rows.Count > 0)
                    {
                        //薪資主檔回寫
                        DataTable dttSaly = salyMainData.SelectData(null, null, null).Clone();
                        // The write-back runs whenever salary rows exist, even when no bank layout
                        // was found and the returned text is empty. Each row is keyed by
                        // year-month, salary code and employee code, flagged empNotUpdate "1" and
                        // stamped with the request's remittance date, number and batch, each empty
                        // when its key is missing.
                        foreach (DataRow dr in dtSaly.Rows)
                        {
                            DataRow newDr = dttSaly.NewRow();
                            newDr["empYearMon"] = dr["empYearMon"];
                            newDr["SalaryCode"] = dr["SalaryCode"];
                            newDr["empCode"] = dr["empCode"];
                            newDr["empNotUpdate"] = "1";
                            newDr["empRemitdate"] = pDty.ContainsKey("empRemitdate") ? pDty["empRemitdate"] : "";
                            newDr["empRemitNO"] = pDty.ContainsKey("empRemitNO") ? pDty["empRemitNO"] : "";
                            newDr["empRemitbat"] = pDty.ContainsKey("empRemitbat") ? pDty["empRemitbat"] : "";
                            dttSaly.Rows.Add(newDr);
                        }
                        // All salary-master rows are handed to UpdateRemitData in one call.
                        salyMainData.UpdateRemitData(dttSaly);

                        //應扣差額資料同步更新
                        DataTable dttFormIns = formInsDifData.SelectEmptyDataByStringType();
                        // The deduction-difference rows match on ModifyYearMon instead of
                        // empYearMon and carry only the remittance number.
                        foreach (DataRow dr in dtSaly.Rows)
                        {
                            DataRow newDr = dttFormIns.NewRow();
                            newDr["ModifyYearMon"] = dr["empYearMon"];
                            newDr["SalaryCode"] = dr["SalaryCode"];
                            newDr["empCode"] = dr["empCode"];
                            newDr["empRemitNO"] = pDty.ContainsKey("empRemitNO") ? pDty["empRemitNO"] : "";
                            dttFormIns.Rows.Add(newDr);
                        }
                        formInsDifData.UpdateRemitData(dttFormIns);


                        //年度獎金發放查詢檔同步更新
                        DataTable dttSearch = DB.SearchBonus.DAT.basSearchBonus.EmptyDataTable();
                        foreach (DataRow dr in dtSaly.Rows)
                        {
                            // NewRow only builds a detached row, so rows skipped by the code check
                            // below are never added to the table.
                            DataRow newDr = dttSearch.NewRow();

                            string code = dr["SalaryCode"].ToString();
                            //只有年度獎金"060"薪類資料才有同步至查詢檔
                            if (!code.StartsWith("060")) continue;

                            newDr["empYearMon"] = dr["empYearMon"];
                            newDr["SalaryCode"] = dr["SalaryCode"];
                            newDr["empCode"] = dr["empCode"];
                            newDr["empRemitdate"] = pDty.ContainsKey("empRemitdate") ? pDty["empRemitdate"] : "";
                            newDr["empRemitNo"] = pDty.ContainsKey("empRemitNO") ? pDty["empRemitNO"] : "";
                            newDr["empRemitbat"] = pDty.ContainsKey("empRemitbat") ? pDty["empRemitbat"] : "";
                            // ModifyUser is the logged-in session user.
                            newDr["ModifyUser"] = SysSessions.login_UserName;
                            dttSearch.Rows.Add(newDr);

                        }
                        DB.SearchBonus.DAT.basSearchBonus.UpdateRemitData(dttSearch);

                        //補發資料同步更新
                        DataTable dttRpData = CRUD.basEmpRPData.SelectEmptyData();

                        foreach (DataRow dr in dtSaly.Rows)
                        {
                            DataRow newDr = dttRpData.NewRow();

                            string code = dr["SalaryCode"].ToString();
                            //只有正常"010"薪類資料才要同步至補發資料
                            if (!code.StartsWith("010")) continue;
                            newDr["empYearMon"] = dr["empYearMon"];
                            newDr["SalaryCode"] = dr["SalaryCode"];
                            // Every back-pay row written here gets the fixed RPCode "A03".
                            newDr["RPCode"] = "A03";
                            newDr["empCode"] = dr["empCode"];
                            newDr["empRemitdate"] = pDty.ContainsKey("empRemitdate") ? pDty["empRemitdate"] : "";
                            newDr["empRemitNo"] = pDty.ContainsKey("empRemitNO") ? pDty["empRemitNO"] : "";
                            newDr["empRemitbat"] = pDty.ContainsKey("empRemitbat") ? pDty["empRemitbat"] : "";
                            newDr["ModifyUser"] = SysSessions.login_UserName;
                            dttRpData.Rows.Add(newDr);

                        }
                        CRUD.basEmpRPData.UpdateRemitData(dttRpData);


                        //節日禮品資料同步更新
                        DataTable dttFestData = DB.FestivalGift.DAT.basFestivalGift.EmptyDataTable();

                        foreach (DataRow dr in dtSaly.Rows)
                        {
                            DataRow newDr = dttFestData.NewRow();

                            string code = dr["SalaryCode"].ToString();
                            //只有"090"薪類資料才要同步至節日禮品資料
                            if (!code.StartsWith("090")) continue;
                            newDr["empYearMon"] = dr["empYearMon"];
                            newDr["SalaryCode"] = dr["SalaryCode"];
                            newDr["empCode"] = dr["empCode"];
                            newDr["empRemitdate"] = pDty.ContainsKey("empRemitdate") ? pDty["empRemitdate"] : "";
                            newDr["empRemitNo"] = pDty.ContainsKey("empRemitNO") ? pDty["empRemitNO"] : "";
                            newDr["empRemitbat"] = pDty.ContainsKey("empRemitbat") ? pDty["empRemitbat"] : "";
                            newDr["ModifyUser"] = SysSessions.login_UserName;
                            dttFestData.Rows.Add(newDr);

                        }
                        DB.FestivalGift.DAT.basFestivalGift.UpdateRemitData(dttFestData);
                    }


                    // Complete runs only after all five write-backs succeed; the text is returned
                    // after that.
                    ts.Complete();
                    return sbData.ToString();
                }
                catch (Exception)
                {
                    throw;
                }
            }



        }
        /// <summary>
        /// 取得底下的相關銀行匯款資料
        /// </summary>
        /// <param name="pDty"></param>
        /// <returns></returns>
        private static DataTable GetSalyData(Dictionary<string, string> pDty)
        {
            // The session year is offset by 1911 and joined to the two-digit month. For example,
            // year 112 and month 3 give "202303".
            string YM = (SysSessions.default_Year + 1911).ToString()
                                                        + SysSessions.default_Month.ToString("00");
            // Each request value defaults to an empty string when its key is missing.
            string EMPKind = pDty.ContainsKey("EmpProvideKind") ? pDty["EmpProvideKind"] : "";
            string remitDate = pDty.ContainsKey("empRemitdate") ? pDty["empRemitdate"] : "";
            string remitName = pDty.ContainsKey("RemitName") ? pDty["RemitName"] : "";
            string remitBat = pDty.ContainsKey("empRemitbat") ? pDty["empRemitbat"] : "";
            string empPostNO = pDty.ContainsKey("empPostNO") ? pDty["empPostNO"] : "";
            string empRemitNO = pDty.ContainsKey("empRemitNO") ? pDty["empRemitNO"] : "";
            string ExportRange = pDty.ContainsKey("ExportRange") ? pDty["ExportRange"] : "";
            string ExportRangeValue = pDty.ContainsKey("ExportRangeValue") ? pDty["ExportRangeValue"] : "";

            string tranType = pDty.ContainsKey("tranType") ? pDty["tranType"] : "";
            // The salary code combines the provide kind and the batch as "kind-batch". If both are
            // missing it is just "-".
            string salaryCode = EMPKind + "-" + remitBat;
            string bankNo = "";
            // whereSQL collects extra filter clauses for SelectExportData, each starting with AND.
            string whereSQL = "";

            // Takes the first three digits of the highest BankNo among the settings in use. This
            // is the paying bank that fees and the same-bank filter are compared against. With no
            // setting in use, MAX gives one row of NULL: that is no layout either.
            DataTable dtPayBank = CRUD.basBankDFTop.SelectAnyData("SUBSTRING(MAX(BankNo), 1, 3)", "AND ISNULL(UseFlag, '0')='1'", null);

            // An empty first cell counts as no paying bank. It stops the whole export or print
            // with the message below.
            if (dtPayBank != null && dtPayBank.Rows.Count > 0 && !string.IsNullOrEmpty(dtPayBank.Rows[0][0].ToString()))
            {
                bankNo = dtPayBank.Rows[0][0].ToString();
            }
            else
            {
                throw new Exception("請聯絡系統管理員設定電子匯款帳戶！");
            }

            if (ExportRange == "1")
            {
                // ExportRange "1" limits rows to the employee codes in ExportRangeValue, separated
                // by "||", with single quotes doubled inside each literal. For example, "A01||A02"
                // gives "AND A.empCode IN ('A01', 'A02')".
                string[] numArr = ExportRangeValue.Split(new string[] { "||" }, StringSplitOptions.None);
                whereSQL = "AND A.empCode IN ('" + string.Join("', '", numArr.Select(s => s.Replace("'", "''"))) + "')";
            }
            // tranType "1" keeps payees whose bank sub-number starts with the paying bank's three
            // digits, and "2" keeps the others. Any other value adds no bank filter.
            if (tranType == "1")
            {
                whereSQL += "AND SUBSTRING(A.paydBankSubNo, 1, 3) ='" + bankNo + "'";
            }
            else if (tranType == "2")
            {
                whereSQL += "AND SUBSTRING(A.paydBankSubNo, 1, 3) <>'" + bankNo + "'";
            }

            string orderByStr = "A.empNum";
            // Rows are read for the computed year-month and the kind-batch salary code, ordered by
            // empNum.
            DataTable dt = salyMainData.SelectExportData(YM, null, salaryCode, null, whereSQL, orderByStr);

            DataTable dtResult = new DataTable();
            // dtResult copies only the column names and types, then adds the fee, sequence,
            // remittance and total columns. The table is returned with this schema even when no
            // rows match.
            foreach (DataColumn drc in dt.Columns)
            {
                drc.ReadOnly = false;
                dtResult.Columns.Add(drc.ColumnName, drc.DataType);
            }
            dtResult.Columns.Add("手續費");
            dtResult.Columns.Add("序號");
            dtResult.Columns.Add("匯款日期");
            dtResult.Columns.Add("匯款人姓名");
            dtResult.Columns.Add("備註");
            dtResult.Columns.Add("轉帳總金額");
            dtResult.Columns.Add("轉帳總手續費");
            dtResult.Columns.Add("轉帳總筆數");

            if (dt != null && dt.Rows.Count > 0)
            {
                decimal totalMoney = 0m;
                decimal totalFee = 0m;


                foreach (DataRow dr in dt.Rows)
                {
                    // ImportRow appends, so the imported row has the same index in dtResult as in
                    // dt. The sequence number is that index plus one.
                    int rowIndex = dt.Rows.IndexOf(dr);
                    dtResult.ImportRow(dr);
                    dtResult.Rows[rowIndex]["序號"] = (rowIndex + 1).ToString();
                    dtResult.Rows[rowIndex]["匯款日期"] = remitDate;
                    dtResult.Rows[rowIndex]["匯款人姓名"] = remitName;
                    decimal remitAccFee = 0m;
                    // The fee is looked up for the paying bank and the payee's BankNo. Failing
                    // that, the paying account's general accFee is used, and with neither the fee
                    // is 0.
                    DataTable dtRemitFee = cspRemitFee.SelectData(bankNo, dtResult.Rows[rowIndex]["BankNo"].ToString());
                    if (dtRemitFee != null && dtRemitFee.Rows.Count > 0)
                    {
                        remitAccFee = StringExt.GetDecimal(dtRemitFee.Rows[0]["Fee"].ToString());
                    }
                    else
                    {
                        DataTable dtAccNoFee = cspAccNo.SelectData(bankNo);
                        if (dtAccNoFee != null && dtAccNoFee.Rows.Count > 0)
                        {
                            remitAccFee = StringExt.GetDecimal(dtAccNoFee.Rows[0]["accFee"].ToString());
                        }
                    }
                    // The fee is deducted from the pay, e.g. 30000 with a fee of 15 becomes 29985.
                    // Both the totals and the outputs use this net amount.
                    dtResult.Rows[rowIndex]["empPayr"] = StringExt.GetDecimal(dtResult.Rows[rowIndex]["empPayr"].ToString()) - remitAccFee;
                    dtResult.Rows[rowIndex]["手續費"] = remitAccFee;

                    // The record count is the same on every row.
                    dtResult.Rows[rowIndex]["轉帳總筆數"] = dt.Rows.Count;
                    totalMoney = totalMoney + StringExt.GetDecimal(dtResult.Rows[rowIndex]["empPayr"].ToString());
                    totalFee = totalFee + StringExt.GetDecimal(dtResult.Rows[rowIndex]["手續費"].ToString());
                }
                // A second pass is needed because the totals are only known once every row has
                // been netted.
                foreach (DataRow dr in dtResult.Rows)
                {
                    dr["轉帳總金額"] = totalMoney;
                    dr["轉帳總手續費"] = totalFee;
                }
            }
            return dtResult;

        }

        // 取得民國/西元日期格式字串
        public static string GetDateString(DateTime pDate, string pType)
        {
            // An unknown pType returns an empty string.
            string retStr = "";
            // The date is passed to GetYMD as a yyyy/MM/dd string to obtain its year, month and
            // day parts.
            ObjectExt.YMD ymd = MyLibrary.StringExt.GetYMD(pDate.ToString("yyyy/MM/dd"));
            // Type 1 prefixes YYY with "0", type 2 uses YYY as is, type 3 drops YYY's first
            // character and type 4 uses YYYY. Month and day follow with no separators.
            if (pType == "1")//1:民國簡式
            {
                retStr = "0" + ymd.YYY + ymd.MM + ymd.DD;
            }
            else if (pType == "2")//2:民國繁式
            {
                retStr = ymd.YYY + ymd.MM + ymd.DD;
            }
            else if (pType == "3")//3:民國簡式去零
            {
                retStr = ymd.YYY.Substring(1) + ymd.MM + ymd.DD;
            }
            else if (pType == "4")//4:西元簡式如:20070607
            {
                retStr = ymd.YYYY + ymd.MM + ymd.DD;
            }
            return retStr;
        }

    }
}
