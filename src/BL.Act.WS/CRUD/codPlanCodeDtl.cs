/*
 * Wraps the codPlanCodeDtl table for the business layer and passes each read and write to the
 * class of the same name in DB.Act.DAT.SQL. Reads come in three forms: key lookups, raw
 * SELECT/WHERE/ORDER text, and search dictionaries. GetSearchFilterSQL turns a search dictionary
 * into a WHERE body made of AND clauses, and SelectPageDataByAuto can page the results using a
 * method picked by server version. Insert, update and delete each run inside their own
 * TransactionScope and return the summed affected-row counts that the data layer reports. The
 * class has no fields and every method is static, so calls share no state and can run in any
 * order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using DB.Act.DAT.SQL;
using System.Transactions;
using MyLibrary;
using ToolsFun;

namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// Has no fields, and each method builds its arguments from its own parameters, so no set-up
    /// call or instance is needed before using any of them.
    /// </summary>
    public class codPlanCodeDtl
    {
        /// <summary>
        /// 依Where條件回傳任何資料集
        /// </summary>
        /// <param name="pSELECT">要查詢的欄位，可指定固定欄位或*全部欄位</param>
        /// <param name="pWHERE">過濾條件子句，並不含Where</param>
        /// <param name="pORDER">排序條件子句，並不含Order by</param>
        /// <returns>回傳查詢到的表格資料</returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Passes the three clause strings through unchanged. The fourth and fifth arguments,
            // which the key overloads below fill with codCodeVer and plnPlanCode, stay null here,
            // so the filtering comes only from pWHERE as written by the caller.
            return DB.Act.DAT.SQL.codPlanCodeDtl.SelectData(pSELECT, pWHERE, pORDER, null, null, null);
        }

        /// <summary>
        /// 依輸入的Key值查詢該筆資料
        /// </summary>
        /// <param name="codCodeVer">Key值</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectData(int pcodCodeVer, string pplnPlanCode)
        {
            // Two-key lookup: codCodeVer goes in the fourth argument and pplnPlanCode in the
            // fifth, and the SELECT, WHERE and ORDER text are all null.
            return DB.Act.DAT.SQL.codPlanCodeDtl.SelectData(null, null, null, pcodCodeVer, pplnPlanCode, null);
        }

        /// <summary>
        /// 依輸入的Key值查詢該筆資料
        /// </summary>
        /// <param name="codCodeVer">依項次連續組立的Key值</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectData(int pcodCodeVer)
        {
            // Same call as the two-key lookup, but the plan code is null, so only codCodeVer is
            // supplied. The data layer decides how many rows that matches.
            return DB.Act.DAT.SQL.codPlanCodeDtl.SelectData(null, null, null, pcodCodeVer, null, null);
        }

        /// <summary>
        /// 查詢本資料表全部資料
        /// </summary>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectData()
        {
            // Passes null for every clause and key, so the data layer gets no filter at all.
            return DB.Act.DAT.SQL.codPlanCodeDtl.SelectData(null, null, null, null, null, null);
        }

        /// <summary>
        /// 回傳本資料表欄位名稱不包括資料
        /// </summary>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectEmptyData()
        {
            // 'AND 1=2' is false for every row, so the query returns the table's columns and no
            // rows. It starts with AND, the same form GetSearchFilterSQL uses, because pWHERE is a
            // clause body without the WHERE keyword.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 回傳本資料表欄位名稱不包括資料，並且將所有欄位轉成字串型態
        /// </summary>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Starts from the row-less schema table. This is what makes the loop below legal,
            // because a DataColumn's DataType can only be changed while its table holds no data.
            DataTable Dt = SelectEmptyData();

            foreach (DataColumn Dc in Dt.Columns)
            {
                // Every column becomes string, including numeric and date columns, so values
                // stored later in this table are kept as text and are not converted by the column.
                Dc.DataType = typeof(string);
            }

            return Dt;
        }

        /// <summary>
        /// 依SQL版本自動來決定那種分頁方式
        /// </summary>
        /// <param name="pSELECT">要查詢的欄位，可指定固定欄位或*全部欄位</param>
        /// <param name="pWHERE">過濾條件子句，並不含Where</param>
        /// <param name="pORDER">排序條件子句，並不含Order by</param>
        /// <param name="pPageIndex">指定讀取第幾頁</param>
        /// <param name="pPageSize">指定本頁有幾筆資料</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Reads the server version on every call; nothing here caches it.
            int Ver = DataBaseExt.GetSqlServerVersion();

            //Sql Server 2000不支援ROW_NUMBER()
            if (Ver == 8)
            {
                // Only the exact value 8 takes the temp-table route.
                return codPlanCodeDtl.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {
                // Any other value, including higher or unrecognised numbers, uses ROW_NUMBER
                // paging.
                return codPlanCodeDtl.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        /// <summary>
        /// 依Table的暫存方式分頁
        /// Sql Server 2000以後版本
        /// </summary>
        /// <param name="pSELECT">要查詢的欄位，可指定固定欄位或*全部欄位</param>
        /// <param name="pWHERE">過濾條件子句，並不含Where</param>
        /// <param name="pORDER">排序條件子句，並不含Order by</param>
        /// <param name="pPageIndex">指定讀取第幾頁</param>
        /// <param name="pPageSize">指定本頁有幾筆資料</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Forwards the five arguments unchanged and adds a trailing null. The page arithmetic,
            // including whether pPageIndex counts from zero or one, is handled in the data layer.
            return DB.Act.DAT.SQL.codPlanCodeDtl.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        /// <summary>
        /// 依ROW_NUMBER分頁，一種較新的分頁方式
        /// Sql Server 2005以後版本
        /// </summary>
        /// <param name="pSELECT">要查詢的欄位，可指定固定欄位或*全部欄位</param>
        /// <param name="pWHERE">過濾條件子句，並不含Where</param>
        /// <param name="pORDER">排序條件子句，並不含Order by</param>
        /// <param name="pPageIndex">指定讀取第幾頁</param>
        /// <param name="pPageSize">指定本頁有幾筆資料</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Matches the temp-table call argument for argument, so SelectPageDataByAuto can
            // switch between the two without reshaping its inputs.
            return DB.Act.DAT.SQL.codPlanCodeDtl.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        /// <summary>
        /// 依查詢條件參數範圍查詢該筆資料
        /// </summary>
        /// <param name="pSearchValue">查詢條件參數，Key為Entity屬性名稱，Value為值</param>
        /// <param name="pORDER">排序條件子句，並不含Order by</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // Selects all columns (pSELECT is null) with the filter built from the dictionary. A
            // null or empty dictionary gives an empty filter, which returns the whole table in
            // pORDER order.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }

        /// <summary>
        /// 依查詢條件參數範圍查詢該筆資料
        /// </summary>
        /// <param name="SearchValue">查詢條件參數，Key為Entity屬性名稱，Value為值</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // In the default order 'A.codCodeVer, A.plnPlanCode DESC', DESC applies only to
            // plnPlanCode. Code versions therefore ascend and plan codes descend within each
            // version. For example, versions 1 and 2 with codes A and B come out as (1,B), (1,A),
            // (2,B), (2,A).
            return SelectDataWithSearch(pSearchValue, "A.codCodeVer, A.plnPlanCode DESC");
        }

        /// <summary>
        /// 依查詢條件參數範圍查詢該筆資料，並實作分頁
        /// </summary>
        /// <param name="pSearchValue">查詢條件參數，Key為Entity屬性名稱，Value為值</param>
        /// <param name="pORDER">排序條件子句，並不含Order by</param>
        /// <param name="pPageIndex">指定讀取第幾頁</param>
        /// <param name="pPageSize">指定本頁有幾筆資料</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // Only the WHERE text comes from the dictionary. The column list stays null and pORDER
            // goes unchanged to whichever paging method the version check picks.
            return SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// 依查詢條件參數範圍查詢該筆資料，並實作分頁
        /// </summary>
        /// <param name="pSearchValue">查詢條件參數，Key為Entity屬性名稱，Value為值</param>
        /// <param name="pPageIndex">指定讀取第幾頁</param>
        /// <param name="pPageSize">指定本頁有幾筆資料</param>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // Uses the same default order as the non-paged overload, so paged and unpaged searches
            // list rows the same way.
            return SelectDataWithSearchByPage(pSearchValue, "A.codCodeVer, A.plnPlanCode DESC", pPageIndex, pPageSize);
        }

        /// <summary>
        /// 將字串值中的單引號跳脫，以便放入SQL字串常值
        /// </summary>
        /// <param name="pValue">要處理的值</param>
        /// <returns>回傳跳脫後的字串</returns>
        private static string SqlQuote(string pValue)
        {
            // Doubling each apostrophe keeps the value inside a single-quoted SQL literal: it's
            // becomes it''s, which SQL Server reads back as it's. A null value comes back null,
            // but every caller here has already skipped null and empty values.
            return pValue == null ? pValue : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 確認值為數字才放入SQL，否則以NULL取代
        /// </summary>
        /// <param name="pValue">要處理的值</param>
        /// <returns>回傳可放入SQL的數值字串</returns>
        private static string SqlNumber(string pValue)
        {
            // NumberStyles.Float accepts surrounding spaces, a leading sign, a decimal point and
            // an exponent, but not thousands separators. The invariant culture makes '.' the only
            // decimal mark.
            decimal Number;
            // Returns the original text, not the parsed decimal, so ' 12 ' or '1e3' goes into the
            // SQL as typed. Anything that fails to parse becomes the keyword NULL, such as
            // '1,000', 'abc', or a value beyond decimal's range like '1e30'. A comparison against
            // NULL matches no rows under SQL Server's default ANSI_NULLS setting.
            return decimal.TryParse(pValue, NumberStyles.Float, CultureInfo.InvariantCulture, out Number) ? pValue : "NULL";
        }

        /// <summary>
        /// 依傳入的條件總組出搜尋條件字串
        /// </summary>
        /// <param name="pSearchValue">查詢條件參數，Key為Entity屬性名稱，Value為值</param>
        /// <returns>回傳組好的條件字串</returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Builds the WHERE body as a chain of clauses. Each clause starts with AND and ends
            // with a space and a newline, so an empty string means no filter and clauses can be
            // appended one after another.
            string pWhere = "";
            // pColumn holds only the dictionary key being tested. It is reused for each key in
            // turn and is never written into the SQL; the column names are literal in each clause.
            string pColumn = "";

            // A null or empty dictionary skips every check and returns the empty string. Keys are
            // looked up with the dictionary's own comparer, so a default Dictionary needs the
            // exact names below, including case. Unknown keys are ignored, and a key whose value
            // is null or empty adds nothing.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // codCodeVer and default_Year both filter A.codCodeVer, but only one of them can
                // apply. A non-empty codCodeVer wins, and default_Year is checked only when
                // codCodeVer is absent or empty. For example, {codCodeVer:'5', default_Year:'7'}
                // gives 'AND A.codCodeVer = 5', while {default_Year:'7'} alone gives 'AND
                // A.codCodeVer = 7'.
                pColumn = "codCodeVer";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // Numeric equality clauses pass the value through SqlNumber, so a non-number
                    // becomes '= NULL' instead of producing SQL that fails to parse.
                    pWhere += "AND A.codCodeVer = " + SqlNumber(pSearchValue[pColumn]) + " " + Environment.NewLine;
                }
                else
                {
                    pColumn = "default_Year";
                    if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                    {
                        pWhere += "AND A.codCodeVer = " + SqlNumber(pSearchValue[pColumn]) + " " + Environment.NewLine;
                    }
                }
                // From here each key is tested on its own, so the clauses build up in the fixed
                // order written below, not in the dictionary's order.
                pColumn = "plnPlanCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // Text columns get a substring match. The value is escaped by SqlQuote and
                    // wrapped in % on both sides, so 'A1' matches 'A1', 'XA1' and 'A10'.
                    pWhere += "AND A.plnPlanCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnProdNum";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnProdNum LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjNo";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjNo LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "teaCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.teaCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjYear";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // plnPrjYear uses exact numeric equality like codCodeVer, not LIKE, so '11'
                    // does not match '111'.
                    pWhere += "AND A.plnPrjYear = " + SqlNumber(pSearchValue[pColumn]) + " " + Environment.NewLine;
                }
                pColumn = "plnDepart";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnDepart LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjSubNo1";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjSubNo1 LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjSubNo2";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjSubNo2 LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjCategory";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjCategory LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjBgtSource";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjBgtSource LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjProperty2";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjProperty2 LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjSubNo3";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // These ISNULL comparisons treat a NULL column as '0' and compare exactly.
                    // Searching for '0' therefore also returns rows where the column is NULL,
                    // while '1' returns only rows that store '1'. The same rule applies to the
                    // tax, deal, audit and time-card flags below.
                    pWhere += "AND ISNULL(A.plnPrjSubNo3, '0') = '" + SqlQuote(pSearchValue[pColumn]) + "' " + Environment.NewLine;
                }
                pColumn = "plnPlanName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPlanName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjEName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjEName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnSPlanName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnSPlanName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjOrgNo";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjOrgNo LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjOrgName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjOrgName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjSDateS";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // Date bounds come in S/E pairs on one column: the S key adds an inclusive
                    // lower bound (>=) on A.plnPrjSDate and the E key an inclusive upper bound
                    // (<=). Either key can be given alone. The text from WebDateFun.StrToDate is
                    // placed between quotes as returned, so its format decides what SQL Server
                    // parses.
                    pWhere += "AND A.plnPrjSDate >= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjSDateE";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // Unlike ModifyDTimeE, this upper bound adds no time of day, so the comparison
                    // uses whatever StrToDate returns as it stands.
                    pWhere += "AND A.plnPrjSDate <= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                // plnPrjEDate repeats the S/E pair on the end-date column. If S is later than E,
                // the two bounds together match no rows.
                pColumn = "plnPrjEDateS";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjEDate >= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjEDateE";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjEDate <= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                pColumn = "plnLevel";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnLevel = " + SqlNumber(pSearchValue[pColumn]) + " " + Environment.NewLine;
                }
                pColumn = "plnPrjKind";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjKind LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjProperty";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjProperty LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnEntrustKind";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnEntrustKind LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                // The key here is 'PlnPrjWorkMoney' with a capital P, as is the column name. With
                // a default-comparer dictionary, a key spelled 'plnPrjWorkMoney' does not trigger
                // this clause.
                pColumn = "PlnPrjWorkMoney";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.PlnPrjWorkMoney LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjOwnMoney";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjOwnMoney LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "smplNo";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.smplNo LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjDMCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjDMCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjDMName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjDMName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjPMCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjPMCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjPMName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjPMName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjPRName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjPRName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjPPCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjPPCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjPPName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjPPName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjPrice";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // Amount columns such as plnPrjPrice are also matched with LIKE on the value
                    // as text, so the search is a substring test, not a numeric comparison.
                    pWhere += "AND A.plnPrjPrice LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjBudget";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjBudget LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjMemo";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjMemo LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjWorkHour";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjWorkHour LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjTaxFlag";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND ISNULL(A.plnPrjTaxFlag, '0') = '" + SqlQuote(pSearchValue[pColumn]) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjDealFlag";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND ISNULL(A.plnPrjDealFlag, '0') = '" + SqlQuote(pSearchValue[pColumn]) + "' " + Environment.NewLine;
                }
                // plnPrjSignDate uses the same inclusive S/E bounds as the start and end date
                // pairs, and either key can be given alone.
                pColumn = "plnPrjSignDateS";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjSignDate >= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjSignDateE";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjSignDate <= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjAuditFlag";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND ISNULL(A.plnPrjAuditFlag, '0') = '" + SqlQuote(pSearchValue[pColumn]) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjIncomeMemo";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjIncomeMemo LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjWorkPlanCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjWorkPlanCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjWorkPlanName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjWorkPlanName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjSubPlanCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjSubPlanCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjSubPlanName";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjSubPlanName LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "OrgCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.OrgCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "BisCateCode";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.BisCateCode LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "plnPrjIsTimeCard";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND ISNULL(A.plnPrjIsTimeCard, '0') = '" + SqlQuote(pSearchValue[pColumn]) + "' " + Environment.NewLine;
                }
                pColumn = "plnPrjOutlay";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    pWhere += "AND A.plnPrjOutlay LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
                pColumn = "ModifyDTimeS";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // The same inclusive S/E range pattern applies to ModifyDTime; the column holds a
                    // time of day, so the end date takes in that whole day.
                    pWhere += "AND A.ModifyDTime >= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + "' " + Environment.NewLine;
                }
                pColumn = "ModifyDTimeE";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // The helper's output is followed by one space and this time, so it has to be
                    // date-only text for the combined literal to parse. For a datetime column,
                    // .997 is the latest time the type can hold before midnight: it rounds to
                    // steps of about 3 ms, so .999 would round up into the next day.
                    pWhere += "AND A.ModifyDTime <= '" + WebDateFun.StrToDate(pSearchValue[pColumn], 0) + " 23:59:59.997' " + Environment.NewLine;
                }
                pColumn = "ModifyUser";
                if (pSearchValue.ContainsKey(pColumn) && !string.IsNullOrEmpty(pSearchValue[pColumn]))
                {
                    // ModifyUser is a substring match, so a short search value also finds longer
                    // user names that contain it.
                    pWhere += "AND A.ModifyUser LIKE '%" + SqlQuote(pSearchValue[pColumn]) + "%' " + Environment.NewLine;
                }
            }

            // Example: {plnPlanCode:'A', plnPrjYear:'x'} returns two lines, first 'AND
            // A.plnPlanCode LIKE '%A%' ' and then 'AND A.plnPrjYear = NULL '. The second clause
            // means the search matches nothing.
            return pWhere;
        }

        /// <summary>
        /// 依輸入的Key值查詢可以為DropDownList的資料組成Key、Value表單
        /// Key欄位使用Key1 + ":" + Key2
        /// Value欄位使用其他欄位拆成的SelectText
        /// </summary>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectDDLData(int pcodCodeVer)
        {
            // Builds the list items in SQL. value is 'codCodeVer:plnPlanCode', so 3 and 'P01' give
            // '3:P01', and text is plnPlanCode, a space, then plnProdNum. Under SQL Server's
            // default CONCAT_NULL_YIELDS_NULL, a NULL plnProdNum makes text NULL. The int key is
            // appended straight into the filter without quoting. The columns here are unqualified,
            // unlike the A.-prefixed search clauses.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + plnPlanCode AS value, plnPlanCode + ' ' + plnProdNum AS text",
                                 "AND codCodeVer=" + pcodCodeVer, null);
        }

        /// <summary>
        /// 依輸入的Key值查詢可以為DropDownList的資料組成Key、Value表單
        /// Key欄位使用Key1 + ":" + Key2
        /// Value欄位使用其他欄位拆成的SelectText
        /// </summary>
        /// <returns>回傳查詢到的表格資料</returns>
        public static DataTable SelectDDLData()
        {
            // Same value and text columns, but with no filter and no ORDER text, so every row in
            // the table becomes an item.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + plnPlanCode AS value, plnPlanCode + ' ' + plnProdNum AS text",
                                 null, null);
        }

        /// <summary>
        /// 依輸入的資料來新增至資料表
        /// </summary>
        /// <param name="pDt">要新增的資料，因可以無限多所以使用Table傳遞</param>
        /// <returns>回傳新增作業影響影響幾筆資料</returns>
        public static int InsertData(DataTable pDt)
        {
            // The scope uses TransactionScope's defaults. It joins the caller's ambient
            // transaction if one exists; otherwise it starts a new one with serializable isolation
            // and a one-minute timeout. Data-layer connections opened inside the scope can enlist
            // in it, which is what lets all rows commit or roll back together.
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    // A null table is not an error: the loop is skipped, the scope still completes
                    // and 0 is returned. An empty table behaves the same way.
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            // Each row's count is added to the total, so three rows that each
                            // report 1 give 3. A row that reports 0 adds nothing and does not stop
                            // the loop.
                            AffectCount += DB.Act.DAT.SQL.codPlanCodeDtl.InsertData(Dr, null);
                        }
                    }

                    // Complete is reached only after every row call has returned. If any row
                    // throws, the scope is disposed without completing, the transaction aborts,
                    // and rows already inserted in it are discarded. When the scope is joined to
                    // an outer one, this call only votes to commit and the outer scope decides.
                    Ts.Complete();
                }
                catch (Exception)
                {
                    // Rethrows with the original stack trace; the using block still disposes the
                    // scope on the way out.
                    throw;
                }

                // The return is inside the using block, so the count is read before disposal
                // commits. If the commit fails during dispose, the exception comes out of this
                // call even though AffectCount was already computed.
                return AffectCount;
            }
        }

        /// <summary>
        /// 依輸入的資料來新增至資料表
        /// </summary>
        /// <param name="pDr">要新增的資料</param>
        /// <returns>回傳新增作業影響影響幾筆資料</returns>
        public static int InsertData(DataRow pDr)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    // Single-row form: a null row is skipped and 0 is returned, with the scope
                    // still completed. Otherwise the count is whatever the data layer reports for
                    // that one row.
                    if (pDr != null)
                    {
                        AffectCount += DB.Act.DAT.SQL.codPlanCodeDtl.InsertData(pDr, null);
                    }

                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }

        /// <summary>
        /// 依輸入的Where條件來刪除資料
        /// </summary>
        /// <param name="pWHERE">過濾條件子句，並不含Where，因使用了參數化指令，所以輸入條件必須加上@符號，傳遞至SQL進成參數化條件</param>
        /// <param name="pParameters">要帶入參數化查詢的項目集合</param>
        /// <param name="pMoneyField">指定欄位名稱，程式會依Web.Config的小數方式自動做四捨五入</param>
        /// <returns>回傳刪除作業影響影響幾筆資料</returns>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    // Passes the clause, parameters and money-field list in the first three
                    // positions and leaves the key positions null, the reverse of the key-based
                    // DeleteData overloads.
                    AffectCount = DB.Act.DAT.SQL.codPlanCodeDtl.DeleteData(pWHERE, pParameters, pMoneyField, null, null, null);
                    // Completing only after the delete returns means a failure inside the data
                    // layer leaves the scope uncompleted, so nothing deleted in this scope is
                    // kept.
                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }

        /// <summary>
        /// 依輸入的Key值來刪除該筆資料
        /// </summary>
        /// <param name="codCodeVer">Key值</param>
        /// <returns>回傳刪除作業影響影響幾筆資料</returns>
        public static int DeleteData(int pcodCodeVer, string pplnPlanCode)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    // Key-based delete: the clause arguments are null and both key parts go in
                    // positions four and five, so the data layer builds the condition from the
                    // keys.
                    AffectCount = DB.Act.DAT.SQL.codPlanCodeDtl.DeleteData(null, null, null, pcodCodeVer, pplnPlanCode, null);
                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }

        /// <summary>
        /// 依輸入的Key值來刪除該筆資料
        /// </summary>
        /// <param name="codCodeVer">依項次連續組立的Key值</param>
        /// <returns>回傳刪除作業影響影響幾筆資料</returns>
        public static int DeleteData(int pcodCodeVer)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    // Passes only codCodeVer and a null plan code. The data layer decides how many
                    // rows that removes, and the number is returned.
                    AffectCount = DB.Act.DAT.SQL.codPlanCodeDtl.DeleteData(null, null, null, pcodCodeVer, null, null);
                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }

        /// <summary>
        /// 依輸入的條件來修改資料
        /// </summary>
        /// <param name="pSET">要修改的欄位項目，因使用了參數化指令，所以輸入條件必須加上@符號，傳遞至SQL進成參數化條件</param>
        /// <param name="pWHERE">過濾條件子句，並不含Where，因使用了參數化指令，所以輸入條件必須加上@符號，傳遞至SQL進成參數化條件</param>
        /// <param name="pParameters">要帶入參數化查詢的項目集合</param>
        /// <param name="pMoneyField">指定欄位名稱，程式會依Web.Config的小數方式自動做四捨五入</param>
        /// <returns>回傳修改作業影響影響幾筆資料</returns>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    // pSET and pWHERE go in the first two positions, followed by the parameters
                    // and money-field list. The last two arguments stay null; the row-based
                    // overloads put a DataRow in the fifth.
                    AffectCount = DB.Act.DAT.SQL.codPlanCodeDtl.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null, null);
                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }

        /// <summary>
        /// 攬依輸入的Table內容修改，以Parameters方式
        /// </summary>
        /// <param name="pDt">更改的內容</param>
        /// <returns>回傳修改作業影響影響幾筆資料</returns>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            // Each row goes in the fifth argument with all clause arguments null,
                            // so the data layer works from the row alone, and the per-row counts
                            // are added together.
                            AffectCount += DB.Act.DAT.SQL.codPlanCodeDtl.UpdateData(null, null, null, null, Dr, null);
                        }
                    }

                    // As in InsertData, the scope completes only after every row has been updated.
                    // One failing row rolls back the updates already made in this scope, and a
                    // null or empty table returns 0.
                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }

        /// <summary>
        /// 依輸入的Data Row內容修改，以Parameters方式
        /// </summary>
        /// <param name="pDr">更改的內容</param>
        /// <returns>回傳修改作業影響影響幾筆資料</returns>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope Ts = new TransactionScope())
            {
                int AffectCount = 0;

                try
                {
                    if (pDr != null)
                    {
                        // Single-row update: a null row skips the call, and the scope still
                        // completes with a count of 0.
                        AffectCount += DB.Act.DAT.SQL.codPlanCodeDtl.UpdateData(null, null, null, null, pDr, null);
                    }
                    Ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return AffectCount;
            }
        }
    }
}
