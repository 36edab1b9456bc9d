/*
 * Wraps the data layer's same-named SQL class with static select, paged-select, search, insert,
 * update and delete methods for rows keyed by acmYear, acpTaxiNo and acpTaxiDNo, plus an "Ext"
 * family of selects and deletes keyed by acmYear and acmNo. Reads are passed straight through,
 * with null in each of the data layer's positional arguments that an overload does not supply. The
 * search methods turn a field-name-to-value dictionary into a string of "AND ..." clauses in
 * GetSearchFilterSQL, escaping text with GetSqlText and normalising numbers with GetSqlNumber, and
 * hand that string on as the WHERE fragment. Each write runs inside a TransactionScope that is
 * completed only after its data-layer calls return, so an exception skips Complete and the ambient
 * transaction rolls back when the scope is disposed. The class holds no fields, so no state
 * carries over between calls.
 */
using System;
using System.Collections.Generic;
using System.Transactions;
using System.Data;
using System.Globalization;
using DB.Act.DAT.SQL;

namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// Stateless static facade. It has the same name as DB.Act.DAT.SQL.actTaxi, so every data-layer
    /// call is written fully qualified, and an unqualified actTaxi inside this class refers to this
    /// class itself.
    /// </summary>
    public class actTaxi
    {
        /// <summary>
        /// 取得符合條件的資料表
        /// </summary>
        /// <param name="pSELECT">SQL語法中的欄位選擇</param>
        /// <param name="pWHERE">SQL語法中的 WHERE 子句條件式</param>
        /// <param name="pORDER">SQL語法中的 ORDER BY 子句</param>
        /// <returns></returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Shared path for SelectEmptyData and the search methods: the free-form select, where
            // and order pieces go in the first three slots, and the four key slots are null.
            return DB.Act.DAT.SQL.actTaxi.SelectData(pSELECT, pWHERE, pORDER, null, null, null, null);
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值取得符合條件的資料表
        /// </summary>
        /// <param name="pacmYear">年度</param>
        /// <param name="pacpTaxiNo">可控管項目流水號</param>
        /// <param name="pacpTaxiDNo">流水號</param>
        /// <returns></returns>
        public static DataTable SelectData(Int32 pacmYear, Int32 pacpTaxiNo, Int32 pacpTaxiDNo)
        {
            // Full-key lookup. Year, taxi number and detail number fill the key slots, and the
            // free-form select, where and order slots are left null.
            return DB.Act.DAT.SQL.actTaxi.SelectData(null, null, null, pacmYear, pacpTaxiNo, pacpTaxiDNo, null);
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值取得符合條件的資料表
        /// </summary>
        /// <param name="pacmYear">年度</param>
        /// <param name="pacpTaxiNo">可控管項目流水號</param>
        /// <returns></returns>
        public static DataTable SelectData(Int32 pacmYear, Int32 pacpTaxiNo)
        {
            // Same as the full-key lookup, except that null is passed in the detail-number slot.
            return DB.Act.DAT.SQL.actTaxi.SelectData(null, null, null, pacmYear, pacpTaxiNo, null, null);
        }

        public static DataTable SelectData(Int32 pacmYear)
        {
            // Only the year slot is filled. The taxi and detail number slots are null.
            return DB.Act.DAT.SQL.actTaxi.SelectData(null, null, null, pacmYear, null, null, null);
        }

        public static DataTable SelectData()
        {
            // Every slot is null, so no select list, filter, order or key is supplied to the data
            // layer.
            return DB.Act.DAT.SQL.actTaxi.SelectData(null, null, null, null, null, null, null);
        }

        public static DataTable SelectEmptyData()
        {
            // "AND 1=2" can never be true, so the query returns the real column structure with
            // zero rows. Callers use this to get a blank table shaped like the stored one.
            return actTaxi.SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 取得沒有任何一筆列資料僅有資料行結構的資料表，其資料行結構皆為字串形態
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable lxDt = actTaxi.SelectEmptyData();
            // DataColumn.DataType can only be changed while the column holds no data. That
            // condition holds here because SelectEmptyData returns no rows. The result is a table
            // of the same shape with every column typed as string.
            foreach (DataColumn lxDc in lxDt.Columns) { lxDc.DataType = typeof(System.String); }
            return lxDt;
        }

        /// <summary>
        /// 依指定的分頁資訊切割為適合的分頁資料表
        /// </summary>
        /// <param name="pSELECT">select 後的欄位字串</param>
        /// <param name="pWHERE">查詢條件段</param>
        /// <param name="pORDER">資料排序之 order by 子句</param>
        /// <param name="pPageIndex">第幾分頁</param>
        /// <param name="pPageSize">每分頁幾筆資料</param>
        /// <returns></returns>
        public static DataTable SelectPageDataByAuto(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // The version number comes from MyLibrary.DataBaseExt. Only the exact value 8 takes
            // the temp-table path. Every other value, including 9, 10 and any unexpected number,
            // takes the row-number path.
            Int32 lxSqlServerVersion = MyLibrary.DataBaseExt.GetSqlServerVersion();
            if (lxSqlServerVersion == 8)
            {   //SQL Server 2000 版
                return SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
            else
            {   //SQL Server 2005(version=9), 2008(version=10) 版
                return SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize);
            }
        }

        /// <summary>
        /// 依指定的分頁資訊切割為適合的分頁資料表
        /// </summary>
        /// <param name="pSELECT">select 後的欄位字串</param>
        /// <param name="pWHERE">查詢條件段</param>
        /// <param name="pORDER">資料排序之 order by 子句</param>
        /// <param name="pPageIndex">第幾分頁</param>
        /// <param name="pPageSize">每分頁幾筆資料</param>
        /// <returns></returns>
        public static DataTable SelectPageDataByTempTable(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Passes the five paging arguments through unchanged and adds null for the data
            // layer's final parameter.
            return DB.Act.DAT.SQL.actTaxi.SelectPageDataByTempTable(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        /// <summary>
        /// 依指定的分頁資訊切割為適合的分頁資料表
        /// </summary>
        /// <param name="pSELECT">select 後的欄位字串</param>
        /// <param name="pWHERE">查詢條件段</param>
        /// <param name="pORDER">資料排序之 order by 子句</param>
        /// <param name="pPageIndex">第幾分頁</param>
        /// <param name="pPageSize">每分頁幾筆資料</param>
        /// <returns></returns>
        public static DataTable SelectPageDataByRowNumber(string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize)
        {
            // Same argument pattern as the temp-table variant: the five paging values are passed
            // through and a trailing null is added.
            return DB.Act.DAT.SQL.actTaxi.SelectPageDataByRowNumber(pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null);
        }

        /// <summary>
        /// 依指定的查詢條件取得符合條件的資料表
        /// </summary>
        /// <param name="pSearchValue">查詢條件集合(Dictionary物件)，其中 Key 為欄位名稱, Value 為欲作查詢的值</param>
        /// <param name="pORDER">SQL語法中的 ORDER BY 子句</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue, string pORDER)
        {
            // The dictionary is first turned into a WHERE fragment. A null or empty dictionary
            // produces the empty string, so the call then goes out with no extra filter.
            return actTaxi.SelectAnyData(null, GetSearchFilterSQL(pSearchValue), pORDER);
        }

        /// <summary>
        /// 依指定的查詢條件取得符合條件的資料表
        /// </summary>
        /// <param name="pSearchValue">查詢條件集合(Dictionary物件)，其中 Key 為欄位名稱, Value 為欲作查詢的值</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // In the default order only acpTaxiDNo carries DESC. Rows therefore sort by year
            // ascending, then taxi number ascending, then detail number descending. For example,
            // (1,1,3), (1,1,2), (1,2,1).
            return actTaxi.SelectDataWithSearch(pSearchValue, "A.acmYear, A.acpTaxiNo, A.acpTaxiDNo DESC");
        }

        /// <summary>
        /// 依指定的查詢條件取得符合條件的資料表
        /// </summary>
        /// <param name="pSearchValue">查詢條件集合(Dictionary物件)，其中 Key 為欄位名稱, Value 為欲作查詢的值</param>
        /// <param name="pORDER">SQL語法中的 ORDER BY 子句</param>
        /// <param name="pPageIndex">第幾分頁</param>
        /// <param name="pPageSize">每分頁幾筆資料</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize)
        {
            // The filter is built exactly as in the unpaged search. Paging then goes through
            // SelectPageDataByAuto, so the server version decides which paging method runs.
            return actTaxi.SelectPageDataByAuto(null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize);
        }

        /// <summary>
        /// 依指定的查詢條件取得符合條件的資料表
        /// </summary>
        /// <param name="pSearchValue">查詢條件集合(Dictionary物件)，其中 Key 為欄位名稱, Value 為欲作查詢的值</param>
        /// <param name="pPageIndex">第幾分頁</param>
        /// <param name="pPageSize">每分頁幾筆資料</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearchByPage(Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize)
        {
            // Uses the same default ordering as the unpaged overload, so paged and unpaged
            // searches with the same dictionary list rows in the same sequence.
            return actTaxi.SelectDataWithSearchByPage(pSearchValue, "A.acmYear, A.acpTaxiNo, A.acpTaxiDNo DESC", pPageIndex, pPageSize);
        }

        /// <summary>
        /// 將交由「GridView」控制項進行第一層次 [資料查詢] 作業時, 使用 [ Like ] 語法之查詢條件有輸入字串值時的組合語法字串
        /// </summary>
        /// <param name="pSearchValue">查詢條件集合(Dictionary物件)，其中 Key 為欄位名稱, Value 為欲作查詢的值</param>
        /// <returns></returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // One clause is appended for each recognised key. Each clause starts with "AND " and
            // ends with a space plus Environment.NewLine, so clauses join cleanly in any order.
            // Keys not checked below are ignored, and a key whose value is null or empty adds
            // nothing.
            string lxSearchFilterSQL = "";
            string lxFieldName = "";
            // For example, {"acmYear":"12","CaseNo":"A'1"} yields "AND A.acmYear = 12 " + newline
            // + "AND A.CaseNo LIKE '%A''1%' " + newline. A null or empty dictionary yields the
            // empty string.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                //◇切換訂單年度
                lxFieldName = "acmYear";
                // acmYear takes priority over default_Year. The fallback key is read only when
                // acmYear is absent or empty, so at most one year clause is ever emitted.
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的訂單年度
                    // Numeric keys go through GetSqlNumber. A non-numeric value such as "x"
                    // produces "A.acmYear = NULL", which under ANSI null comparison matches no
                    // rows but keeps the statement valid SQL.
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }
                else
                {   //[預設]使用系統偏好設定的表頭起始[訂單年度]
                    // The fallback clause also targets A.acmYear even though the dictionary key
                    // differs. default_Year is simply a second source for the same column.
                    lxFieldName = "default_Year";
                    if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                    {
                        lxSearchFilterSQL += "AND A.acmYear = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                    }
                }

                //◇切換表單編號
                lxFieldName = "acpTaxiNo";
                // This key, and acpTaxiDNo, acmNo, acpPayYear, acpPayNo and acpPayNoPrv below, all
                // follow one exact-equality pattern, with the dictionary key reused as the column
                // name after "A.".
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的表單編號
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }
                //◇切換明細項次編號
                lxFieldName = "acpTaxiDNo";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的明細項次編號
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }
                //◇切換 可控管項目流水號
                lxFieldName = "acmNo";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 可控管項目流水號
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }
                //◇切換 撥款/還款年度
                lxFieldName = "acpPayYear";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 撥款/還款年度
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }
                //◇切換 撥款/還款編號
                lxFieldName = "acpPayNo";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 撥款/還款編號
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }
                //◇切換 預支/核銷編號
                lxFieldName = "acpPayNoPrv";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 預支/核銷編號
                    lxSearchFilterSQL += "AND A." + lxFieldName + " = " + GetSqlNumber(pSearchValue[lxFieldName]) + " " + Environment.NewLine;
                }

                //◇切換案件編號
                lxFieldName = "CaseNo";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 案件編號  
                    // Text keys become contains-matches: GetSqlText doubles any single quote, then
                    // the value is wrapped in % on both sides. Characters such as % and _ inside
                    // the value keep their LIKE wildcard meaning.
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 表單類別
                lxFieldName = "formtype";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 表單類別 
                    // ISNULL maps a null formtype to '0'. Searching for "0" therefore returns rows
                    // whose formtype is '0' or null, while any other value matches only rows that
                    // store exactly that value.
                    lxSearchFilterSQL += "AND ISNULL(A." + lxFieldName + ", '0') = '" + GetSqlText(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }

                //◇切換 申請日期
                lxFieldName = "ApplydateS";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 申請日期beg  
                    // Date pairs: the key ending in S adds an inclusive lower bound and the key
                    // ending in E adds an inclusive upper bound on the same column. Either bound
                    // can be given alone. The StrToDate result is embedded as a quoted literal.
                    lxSearchFilterSQL += "AND A.Applydate" + " >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }
                lxFieldName = "ApplydateE";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 申請日期end
                    // ApplydateE maps to the same Applydate column as ApplydateS. The suffix only
                    // selects the comparison operator, not a different column.
                    lxSearchFilterSQL += "AND A.Applydate" + " <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }

                //◇切換 職員職號
                lxFieldName = "sPersonalNo";
                // sPersonalNo, empName, empDepCode, empDepName and sGrade are all partial matches.
                // For example, "12" on sPersonalNo also matches a stored "0123".
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 職員職號  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 專案負責人姓名
                lxFieldName = "empName";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 專案負責人姓名  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 科目部門代號
                lxFieldName = "empDepCode";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 科目部門代號  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 科目部門名稱
                lxFieldName = "empDepName";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 科目部門名稱  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 專案負責人職等
                lxFieldName = "sGrade";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 專案負責人職等  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }

                //◇切換 卡號
                lxFieldName = "applyextension";
                // applyextension uses the same contains-match pattern, so a fragment of the stored
                // value is enough to match.
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 卡號  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }

                //◇切換 分行代號
                lxFieldName = "sBranch";
                // sBranch and nseqno below are also contains-matches, not equality, even though
                // they hold codes.
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 分行代號  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 計畫編號
                lxFieldName = "nseqno";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 計畫編號  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }

                //◇切換 計畫起始日期
                lxFieldName = "subapplydateS";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 計畫時程beg  
                    // The subapplydate range has the same shape as Applydate: an S lower bound and
                    // an E upper bound, both inclusive and each optional.
                    lxSearchFilterSQL += "AND A.subapplydate" + " >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }
                lxFieldName = "subapplydateE";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 計畫時程end
                    lxSearchFilterSQL += "AND A.subapplydate" + " <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }

                //◇切換 起迄地點
                lxFieldName = "destinationS";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 起點  
                    // Here destinationS and destinationE are themselves column names, each matched
                    // on its own with LIKE. This differs from the date pairs, where the S and E
                    // keys form a range over one column.
                    lxSearchFilterSQL += "AND A.destinationS" + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                lxFieldName = "destinationE";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 迄點
                    lxSearchFilterSQL += "AND A.destinationE" + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }

                //◇切換 事由
                lxFieldName = "sReason";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 事由  
                    // sReason and Payway below are contains-matches on the column named by the
                    // key.
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 付款方式
                lxFieldName = "Payway";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 付款方式  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }

                //◇切換 撥款金額(元)
                lxFieldName = "amount";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 撥款金額(元)  
                    // amount and totamount are matched with LIKE too. A search for "5" matches any
                    // value whose text contains a 5, such as 15 or 500, not only 5.
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }
                //◇切換 合計金額*
                lxFieldName = "totamount";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 合計金額*  
                    lxSearchFilterSQL += "AND A." + lxFieldName + " LIKE '%" + GetSqlText(pSearchValue[lxFieldName]) + "%' " + Environment.NewLine;
                }

                //◇切換 起始日期
                lxFieldName = "fdateS";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 起始日期beg  
                    // The fdate range is the last filter. Its lower and upper bounds are
                    // independent and both inclusive.
                    lxSearchFilterSQL += "AND A.fdate" + " >= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }
                lxFieldName = "fdateE";
                if (pSearchValue.ContainsKey(lxFieldName) && !string.IsNullOrEmpty(pSearchValue[lxFieldName]))
                {   //◇帶入所查詢的 起始日期end
                    lxSearchFilterSQL += "AND A.fdate" + " <= '" + ToolsFun.WebDateFun.StrToDate(pSearchValue[lxFieldName]) + "' " + Environment.NewLine;
                }
            }

            // Returned whether or not any clause was added. An empty result leaves the caller's
            // query unfiltered by this method.
            return lxSearchFilterSQL;
        }

        /// <summary>
        /// 將字串值中的單引號跳脫後傳回，供組合 SQL 字串常值使用
        /// </summary>
        /// <param name="pValue">欲作查詢的值</param>
        /// <returns></returns>
        private static string GetSqlText(string pValue)
        {
            // Doubling quotes keeps the value inside its SQL string literal: it's becomes it''s.
            // Every caller checks IsNullOrEmpty first, so pValue reaches here non-null and
            // non-empty.
            return pValue.Replace("'", "''");
        }

        /// <summary>
        /// 將數值字串轉為 SQL 數值常值，無法轉換者傳回 NULL
        /// </summary>
        /// <param name="pValue">欲作查詢的值</param>
        /// <returns></returns>
        private static string GetSqlNumber(string pValue)
        {
            decimal lxValue;
            // NumberStyles.Number with the invariant culture accepts surrounding whitespace, a
            // leading or trailing sign, comma group separators and a dot decimal point. For
            // example, " 1,234.50 " becomes "1234.50", because decimal keeps the scale. Currency
            // symbols, exponents, culture-specific separators and values outside decimal's range
            // all fail to parse.
            if (decimal.TryParse(pValue, NumberStyles.Number, CultureInfo.InvariantCulture, out lxValue))
            {
                return lxValue.ToString(CultureInfo.InvariantCulture);
            }
            // Any parse failure returns the bare word NULL, so the generated clause stays
            // syntactically valid whatever text was entered.
            return "NULL";
        }

        /// <summary>
        /// 將執行 [Insert] SQL 陳述式之後所影響到的資料筆數
        /// </summary>
        /// <param name="pDt">表單 - 資料表</param>
        /// <returns></returns>
        public static int InsertData(DataTable pDt)
        {
            // All row inserts share one scope. If any row's insert throws, Complete is skipped,
            // and disposal rolls back the work that earlier rows enlisted in the transaction.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                // The result is the sum of the data layer's per-row return values. A null table
                // returns 0 after completing an empty scope.
                Int32 lxEffectedCount = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow lxDr in pDt.Rows)
                        {   //依查詢出來的資料列建構各類必要的資料碼
                            // Rows are inserted in the DataTable's row order, each with null as
                            // the data layer's second argument.
                            lxEffectedCount += DB.Act.DAT.SQL.actTaxi.InsertData(lxDr, null);
                        }
                    }

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                // Reached only after Complete, so disposal at the closing brace commits. On any
                // exception control never gets here, and the rethrow leaves the scope uncompleted.
                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 將執行 [Insert] SQL 陳述式之後所影響到的資料筆數
        /// </summary>
        /// <param name="pDr">表單 - 資料列</param>
        /// <returns></returns>
        public static int InsertData(DataRow pDr)
        {
            // Single-row form of the same pattern. A null row is skipped, the empty scope is
            // completed and 0 is returned.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;

                try
                {
                    if (pDr != null)
                    {           //依查詢出來的資料列建構各類必要的資料碼
                        lxEffectedCount += DB.Act.DAT.SQL.actTaxi.InsertData(pDr, null);
                    }

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定的 Where 條件值刪除符合條件的記錄並傳回所影響到的資料筆數
        /// </summary>
        /// <param name="pWHERE">Where 條件值</param>
        /// <param name="pParameters">儲存程序的參數設定集合(Dictionary物件)，其中 Key 為參數名稱, Value 為參數值</param>
        /// <param name="pMoneyField">SQL語法中的 [欲進行格式化者] 欄位名稱之集合字串陣列值</param>      
        /// <returns></returns>
        private static Int32 DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // When called from DeleteDataByActKey, an outer scope already exists. With the default
            // Required option this scope joins that transaction, so its Complete only votes and
            // the outer scope's Complete decides whether anything commits.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    // The fragment, its parameters and the money-field list occupy the first three
                    // slots. The remaining four, which the key-based DeleteData overloads fill
                    // with year and numbers, are null here.
                    lxEffectedCount = DB.Act.DAT.SQL.actTaxi.
                        DeleteData(pWHERE, pParameters, pMoneyField, null, null, null, null);

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值刪除資料並傳回所影響到的資料筆數
        /// </summary>
        /// <returns>所影響到的資料筆數</returns>
        public static Int32 DeleteData(Int32 pacmYear, Int32 pacpTaxiNo, Int32 pacpTaxiDNo)
        {
            // Full-key delete: the key slots carry year, taxi number and detail number, and the
            // free-form fragment slots are null.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    lxEffectedCount = DB.Act.DAT.SQL.actTaxi.
                        DeleteData(null, null, null, pacmYear, pacpTaxiNo, pacpTaxiDNo, null);

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值刪除資料並傳回所影響到的資料筆數
        /// </summary>
        /// <returns>所影響到的資料筆數</returns>
        public static Int32 DeleteData(Int32 pacmYear, Int32 pacpTaxiNo)
        {
            // Two-part key delete. The detail-number slot is passed as null.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    lxEffectedCount = DB.Act.DAT.SQL.actTaxi.
                        DeleteData(null, null, null, pacmYear, pacpTaxiNo, null, null);

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值刪除資料並傳回所影響到的資料筆數
        /// </summary>
        /// <returns>所影響到的資料筆數</returns>
        public static Int32 DeleteData(Int32 pacmYear)
        {
            // Year-only delete. However many rows the data layer removes, they are all handled
            // within this single scope.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    lxEffectedCount = DB.Act.DAT.SQL.actTaxi.
                        DeleteData(null, null, null, pacmYear, null, null, null);

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定的 Set 及 Where 條件值修改符合條件的記錄並傳回所影響到的資料筆數
        /// </summary>
        /// <param name="pSET">Set 條件值</param>
        /// <param name="pWHERE">Where 條件值</param>
        /// <param name="pParameters">存取資料的參數設定集合(Dictionary物件)，其中 Key 為參數名稱, Value 為參數值</param>
        /// <param name="pMoneyField">SQL語法中的 [欲進行格式化者] 欄位名稱之集合字串陣列值</param>      
        /// <returns></returns>
        private static Int32 UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            // Forwards a free-form SET and WHERE with their parameters. The last two slots, the
            // first of which UpdateData(DataRow) fills with the row, are null here.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    lxEffectedCount = DB.Act.DAT.SQL.actTaxi.
                        UpdateData(pSET, pWHERE, pParameters, pMoneyField, null, null);

                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 將資料表結構內所有已經被修改過的資料列全部回存至資料庫中
        /// </summary>
        /// <param name="pDt">欲回存至資料庫的資料表</param>
        /// <returns>所影響到的資料筆數</returns>
        public static Int32 UpdateData(DataTable pDt)
        {
            // Every row in pDt.Rows is passed, whatever its RowState, because this method does no
            // filtering of its own. One failing row leaves the scope uncompleted and rolls back
            // the whole batch.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow lxDr in pDt.Rows)
                        {
                            // The row goes in the fifth slot with the SET, WHERE, parameter and
                            // money-field slots null, so the update is described entirely by the
                            // row.
                            lxEffectedCount += DB.Act.DAT.SQL.actTaxi.
                                UpdateData(null, null, null, null, lxDr, null);
                        }
                    }

                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定之資料列的內容修改資料庫並傳回所影響到的資料筆數
        /// </summary>
        /// <param name="pDr">含有欲更新之資料的資料列</param>
        /// <returns>所影響到的資料筆數</returns>
        public static Int32 UpdateData(DataRow pDr)
        {
            // Single-row counterpart. A null row returns 0 after completing an empty scope.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    if (pDr != null)
                    {
                        lxEffectedCount += DB.Act.DAT.SQL.actTaxi.
                            UpdateData(null, null, null, null, pDr, null);
                    }
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// 依指定的年度及可控管項目流水號取得外部資料連結中符合條件的資料表
        /// </summary>
        /// <param name="pacmYear">年度</param>
        /// <param name="pacmNo">可控管項目流水號</param>
        /// <returns></returns>
        public static DataTable SelectExtDataByActKey(Int32 pacmYear, Int32 pacmNo)
        {
            // The two ints are concatenated straight into the fragment, giving " AND acmYear=12"
            // newline " AND acmNo=3" newline. These column names are unqualified, unlike the
            // A.-prefixed search clauses.
            return actTaxi.SelectExtAnyData(null,
                " AND acmYear=" + pacmYear +
                Environment.NewLine + " AND acmNo=" + pacmNo + Environment.NewLine, null);
        }

        /// <summary>
        /// 取得符合條件的資料表
        /// </summary>
        /// <param name="pSELECT">SQL語法中的欄位選擇</param>
        /// <param name="pWHERE">SQL語法中的 WHERE 子句條件式</param>
        /// <param name="pORDER">SQL語法中的 ORDER BY 子句</param>
        /// <returns></returns>
        private static DataTable SelectExtAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Ext read path, with the same shape as SelectAnyData. It calls SelectExtData, whose
            // six parameters end with three key slots.
            return DB.Act.DAT.SQL.actTaxi.SelectExtData(pSELECT, pWHERE, pORDER, null, null, null);
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值取得符合條件的資料表
        /// </summary>
        /// <param name="pacmYear">年度</param>
        /// <param name="pacpTaxiNo">可控管項目流水號</param>
        /// <param name="pacpTaxiDNo">流水號</param>
        /// <returns></returns>
        public static DataTable SelectExtData(Int32 pacmYear, Int32 pacpTaxiNo, Int32 pacpTaxiDNo)
        {
            // Full key in the three trailing slots, with the free-form slots null.
            return DB.Act.DAT.SQL.actTaxi.SelectExtData(null, null, null, pacmYear, pacpTaxiNo, pacpTaxiDNo);
        }

        /// <summary>
        /// 依指定的主索引鍵欄位值取得符合條件的資料表
        /// </summary>
        /// <param name="pacmYear">年度</param>
        /// <param name="pacpTaxiNo">可控管項目流水號</param>
        /// <returns></returns>
        public static DataTable SelectExtData(Int32 pacmYear, Int32 pacpTaxiNo)
        {
            // Year and taxi number. The detail-number slot is null.
            return DB.Act.DAT.SQL.actTaxi.SelectExtData(null, null, null, pacmYear, pacpTaxiNo, null);
        }

        public static DataTable SelectExtData(Int32 pacmYear)
        {
            // Year only. The other two key slots are null.
            return DB.Act.DAT.SQL.actTaxi.SelectExtData(null, null, null, pacmYear, null, null);
        }

        public static DataTable SelectExtData()
        {
            // All six slots are null.
            return DB.Act.DAT.SQL.actTaxi.SelectExtData(null, null, null, null, null, null);
        }

        public static DataTable SelectExtEmptyData()
        {
            // Applies the same always-false filter as SelectEmptyData to the Ext query, returning
            // its column structure with no rows.
            return actTaxi.SelectExtAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 取得澤外部資料連結沒有任何一筆列資料僅有資料行結構的資料表，其資料行結構皆為字串形態
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectExtEmptyDataByStringType()
        {
            DataTable lxDt = actTaxi.SelectExtEmptyData();
            // As in SelectEmptyDataByStringType, retyping each column is allowed because the table
            // holds no rows.
            foreach (DataColumn lxDc in lxDt.Columns) { lxDc.DataType = typeof(System.String); }
            return lxDt;
        }

        /// <summary>
        /// 依指定的年度及可控管項目流水號刪除資料並傳回所影響到的資料筆數
        /// </summary>
        /// <returns>所影響到的資料筆數</returns>
        public static Int32 DeleteDataByActKey(Int32 pacmYear, Int32 pacmNo)
        {
            // This outer scope wraps DeleteAnyData's own scope. Both join one transaction, and the
            // delete commits only when this outer Complete runs.
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    // The dictionary keys match the @acmYear and @acmNo names used in the
                    // fragment, written without the @ sign.
                    Dictionary<string, object> lxParameters = new Dictionary<string, object>();
                    lxParameters.Add("acmYear", pacmYear);
                    lxParameters.Add("acmNo", pacmNo);
                    // Both values are non-nullable Int32, so "@x IS NULL" is never true for calls
                    // from here, and each condition reduces to plain equality. For example, year
                    // 12 and acmNo 3 restrict the delete to rows having both. This fragment uses
                    // A.-qualified columns.
                    lxEffectedCount = actTaxi.DeleteAnyData(@"
   AND (A.acmYear = @acmYear OR @acmYear IS NULL)
   AND (A.acmNo = @acmNo OR @acmNo IS NULL)
", lxParameters, null);

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }

        /// <summary>
        /// Year-only variant. The fragment constrains A.acmYear alone, so acmNo is not limited at
        /// all.
        /// </summary>
        public static Int32 DeleteDataByActKey(Int32 pacmYear)
        {
            using (TransactionScope lxTrsCpe = new TransactionScope())
            {
                Int32 lxEffectedCount = 0;
                try
                {
                    Dictionary<string, object> lxParameters = new Dictionary<string, object>();
                    lxParameters.Add("acmYear", pacmYear);
                    // Unlike the two-key overload, this fragment has no IS NULL alternative, only
                    // the equality test on the year.
                    lxEffectedCount = actTaxi.DeleteAnyData(@"
   AND A.acmYear = @acmYear
", lxParameters, null);

                    //解除TransactionScope類別所宣告的 try區段程式碼進行異常的交易可回復性
                    // 等同於執行 Transaction.Current.Complete();
                    lxTrsCpe.Complete();
                }
                catch (Exception) { throw; }

                return lxEffectedCount;
            }
        }
    }
}
