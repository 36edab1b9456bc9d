/*
 * Business-layer entry point for actStudy records: it turns caller input into arguments for the
 * static data-access class DB.Act.DAT.SQL.actStudy and returns that class's DataTables and
 * affected-row counts. Searches take a dictionary of field values and build one string of
 * AND-prefixed SQL conditions with GetSearchFilterSQL. That string feeds both the plain queries
 * and the paged ones, which pick temp-table or ROW_NUMBER paging from the SQL Server major
 * version. Every insert, update and delete runs inside a TransactionScope that is completed only
 * after all data-layer calls return, so an exception partway through leaves nothing committed. The
 * Ext methods repeat the select and paging pattern against the data layer's Ext queries and reuse
 * the same search filter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Transactions;
using DB.Act.DAT.SQL;
using MyLibrary;

///<summary>
///actStudy
///</summary>
namespace BL.Act.WS.CRUD
{  
	/// <summary>
	/// Stateless static facade: it holds no fields, so each call stands alone and depends only on
	/// its arguments and the data layer.
	/// </summary>
	public class actStudy
	{
        #region SELECT Function

        /// <summary>
        /// Sends only free-text SELECT, WHERE and ORDER fragments and passes null for the three
        /// trailing arguments. The key-based SelectData overloads below do the opposite: they leave
        /// the text slots null and fill the key slots.
        /// </summary>
        private static DataTable SelectAnyData(String pSELECT, String pWHERE, String pORDER)
        {
            return DB.Act.DAT.SQL.actStudy.SelectData(pSELECT, pWHERE, pORDER, null, null, null);
        }

        /// <summary>
        /// 取得 actStudy 資料集
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(int pacmYear, int pacpStdNo)
        {
            // The first three arguments are the text fragment slots, left null here. The year and
            // serial number go into the positional key slots, so the data layer filters on both
            // keys.
            return DB.Act.DAT.SQL.actStudy.SelectData(
                    null, null, null,
                    pacmYear, pacpStdNo, null);
        }

        public static DataTable SelectData(int pacmYear)
        {
            // Only the year key is supplied and the serial slot is null, so the query covers every
            // record for that year.
            return DB.Act.DAT.SQL.actStudy.SelectData(
                    null, null, null,
                    pacmYear, null, null);
        }

        public static DataTable SelectData()
        {
            // Every argument is null: no text filter and no key, so the data layer gets no
            // restriction from this layer.
            return DB.Act.DAT.SQL.actStudy.SelectData(
                    null, null, null,
                    null, null, null);
        }

        /// <summary>
        /// 取得 actStudy 空的資料集(只有資料欄位名稱)
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectEmptyData()
        {
            // The condition 1=2 can never be true, so the query returns the table's columns with
            // zero rows. It is useful as a schema template for building new rows.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 取得 actStudy 空的資料集(只有資料欄位名稱)
        /// 並全部設定為 string
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // The string-typed variant relies on this table having no rows. A DataColumn's
            // DataType can only be changed while the column holds no data.
            DataTable Dt = SelectEmptyData();

            // Every column becomes string, including numeric and date columns. This lets callers
            // put raw text such as form input into the template without type conversion failing.
            foreach (DataColumn Dc in Dt.Columns)
            {
                Dc.DataType = typeof(string);
            }

            return Dt;
        }

        /// <summary>
        /// 自動選擇分頁查詢方式，透過 DataBaseExt.GetSqlServerVersion() 判斷 SQLSERVER。
        ///  2000，採用暫存表分頁。
        ///  2005，採用 ROW_NUMBER() 分頁。
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <param name="pPageIndex">索引分頁</param>
        /// <param name="pPageSize">每一分頁的資料比數</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectPageDataByAuto(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // The engine version is looked up on each call, not cached here.
            int iSqlServerVersion = DataBaseExt.GetSqlServerVersion();
            // Only a major version of exactly 8 takes the temp-table path. Any other value goes to
            // ROW_NUMBER paging, including versions above 9 or unexpected values.
            if (iSqlServerVersion == 8)
            {
                return SelectPageDataByTempTable(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectPageDataByRowNumber(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        /// <summary>
        /// 採用暫存表方式，作為分頁查詢
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <param name="pPageIndex">索引分頁</param>
        /// <param name="pPageSize">每一分頁的資料比數</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectPageDataByTempTable(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // The page index and size are passed through unchanged, with a trailing null for the
            // data layer's last argument. How the index is based (zero or one) is decided by the
            // data layer.
            return DB.Act.DAT.SQL.actStudy.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        /// <summary>
        /// 採用 ROW_NUMBER() 方式，作為分頁查詢
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <param name="pPageIndex">索引分頁</param>
        /// <param name="pPageSize">每一分頁的資料比數</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectPageDataByRowNumber(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Same argument shape as the temp-table variant, so the two are interchangeable behind
            // SelectPageDataByAuto.
            return DB.Act.DAT.SQL.actStudy.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        /// <summary>
        /// 透過 SearchValue 取得 actStudy 資料集
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // An empty or null dictionary makes the filter an empty string, so this then returns
            // every row in the caller's order.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }

        /// <summary>
        /// 透過 SearchValue 取得 actStudy 資料集
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // The default order sorts acmYear ascending, because no direction is given for it, and
            // acpStdNo descending.
            return SelectDataWithSearch(pSearchValue, "A.acmYear, A.acpStdNo DESC");
        }

        /// <summary>
        /// 分頁方式：透過 SearchValue 取得 actStudy 資料集
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // The filter is built before the paging strategy is chosen, so both strategies receive
            // an identical WHERE fragment.
            return SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// 分頁方式：透過 SearchValue 取得 actStudy 資料集，預設 SORT 為 A.acmYear, A.acpStdNo DESC
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // Uses the same default ordering as the unpaged search so page contents follow the
            // full-list sort.
            return SelectDataWithSearchByPage(pSearchValue, "A.acmYear, A.acpStdNo DESC", pPageIndex, pPageSize);
        }

        /// <summary>
        /// 透過 SearchValue 取得 SearchFilterSQL
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // The result accumulates one line per supplied field, each starting with "AND " and
            // ending with a newline. For example {"acpStdNo":"15","empName":"a'b"} yields "AND
            // A.acpStdNo = 15 " then "AND A.empName LIKE '%a''b%' ".
            String sSearchFilterSQL = "";
            String sKey = "";
    
            // A null or empty dictionary skips every check and returns "", meaning no extra
            // conditions.
            if ( pSearchValue != null && pSearchValue.Count > 0)
            {	
                //年度
                sKey = "acmYear";
                // A key whose value is null or "" counts as absent, so a blank form field adds no
                // condition.
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // acmYear takes precedence: default_Year is consulted only when acmYear is
                    // missing or empty. At most one year condition is therefore emitted.
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } else {
                    sKey = "default_Year";
                    if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                    {
                        // default_Year filters the acmYear column. The dictionary key and the
                        // column name differ here, unlike the other fields.
                        sSearchFilterSQL += "AND A.acmYear = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                    }
                }
        
                //流水號
                sKey = "acpStdNo";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // Numeric-style fields go through ToSqlNumber. An input like "15" becomes 15
                    // unquoted, while "1a" becomes '1a' quoted, leaving the comparison to SQL
                    // Server's type rules.
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //申請單編號
                sKey = "acmNo";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //核准編號-年度
                sKey = "acpPayYear";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //核准編號-序號
                sKey = "acpPayNo";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //核准編號-原序號
                sKey = "acpPayNoPrv";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //檔號
                sKey = "CaseNo";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // Text fields use a contains match: the escaped value is wrapped in % on both
                    // sides. A value of "12" matches "A120" and "X12".
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //表單
                sKey = "formtype";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // ISNULL maps a null formtype to '0' before comparing. A search for "0"
                    // therefore also returns rows whose formtype is null.
                    sSearchFilterSQL += "AND ISNULL(A." + sKey + ", '0') = '" + ToSqlText(pSearchValue[sKey]) + "' " + System.Environment.NewLine;
                }
    
                //報名日期起
                sKey = "ApplydateS";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // The ApplydateS key filters the Applydate column as an inclusive lower bound.
                    // The converted value from StrToDate is placed inside single quotes as a date
                    // literal.
                    sSearchFilterSQL += "AND A.Applydate" + " >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[sKey], 0) + "' " + System.Environment.NewLine;;
                }
    
                //報名日期訖
                sKey = "ApplydateE";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // Inclusive upper bound on the same column. Supplying both ApplydateS and
                    // ApplydateE gives a closed range.
                    sSearchFilterSQL += "AND A.Applydate" + " <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[sKey], 0) + "' " + System.Environment.NewLine;;
                }
    
                //身分證號
                sKey = "sPersonalNo";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //姓名
                sKey = "empName";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //單位代號
                sKey = "empDepCode";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //單位名稱
                sKey = "empDepName";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //職稱
                sKey = "sGrade";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //延期編號
                sKey = "applyextension";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //研究期限-年
                sKey = "stayyear";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // stayyear is compared with = on the parsed number, not with LIKE, so "3" does
                    // not match 13.
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //研究期限-月
                sKey = "staymonth";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //核定研究期限-年
                sKey = "applyyear";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //核定研究期限-起訖年月
                sKey = "applyperiod";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //核定總成績
                sKey = "studyscore";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // studyscore is matched as text with LIKE, so a search for "8" matches any
                    // score containing the digit 8.
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //核定後研究進度及成效
                sKey = "studytype";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // studytype is compared for equality through ToSqlNumber, unlike the
                    // neighbouring study* fields, which use LIKE.
                    sSearchFilterSQL += "AND A." + sKey + " = " + ToSqlNumber(pSearchValue[sKey]) + " " + System.Environment.NewLine;
                } 
    
                //核定研究期程（研究養起訖年月）
                sKey = "studyschool";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //核定研究期限學期多寡
                sKey = "studymajor";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //核定研究學期數
                sKey = "studygrade";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //選項
                sKey = "Payway";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //核定報酬金總額
                sKey = "totamount";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // totamount is matched with LIKE on the escaped text rather than numerically.
                    // "100" matches 1100 as well as 100.
                    sSearchFilterSQL += "AND A." + sKey + " LIKE '%" + ToSqlText(pSearchValue[sKey]) + "%' " + System.Environment.NewLine;
                }
    
                //關閉日期起
                sKey = "fdateS";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    // The fdateS and fdateE keys both target the fdate column, following the same
                    // inclusive-range pattern as the Applydate keys.
                    sSearchFilterSQL += "AND A.fdate" + " >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[sKey], 0) + "' " + System.Environment.NewLine;;
                }
    
                //關閉日期訖
                sKey = "fdateE";
                if ( pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty( pSearchValue[sKey]) )
                {
                    sSearchFilterSQL += "AND A.fdate" + " <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[sKey], 0) + "' " + System.Environment.NewLine;;
                }
            }
            // Fields are appended in a fixed order, whatever order the dictionary holds. Keys not
            // listed above are ignored.
            return sSearchFilterSQL;
        }

        /// <summary>
        /// 將文字值中的單引號跳脫，供 SQL 字串常值使用
        /// </summary>
        /// <param name="pValue"></param>
        /// <returns></returns>
        private static string ToSqlText(string pValue)
        {
            // Null becomes "", and each single quote is doubled. "a'b" becomes "a''b", so the
            // value stays inside one SQL string literal.
            return (pValue ?? "").Replace("'", "''");
        }

        /// <summary>
        /// 數值直接輸出，非數值則以跳脫後的字串常值輸出
        /// </summary>
        /// <param name="pValue"></param>
        /// <returns></returns>
        private static string ToSqlNumber(string pValue)
        {
            decimal dValue;
            // NumberStyles.Number accepts surrounding whitespace, a leading or trailing sign, a
            // decimal point and thousands separators. The invariant culture makes "." the decimal
            // mark and "," the group separator on any server locale.
            if (decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out dValue))
            {
                // The number is re-rendered rather than echoing the input. " 1,234.50 " becomes
                // 1234.50 because decimal keeps the scale. The emitted text contains only digits,
                // a sign and a point.
                return dValue.ToString(CultureInfo.InvariantCulture);
            }
            // Anything that fails to parse, including "", is emitted as a quoted, escaped string
            // literal. "N/A" becomes 'N/A'.
            return "'" + ToSqlText(pValue) + "'";
        }

        #endregion

        #region INSERT Function

        /// <summary>
        /// 插入一筆 actStudy 資料
        /// </summary>
        /// <param name="Dt"></param>
        /// <returns>異動筆數</returns>
        public static int InsertData(DataTable pDt)
        {
            // All rows share one transaction scope. If any row's insert throws, Complete is never
            // reached and disposing the scope rolls back the rows already inserted.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;

                try
                {                
                    // A null table is not an error: the loop is skipped, the empty scope is
                    // completed and 0 is returned. An empty table behaves the same way.
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            // Each row is inserted separately and the returned counts are summed.
                            // Three rows each reporting 1 give 3.
                            iRet += DB.Act.DAT.SQL.actStudy.InsertData(Dr, null);
                        }
                    }

                    // Complete must come after the last data-layer call. Calling it earlier would
                    // not commit later work, and without it nothing commits at all.
                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                // The return sits inside the using block, so the scope is disposed, and the
                // transaction committed or rolled back, after the count is computed.
                return iRet;
            }
        }

        /// <summary>
        /// 插入一筆 actStudy 資料
        /// </summary>
        /// <param name="Dr"></param>
        /// <returns>異動筆數</returns>
        public static Int32 InsertData(DataRow pDr)
        {
            // Single-row form of the insert: same transaction rules, with one data-layer call
            // instead of a loop.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;

                try
                {
                    // A null row returns 0 and still completes the scope.
                    if (pDr != null)
                    { 
                        iRet += DB.Act.DAT.SQL.actStudy.InsertData(pDr, null);
                    }

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        #endregion

        #region DELETE Function

        private static int DeleteAnyData(String pWHERE, Dictionary<string, object> pParameters, String[] pMoneyField)
        {
            // Deletes by a caller-supplied WHERE fragment with named parameters. The third
            // argument lists money-typed fields; the data layer decides how it treats them.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;
                
                try
                { 
                    // The three trailing nulls leave the key slots empty, so only pWHERE and
                    // pParameters determine which rows are deleted.
                    iRet = DB.Act.DAT.SQL.actStudy.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null);

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        /// <summary>
        /// 刪除一筆 actStudy 資料
        /// </summary>
        /// <param name="pacmYear"></param>
        /// <param name="pacpStdNo"></param>
        /// <returns>異動筆數</returns>
        public static int DeleteData(int pacmYear, int pacpStdNo)
        {
            // Deletes by both keys, mirroring SelectData(int, int). The year and serial go into
            // the key slots and the text slots stay null.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;
                
                try
                { 
                    // The result is whatever row count the data layer reports. 0 means no row
                    // matched, which is not treated as an error.
                    iRet = DB.Act.DAT.SQL.actStudy.DeleteData(
                            null, null, null,
                            pacmYear, pacpStdNo, null);

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        public static int DeleteData(int pacmYear)
        {
            // Year-only delete: the serial key slot is null, so every record in that year is
            // deleted.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;
                
                try
                { 
                    // Same argument shape as the year-only SelectData, so that select previews
                    // exactly the rows this call targets.
                    iRet = DB.Act.DAT.SQL.actStudy.DeleteData(
                            null, null, null,
                            pacmYear, null, null);

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        #endregion

        #region UPDATE Function

        private static int UpdateAnyData(String pSET, String pWHERE, Dictionary<string, object> pParameters, String[] pMoneyField)
        {
            // Updates by explicit SET and WHERE fragments with parameters, in its own scope. It is
            // the update counterpart of DeleteAnyData.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;
                
                try
                { 
                    // The trailing two nulls leave the row-based update arguments unused, so only
                    // the text fragments and parameters drive the update.
                    iRet = DB.Act.DAT.SQL.actStudy.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null, null);

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        /// <summary>
        /// 更新一筆 actStudy 資料，只以資料表排除 AutoKey 欄位
        /// </summary>
        /// <param name="Dt">資料表</param>
        /// <returns>異動筆數</returns>
        public static int UpdateData(DataTable pDt)
        {
            // Row-based update: each DataRow is handed to the data layer, which derives the
            // statement from the row. All rows commit or roll back together.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            // The first four arguments are null so the data layer takes the row
                            // path. The per-row counts are added, so a row that matches nothing
                            // contributes 0.
                            iRet += DB.Act.DAT.SQL.actStudy.UpdateData(null, null, null, null, Dr, null);
                        }
                    }

                    // Reached only when every row's update returned without throwing.
                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        /// <summary>
        /// 更新一筆 actStudy 資料，只以資料表排除 AutoKey 欄位
        /// </summary>
        /// <param name="Dt">資料表</param>
        /// <returns>異動筆數</returns>
        public static int UpdateData(DataRow pDr)
        {
            // Single-row update with the same null handling as the single-row insert: a null row
            // returns 0 and still completes.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;

                try
                {
                    if (pDr != null)
                    {
                        iRet += DB.Act.DAT.SQL.actStudy.UpdateData(null, null, null, null, pDr, null);
                    }

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }

        #endregion
        
        #region SELECT Function (Ext File)
        
        /// <summary>
        /// 取得 actStudyExt 資料集
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtDataByActKey(int pacmYear, int pacmNo)
        {
            // The two integers are concatenated straight into the fragment, one condition per
            // line. Year 5 and number 7 give " AND acmYear=5" and " AND acmNo=7". These columns
            // are unprefixed, unlike the A.-prefixed search filter.
            return SelectExtAnyData(
                null, 
                " AND acmYear=" + pacmYear + System.Environment.NewLine +
                " AND acmNo=" + pacmNo + System.Environment.NewLine, 
                null);
        }
        
        private static DataTable SelectExtAnyData(String pSELECT, String pWHERE, String pORDER)
        {
            // The Ext data-layer call takes five arguments. The last two are left null, so only
            // the text fragments apply.
            return DB.Act.DAT.SQL.actStudy.SelectExtData(pSELECT, pWHERE, pORDER ,null,null);
        }
        
        /// <summary>
        /// 取得 actStudy 資料集
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtData(int pacmYear, int pacpStdNo)
        {
            // Same key-slot pattern as SelectData, but against the Ext query. The second key is
            // acpStdNo, not acmNo.
            return DB.Act.DAT.SQL.actStudy.SelectExtData(
                    null, null, null,
                    pacmYear, pacpStdNo);
        }

        public static DataTable SelectExtData(int pacmYear)
        {
            return DB.Act.DAT.SQL.actStudy.SelectExtData(
                    null, null, null,
                    pacmYear, null);
        }

        public static DataTable SelectExtData()
        {
            return DB.Act.DAT.SQL.actStudy.SelectExtData(
                    null, null, null,
                    null, null);
        }
        
        /// <summary>
        /// 取得 actStudy 空的資料集(只有資料欄位名稱)
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtEmptyData()
        {
            // Ext counterpart of SelectEmptyData: the 1=2 condition returns the Ext column layout
            // with no rows.
            return SelectExtAnyData(null, "AND 1=2", null);
        }
        
        /// <summary>
        /// 取得 actStudy 空的資料集(只有資料欄位名稱)
        /// 並全部設定為 string
        /// </summary>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtEmptyDataByStringType()
        {
            // As with the non-Ext variant, retyping every column to string only works because the
            // table is empty.
            DataTable Dt = SelectExtEmptyData();

            foreach (DataColumn Dc in Dt.Columns)
            {
                Dc.DataType = typeof(string);
            }

            return Dt;
        }
        
        /// <summary>
        /// 自動選擇分頁查詢方式，透過 DataBaseExt.GetSqlServerVersion() 判斷 SQLSERVER。
        ///  2000，採用暫存表分頁。
        ///  2005，採用 ROW_NUMBER() 分頁。
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <param name="pPageIndex">索引分頁</param>
        /// <param name="pPageSize">每一分頁的資料比數</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtPageDataByAuto(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Same version switch as SelectPageDataByAuto: major version 8 uses temp-table paging
            // and anything else uses ROW_NUMBER.
            int iSqlServerVersion = DataBaseExt.GetSqlServerVersion();
            if (iSqlServerVersion == 8)
            {
                return SelectExtPageDataByTempTable(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                return SelectExtPageDataByRowNumber(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        /// <summary>
        /// 採用暫存表方式，作為分頁查詢
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <param name="pPageIndex">索引分頁</param>
        /// <param name="pPageSize">每一分頁的資料比數</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtPageDataByTempTable(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // The Ext data-layer paging methods take five arguments, with no trailing null.
            return DB.Act.DAT.SQL.actStudy.SelectExtPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }
        
        /// <summary>
        /// 採用 ROW_NUMBER() 方式，作為分頁查詢
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <param name="pPageIndex">索引分頁</param>
        /// <param name="pPageSize">每一分頁的資料比數</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectExtPageDataByRowNumber(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            return DB.Act.DAT.SQL.actStudy.SelectExtPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
        }
        
        /// <summary>
        /// 透過 SearchValue 取得 actStudyExt 資料集
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectExtDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // Reuses the non-Ext search builder, so the same dictionary keys filter the Ext query.
            // Every condition refers to alias A.
            return SelectExtAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }
        
        /// <summary>
        /// 透過 SearchValue 取得 actStudyExt 資料集
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectExtDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // Same default ordering as the non-Ext search: acmYear ascending, acpStdNo descending.
            return SelectExtDataWithSearch(pSearchValue, "A.acmYear, A.acpStdNo DESC");
        }
        
        /// <summary>
        /// 分頁方式：透過 SearchValue 取得 actStudyExt 資料集
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectExtDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // The filter is built once and passed to whichever paging strategy the version check
            // selects.
            return SelectExtPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }
        
        /// <summary>
        /// 分頁方式：透過 SearchValue 取得 actStudyExt 資料集，預設 SORT 為 A.acmYear, A.acpStdNo DESC
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        public static DataTable SelectExtDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            return SelectExtDataWithSearchByPage(pSearchValue, "A.acmYear, A.acpStdNo DESC", pPageIndex, pPageSize);
        }
        
        #endregion
        
        #region DELETE Function (Ext File)
        
        /// <summary>
        /// 刪除一筆 actStudy 資料
        /// </summary>
        /// <param name="pacmYear"></param>
        /// <param name="pacmNo"></param>
        /// <returns>異動筆數</returns>
        public static int DeleteDataByActKey(int pacmYear, int pacmNo)
        {
            // Deletes by year and application number using named parameters instead of values
            // concatenated into the SQL.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;
                
                try
                { 
                    // The keys are parameter names without the @ sign. The WHERE text refers to
                    // them as @acmYear and @acmNo; how the data layer binds the names is decided
                    // there.
                    Dictionary<string, object> Parameters = new Dictionary<string,object>();
                    Parameters.Add("acmYear", pacmYear);
                    Parameters.Add("acmNo", pacmNo);
                    
                    // Each condition is written as "column = @p OR @p IS NULL" so a null parameter
                    // would drop that filter. Both arguments here are non-null ints, so both
                    // conditions always apply.
                    iRet = DeleteAnyData(
                            @"
   AND (A.acmYear = @acmYear OR @acmYear IS NULL)
   AND (A.acmNo = @acmNo OR @acmNo IS NULL)
", Parameters, null);

                    // DeleteAnyData opens its own TransactionScope. With the default Required
                    // option it joins this outer scope, so the outer Complete decides the final
                    // commit.
                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }
        
        public static int DeleteDataByActKey(int pacmYear)
        {
            // Year-only form: it delegates to DeleteData(int), deleting every record for the year
            // regardless of acmNo.
            using (TransactionScope ntx = new TransactionScope())
            {
                int iRet = 0;
                
                try
                { 
                    // The inner DeleteData scope joins this ambient transaction. Its Complete
                    // alone does not commit; this method's Complete below is still needed.
                    iRet = DeleteData(pacmYear);

                    ntx.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iRet;
            }
        }
        
        #endregion
	}
}
