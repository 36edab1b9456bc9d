/*
 * Business-layer wrapper over DB.Act.DAT.SQL.codPlanCode for plan-code records, which are keyed by
 * a code year (codCodeVer) and a plan code (plnPlanCode). Plain reads pass their arguments
 * straight to the data layer. Search reads first turn a dictionary of user filter values into a
 * chain of "AND ..." SQL fragments, then either query directly or page through a method picked by
 * SQL Server version. Inserts, updates and deletes run inside a TransactionScope, so a multi-row
 * call commits only if every row succeeds. GetLevelConcatName loads the level chain of one plan
 * code and joins the names of the chosen levels into a single string.
 */
using DB.Act.DAT.SQL;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Transactions;
using ToolsFun;

namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// Holds no state: every member is static, and the class only adds filtering, transaction
    /// scoping and name joining on top of the data layer.
    /// </summary>
    public class codPlanCode
    {
        #region SelectData
        /// <summary>
        /// Generic query path that the search, empty-schema and dropdown methods share; null
        /// arguments are handed to the data layer unchanged.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Act.DAT.SQL.codPlanCode.SelectData(pSELECT, pWHERE, pORDER);
        }

        /// <summary>
        /// SELECT WHERE ORDER
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        /// <param name="pplnPlanCode">計畫代號</param>
        public static DataTable SelectData(
            int pcodCodeVer
            , string pplnPlanCode)
        {
            // The three leading nulls leave the SELECT list, WHERE and ORDER BY to the data layer,
            // so the result is narrowed only by the year and code keys.
            return DB.Act.DAT.SQL.codPlanCode.SelectData(null
                , null
                , null
                , pcodCodeVer
                , pplnPlanCode);
        }

        /// <summary>
        /// SELECT WHERE
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        public static DataTable SelectData(
            int pcodCodeVer)
        {
            // Same as the two-key overload but filtered by year only, so it can return every plan
            // code of that year.
            return DB.Act.DAT.SQL.codPlanCode.SelectData(null
                , null
                , null
                , pcodCodeVer);
        }

        /// <summary>
        /// SELECT ALL
        /// </summary>
        public static DataTable SelectData()
        {
            // With all three clause arguments null, no key filter is passed at all.
            return DB.Act.DAT.SQL.codPlanCode.SelectData(null
                , null
                , null);
        }

        /// <summary>
        /// SELECT EMPTY DATA
        /// </summary>
        public static DataTable SelectEmptyData()
        {
            // "AND 1=2" is never true, so the query returns zero rows but still carries the full
            // column schema; callers use it as a blank template table.
            return SelectAnyData(null
                , "AND 1=2"
                , null);
        }
        /// <summary>
        /// EMPTY DATA BY ALL DATATYPE STRING
        /// </summary>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Starts from the zero-row schema table above; ADO.NET lets a column's DataType change
            // only while the table holds no data, and this table has none.
            DataTable dt = SelectEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                // Every column becomes string, so the template can hold raw text such as unparsed
                // form input.
                dc.DataType = typeof(string);
            }
            return dt;
        }

        /// <summary>
        /// SELECT BY PAGING
        /// </summary>
        /// <param name="pSELECT">SELECT</param>
        /// <param name="pWHERE">WHERE</param>
        /// <param name="pORDER">ORDER BY</param>
        /// <param name="pPageIndex">指定當前為幾頁, 基底1</param>
        /// <param name="pPageSize">每頁最大幾筆資料量</param>
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Picks the paging strategy by server major version; both branches get identical
            // arguments and differ only in how the data layer slices the page.
            int serverVer = MyLibrary.DataBaseExt.GetSqlServerVersion();
            //SqlServer 2000 (版本數字為8)
            if (serverVer == 8)
            {
                // Major version 8 takes the temp-table approach, as the comment above marks that
                // release; any other number, including newer ones, goes to ROW_NUMBER paging.
                return SelectPageDataByTempTable(pSELECT
                    , pWHERE
                    , pORDER
                    , pPageIndex
                    , pPageSize);
            }
            //大於 SqlServer 2000 的版本
            else
            {
                return SelectPageDataByRowNumber(pSELECT
                    , pWHERE
                    , pORDER
                    , pPageIndex
                    , pPageSize);
            }
        }

        /// <summary>
        /// SELECT BY PAGING
        /// </summary>
        /// <param name="pSELECT">SELECT</param>
        /// <param name="pWHERE">WHERE</param>
        /// <param name="pORDER">ORDER BY</param>
        /// <param name="pPageIndex">指定當前為幾頁, 基底1</param>
        /// <param name="pPageSize">每頁最大幾筆資料量</param>
        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Pure pass-through; page numbering is 1-based per the parameter docs.
            return DB.Act.DAT.SQL.codPlanCode.SelectPageDataByTempTable(pSELECT
                , pWHERE
                , pORDER
                , pPageIndex
                , pPageSize);
        }
        /// <summary>
        /// SELECT BY PAGING
        /// </summary>
        /// <param name="pSELECT">SELECT</param>
        /// <param name="pWHERE">WHERE</param>
        /// <param name="pORDER">ORDER BY</param>
        /// <param name="pPageIndex">指定當前為幾頁, 基底1</param>
        /// <param name="pPageSize">每頁最大幾筆資料量</param>
        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Pure pass-through to the ROW_NUMBER-based paging query.
            return DB.Act.DAT.SQL.codPlanCode.SelectPageDataByRowNumber(pSELECT
                , pWHERE
                , pORDER
                , pPageIndex
                , pPageSize);
        }

        /// <summary>
        /// SELECT BY SEARCH
        /// </summary>
        /// <param name="pSearchValue">關鍵字</param>
        /// <param name="pORDER">ORDER BY</param>
        public static DataTable SelectDataWithSearch(
            Dictionary<string, string> pSearchValue
            , string pORDER)
        {
            // The generated filter is used as the WHERE text, so an empty or null dictionary
            // yields an empty filter and an unfiltered query.
            return SelectAnyData(null
                , GetSearchFilterSQL(pSearchValue)
                , pORDER);
        }

        /// <summary>
        /// SELECT BY SEARCH
        /// </summary>
        /// <param name="pSearchValue">關鍵字</param>
        public static DataTable SelectDataWithSearch(
            Dictionary<string, string> pSearchValue)
        {
            // Default order sorts year ascending and, within a year, plan code descending, since
            // DESC binds only to the last column.
            return SelectDataWithSearch(pSearchValue
                , "A.codCodeVer, A.plnPlanCode DESC");
        }

        /// <summary>
        /// SELECT BY SEARCH AND PAGING
        /// </summary>
        /// <param name="pSearchValue">關鍵字</param>
        /// <param name="pORDER">ORDER BY</param>
        /// <param name="pPageIndex">指定當前為幾頁, 基底1</param>
        /// <param name="pPageSize">每頁最大幾筆資料量</param>
        public static DataTable SelectDataWithSearchByPage(
            Dictionary<string, string> pSearchValue
            , string pORDER
            , int pPageIndex
            , int pPageSize)
        {
            // The SELECT list is null, so the paging method's default column list applies; the
            // version check decides which paging query runs.
            return SelectPageDataByAuto(null
                , GetSearchFilterSQL(pSearchValue)
                , pORDER
                , pPageIndex
                , pPageSize);
        }

        /// <summary>
        /// SELECT BY SEARCH AND PAGING
        /// </summary>
        /// <param name="pSearchValue">關鍵字</param>
        /// <param name="pPageIndex">指定當前為幾頁, 基底1</param>
        /// <param name="pPageSize">每頁最大幾筆資料量</param>
        public static DataTable SelectDataWithSearchByPage(
            Dictionary<string, string> pSearchValue
            , int pPageIndex
            , int pPageSize)
        {
            // Uses the same default ordering as the non-paged search so both list plan codes
            // alike.
            return SelectDataWithSearchByPage(pSearchValue
                , "A.codCodeVer, A.plnPlanCode DESC"
                , pPageIndex
                , pPageSize);
        }

        /// <summary>
        /// 字串值跳脫單引號
        /// </summary>
        /// <param name="pValue">字串值</param>
        private static string SqlText(string pValue)
        {
            // Doubles each single quote so the value stays inside a quoted SQL literal; e.g.
            // O'Neil becomes O''Neil. Callers check for null or empty before calling.
            return pValue.Replace("'", "''");
        }

        /// <summary>
        /// 數值字串驗證, 非數值時回傳 NULL
        /// </summary>
        /// <param name="pValue">數值字串</param>
        private static string SqlNumber(string pValue)
        {
            // Holds the parsed value; unused when parsing fails.
            decimal num;
            // Parses with invariant culture and NumberStyles.Number (sign, decimal point,
            // thousands separators, surrounding spaces allowed) and writes the number back in
            // invariant form, e.g. " 1,234.50 " becomes 1234.50; non-numeric text yields the SQL
            // keyword NULL, so the raw text never reaches the query.
            return decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out num)
                ? num.ToString(CultureInfo.InvariantCulture)
                : "NULL";
        }

        /// <summary>
        /// 依關鍵字取得SQL篩選組合
        /// </summary>
        /// <param name="pSearchValue">關鍵字</param>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Accumulates fragments; each starts with "AND " and ends with a newline so any subset
            // of filters can be joined in any combination and appended to the data layer's WHERE.
            string pWHERE = "";

            // Reused for every filter; each block sets it before looking it up.
            string key = "";
            // A null or empty dictionary skips every block and returns "", meaning no extra
            // filter.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // 計畫代號年度
                key = "codCodeVer";
                // A missing key and an empty value are treated the same: the filter is simply not
                // added. This holds for every block below.
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Exact numeric match; a non-numeric year becomes "= NULL", which under
                    // standard SQL null comparison matches no rows.
                    pWHERE += "AND A.codCodeVer = " + SqlNumber(pSearchValue[key]) + " " + Environment.NewLine;
                }
                else
                {
                    // 預設年度(開啟子作業時個別傳入)
                    key = "default_Year";
                    // default_Year is consulted only when codCodeVer gave no usable value, so an
                    // explicit year always wins over the default.
                    if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                    {
                        // Produces the same clause as the explicit year, so at most one year
                        // condition is ever added.
                        pWHERE += "AND A.codCodeVer = " + SqlNumber(pSearchValue[key]) + " " + Environment.NewLine;
                    }
                }

                // 計畫代號
                key = "plnPlanCode";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Substring match: the value is wrapped in % on both sides; quotes are
                    // escaped, but % and _ typed by the user still act as LIKE wildcards.
                    pWHERE += "AND A.plnPlanCode LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 計畫名稱
                key = "plnPlanName";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnPlanName LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // IVC分級
                key = "plnLevel";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Numeric columns use SqlNumber and an unquoted exact comparison rather than
                    // LIKE.
                    pWHERE += "AND A.plnLevel = " + SqlNumber(pSearchValue[key]) + " " + Environment.NewLine;
                }

                // 綜整分級
                key = "plnLevelEnd";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Same exact-number rule as the IVC level filter above.
                    pWHERE += "AND A.plnLevelEnd = " + SqlNumber(pSearchValue[key]) + " " + Environment.NewLine;
                }

                // 計畫編定時間(起)
                key = "plnCreateDateS";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // The date text is converted by the StrToDate extension with argument 0 and
                    // then quoted as a literal; the lower bound is inclusive.
                    pWHERE += "AND A.plnCreateDate >= '" + pSearchValue[key].StrToDate(0) + "' " + Environment.NewLine;
                }
                // 計畫編定時間(迄)
                key = "plnCreateDateE";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Inclusive upper bound; combined with the start filter it forms a closed
                    // range on plnCreateDate.
                    pWHERE += "AND A.plnCreateDate <= '" + pSearchValue[key].StrToDate(0) + "' " + Environment.NewLine;
                }

                // 停辦否
                key = "plnStopFlag";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // ISNULL maps a NULL flag to '0', so searching for '0' also returns rows whose
                    // flag was never set.
                    pWHERE += "AND ISNULL(A.plnStopFlag, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 中止時間(起)
                key = "plnStopDateS";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Inclusive lower bound on the stop date, converted the same way as the
                    // creation date.
                    pWHERE += "AND A.plnStopDate >= '" + pSearchValue[key].StrToDate(0) + "' " + Environment.NewLine;
                }
                // 中止時間(迄)
                key = "plnStopDateE";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Inclusive upper bound; rows with a NULL stop date fail either comparison and
                    // drop out whenever a stop-date filter is given.
                    pWHERE += "AND A.plnStopDate <= '" + pSearchValue[key].StrToDate(0) + "' " + Environment.NewLine;
                }

                // 報表簡稱計畫代號 
                key = "plnAliasNo";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Each alias column has its own key and LIKE clause, so the alias numbers are
                    // searched independently, not as one combined field.
                    pWHERE += "AND A.plnAliasNo LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 報表簡稱計畫代號1
                key = "plnAliasNo1";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnAliasNo1 LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 報表簡稱計畫代號2
                key = "plnAliasNo2";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnAliasNo2 LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 報表簡稱計畫代號3
                key = "plnAliasNo3";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnAliasNo3 LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 報表簡稱計畫名稱 
                key = "plnAliasName";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnAliasName LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 所屬對方
                key = "plnCodeSide";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Code-like columns use exact equality with a NULL-as-'0' default, unlike the
                    // free-text columns, which use LIKE.
                    pWHERE += "AND ISNULL(A.plnCodeSide, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 大類別
                key = "plnAccKind";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND ISNULL(A.plnAccKind, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 會科代號
                key = "plnCodeKind";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Account code is matched as a substring, not exactly.
                    pWHERE += "AND A.plnCodeKind LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 代號類別
                key = "plnCodeType";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND ISNULL(A.plnCodeType, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 最終標記
                key = "plnCodeFinal";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND ISNULL(A.plnCodeFinal, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 查核編號
                key = "plnCheckNo";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND ISNULL(A.plnCheckNo, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 減免性質
                key = "plnAbatedKind";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND ISNULL(A.plnAbatedKind, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 補助性質
                key = "plnAbateKind";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND ISNULL(A.plnAbateKind, '0') = '" + SqlText(pSearchValue[key]) + "' " + Environment.NewLine;
                }

                // 子計畫數
                key = "plnChildCnt";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Exact numeric match on the child count; non-numeric input again becomes "=
                    // NULL".
                    pWHERE += "AND A.plnChildCnt = " + SqlNumber(pSearchValue[key]) + " " + Environment.NewLine;
                }

                // 經費類型
                key = "plnCategory";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnCategory LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 編定單位
                key = "plnCreateDpt";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnCreateDpt LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 預算編列說明
                key = "plnExpeMemo";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnExpeMemo LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 計畫內容說明
                key = "plnPlanMemo";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    pWHERE += "AND A.plnPlanMemo LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

                // 最後修改人員
                key = "plnWorker";
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Last filter; keys in the dictionary that none of these blocks name are
                    // ignored.
                    pWHERE += "AND A.plnWorker LIKE '%" + SqlText(pSearchValue[key]) + "%' " + Environment.NewLine;
                }

            }
            // Returned as is; the caller passes it on as the WHERE argument.
            return pWHERE;
        }

        /// <summary>
        /// SELECT DDL DATA
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        public static DataTable SelectDDLData(int pcodCodeVer)
        {
            // Builds dropdown pairs: value joins year and code with a colon, text joins code and
            // name with a space; e.g. year 7 with code A01 named Admin gives value "7:A01" and
            // text "A01 Admin". The int year is joined straight into the WHERE text.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + plnPlanCode AS value, plnPlanCode + ' ' + plnPlanName AS text"
                , "AND codCodeVer=" + pcodCodeVer
                , null);
        }

        /// <summary>
        /// SELECT DDL DATA
        /// </summary>
        public static DataTable SelectDDLData()
        {
            // Same pairs over all years; the colon in value lets a caller split year and code back
            // apart.
            return SelectAnyData("CAST(codCodeVer AS NVARCHAR) + ':' + plnPlanCode AS value, plnPlanCode + ' ' + plnPlanName AS text"
                , null
                , null);
        }
        #endregion

        #region InsertData
        /// <summary>
        /// 計畫代號
        /// </summary>
        /// <param name="pDt">DataTable</param>
        public static int InsertData(
            DataTable pDt)
        {
            // One scope spans all rows, so a failure on any row leaves Complete uncalled and
            // disposing the scope rolls back rows already inserted.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                // Running total of the counts the data layer returns, summed over rows.
                int outi = 0;
                try
                {
                    // A null table inserts nothing and still completes, returning 0.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // Rows go one at a time in the table's row order.
                            outi += DB.Act.DAT.SQL.codPlanCode.InsertData(dr);
                        }
                    }
                    // Reached only after every row succeeded; this is what lets the scope commit
                    // on dispose.
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    // Rethrows the original exception without calling Complete, which lets the
                    // scope's dispose roll the work back.
                    throw;
                }
                return outi;
            }
        }
        /// <summary>
        /// 計畫代號
        /// </summary>
        /// <param name="pDr">DataRow</param>
        public static int InsertData(
            DataRow pDr)
        {
            // Used on its own, this scope commits the single insert; inside a caller's ambient
            // TransactionScope, the default Required option joins it instead.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    // A null row is skipped and the method returns 0 with the scope completed.
                    if (pDr != null)
                    {
                        outi += DB.Act.DAT.SQL.codPlanCode.InsertData(pDr);
                    }
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }
        #endregion

        #region DeleteData
        /// <summary>
        /// DELETE WHERE
        /// </summary>
        /// <param name="pWHERE">WHERE 字串</param>
        /// <param name="pParameters">pWHERE參數</param>
        /// <param name="pMoneyField">pWHERE金額欄位清單</param>
        private static int DeleteAnyData(string pWHERE
        , Dictionary<string, object> pParameters
        , string[] pMoneyField)
        {
            // Deletes by a caller-given WHERE string plus parameters; pMoneyField lists which of
            // those parameters are money values, as the data layer expects.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    // The data layer's return value is passed back unchanged as the count.
                    outi = DB.Act.DAT.SQL.codPlanCode.DeleteData(pWHERE, pParameters, pMoneyField);
                    // Completed only when the delete did not throw.
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }

        /// <summary>
        /// DELETE WHERE
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        /// <param name="pplnPlanCode">計畫代號</param>
        public static int DeleteData(
            int pcodCodeVer
            , string pplnPlanCode)
        {
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    // The three leading nulls leave WHERE, parameters and money fields to the data
                    // layer, so only the year and code keys limit the delete.
                    outi = DB.Act.DAT.SQL.codPlanCode.DeleteData(null
                        , null
                        , null
                        , pcodCodeVer
                        , pplnPlanCode);
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }

        /// <summary>
        /// DELETE WHERE
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        public static int DeleteData(
            int pcodCodeVer)
        {
            // Year-only delete, which can remove every plan code of that year in one statement
            // under the same transaction rules.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    // Nulls again defer the WHERE clause to the data layer, keyed by year alone.
                    outi = DB.Act.DAT.SQL.codPlanCode.DeleteData(null
                        , null
                        , null
                        , pcodCodeVer);
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }
        #endregion

        #region UpdateData
        /// <summary>
        /// UPDATE SET WHERE
        /// </summary>
        /// <param name="pSET">SET 字串</param>
        /// <param name="pWHERE">WHERE 字串</param>
        /// <param name="pParameters">pWHERE參數</param>
        /// <param name="pMoneyField">pWHERE金額欄位清單</param>
        private static int UpdateAnyData(string pSET
        , string pWHERE
        , Dictionary<string, object> pParameters
        , string[] pMoneyField)
        {
            // Like DeleteAnyData but with an explicit SET clause; the counts and money-field list
            // pass to the data layer unchanged.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    // Argument order is SET, WHERE, parameters, money fields, matching the
                    // data-layer signature.
                    outi = DB.Act.DAT.SQL.codPlanCode.UpdateData(pSET
                        , pWHERE
                        , pParameters
                        , pMoneyField);
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }

        /// <summary>
        /// 計畫代號
        /// </summary>
        /// <param name="pDt">DataTable</param>
        public static int UpdateData(
            DataTable pDt)
        {
            // As with InsertData(DataTable), every row is updated under one scope, so the batch
            // commits whole or not at all.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // With SET, WHERE, parameters and money fields all null, the data
                            // layer builds the update from the DataRow alone.
                            outi += DB.Act.DAT.SQL.codPlanCode.UpdateData(null
                                , null
                                , null
                                , null
                                , dr);
                        }
                    }
                    // Reached only once every row has been updated.
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }
        /// <summary>
        /// 計畫代號
        /// </summary>
        /// <param name="pDr">DataRow</param>
        public static int UpdateData(
            DataRow pDr)
        {
            // Single-row form of the update above; a null row is skipped and returns 0.
            using (TransactionScope escopeTran = new TransactionScope())
            {
                int outi = 0;
                try
                {
                    if (pDr != null)
                    {
                        // Same null arguments as the batch form, so both overloads issue the same
                        // row-driven update.
                        outi += DB.Act.DAT.SQL.codPlanCode.UpdateData(null
                            , null
                            , null
                            , null
                            , pDr);
                    }
                    escopeTran.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return outi;
            }
        }
        #endregion

        #region GetLevelConcatName
        /// <summary>
        /// Select ALL LEVEL BY Specified YEAR and Code
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        /// <param name="pplnPlanCode">計畫代號</param>
        public static DataTable SelectAllLevelData(
            int pcodCodeVer
            , string pplnPlanCode)
        {
            // Returns the rows of a plan code's level chain; GetLevelConcatName treats row index i
            // as level i + 1.
            return DB.Act.DAT.SQL.codPlanCode.SelectAllLevelData(null
                , null
                , null
                , pcodCodeVer
                , pplnPlanCode);
        }

        /// <summary>
        /// 僅取得指定階級的所有層級連接名稱字串(不含兄弟層級)
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        /// <param name="pplnPlanCode">計畫代號</param>
        /// <param name="pLevel">指定階級</param>
        /// <param name="pSeperator">分隔符號(預設為-)</param>
        /// <param name="codeFlag">是否顯示代號(預設為否)</param>
        public static string GetLevelConcatName(
                    int pcodCodeVer
                    , string pplnPlanCode
                    , List<int> pLevel
                    , string pSeperator
                    , string codeFlag = "0")
        {
            // Result starts empty and stays empty if no row qualifies.
            string plnConcatName = string.Empty;
            // A null or empty separator falls back to "-".
            pSeperator = !string.IsNullOrEmpty(pSeperator) ? pSeperator : "-";
            // Every selection below indexes into this table by row position.
            DataTable dButtomData = SelectAllLevelData(pcodCodeVer, pplnPlanCode);
            // -1 as the starting value means that with no level list every row index is above the
            // threshold.
            int InexMax = -1;

            if (pLevel != null)
            {
                // pLevel is itself a copy, so the caller's list stays as given. This second copy is
                // needed because the loop below writes into pLevel, and changing a List while a
                // foreach walks it would throw.
                pLevel = new List<int>(pLevel);
                // Snapshot of the levels in their original order, used only to drive the loop
                // below.
                List<int> levelCopy = (from x in pLevel.Take(pLevel.Count)
                                          select x).ToList<int>();
                // An empty list skips the remapping; it then sorts to empty, has no 99, and only
                // rows past index 98 qualify.
                if (pLevel.Count > 0)
                {
                    foreach (int i in levelCopy)
                    {
                        if (i < 0)
                        {
                            // Negative levels count back from the deepest row: with 5 rows, -1
                            // gives 5 + (-1) + 1 = 5 (last row) and -2 gives 4, while -7 gives -1
                            // and is clamped to 0, which matches no row. IndexOf finds the first
                            // entry still holding that negative value, so duplicates are each
                            // replaced in turn.
                            pLevel[pLevel.IndexOf(i)] = dButtomData.Rows.Count + i + 1 < 0 ? 0 : dButtomData.Rows.Count + i + 1;
                        }
                    }
                }

                // Sorting is needed so that the entry just before 99 is the largest listed level
                // below it.
                pLevel.Sort();

                // plnComputType (99為最後結算不往下算之意)
                var lastNumber99 = from xInt in pLevel
                                   where xInt == 99
                                   select xInt;
                // A 99 in the list means every level deeper than the last listed one is included
                // as well.
                if (lastNumber99.Count() > 0)
                {
                    // Position of the first 99 after sorting.
                    int lastInex99 = pLevel.IndexOf(lastNumber99.First());
                    // 如果大於1才有階階計算空間
                    if (pLevel.Count > 1)
                    {
                        // Threshold is the level just before 99; e.g. {1, 3, 99} gives InexMax 3,
                        // which drops to 2 below, so rows 0 and 2 qualify by list and row 3 onward
                        // qualifies by threshold.
                        InexMax = pLevel[lastInex99 - 1];
                    }
                    else
                    {
                        // A list holding only 99 sets 0, then -1 after the decrement, so every row
                        // is included.
                        InexMax = 0;
                    }
                }
                else
                {
                    // Without 99 the threshold sits at 98, so in practice only the listed levels
                    // are joined.
                    InexMax = 99;
                }
                // Turns a 1-based level into a 0-based row index for the comparison in the loop.
                InexMax -= 1;
            }

            // Walks rows from index 0 upward, so names appear in row order.
            for (int i = 0; i < dButtomData.Rows.Count; i++)
            {
                // 指定層級往上級做連接
                // 或指定階級陣列沒有此數字者(上層級不連接)
                if (pLevel == null || pLevel.Contains(i + 1) ||
                    i > InexMax)
                {
                    // codeFlag "1" puts the code before each name; any other value, including the
                    // default "0", joins names only. E.g. names A, B, C with "-" give "A-B-C".
                    if (codeFlag == "1")
                        plnConcatName += (!string.IsNullOrEmpty(plnConcatName) ? pSeperator : String.Empty)
                            + dButtomData.Rows[i]["plnPlanCode"].ToString() + " " + dButtomData.Rows[i]["plnPlanName"].ToString();
                    else
                        plnConcatName += (!string.IsNullOrEmpty(plnConcatName) ? pSeperator : String.Empty)
                            + dButtomData.Rows[i]["plnPlanName"].ToString();
                }
            }
            // Returns "" when no row qualified or the chain is empty.
            return plnConcatName;
        }
        /// <summary>
        /// 僅取得指定階級的所有層級連接名稱字串(不含兄弟層級)(不含代號)
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        /// <param name="pplnPlanCode">計畫代號</param>
        /// <param name="pLevel">指定階級</param>
        public static string GetLevelConcatName(
                    int pcodCodeVer
                    , string pplnPlanCode
                    , List<int> pLevel)
        {
            // Null separator resolves to "-" in the full overload; names are joined without codes.
            return GetLevelConcatName(
                    pcodCodeVer
                    , pplnPlanCode
                    , pLevel
                    , null
                    , "0");
        }
        /// <summary>
        /// 僅取得指定階級的所有層級連接名稱字串(不含兄弟層級)(不含代號且預設使用-分隔符號)
        /// </summary>
        /// <param name="pcodCodeVer">計畫代號年度</param>
        /// <param name="pplnPlanCode">計畫代號</param>
        public static string GetLevelConcatName(
                    int pcodCodeVer
                    , string pplnPlanCode)
        {
            // A null level list selects every row of the chain, so this returns the full path of
            // names joined by "-".
            return GetLevelConcatName(
                    pcodCodeVer
                    , pplnPlanCode
                    , null
                    , null
                    , "0");
        }
        #endregion
    }
}
