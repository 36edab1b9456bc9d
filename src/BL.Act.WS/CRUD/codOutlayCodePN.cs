/*
 * Static wrappers over the SQL data-access class of the same name, for rows keyed by an integer
 * code version and a code string. Reads pass select-list, filter and order text, or key values,
 * straight to the SQL layer's SelectData. Search methods first turn a dictionary of form values
 * into a string of AND clauses. Inserts, updates and deletes each run inside one TransactionScope,
 * so the rows of a single call commit together or not at all. No state is kept between calls, and
 * every member is static.
 */
#pragma warning disable 1591

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using MyLibrary;
using DB.Act.DAT.SQL;
using System.Transactions;
using ToolsFun;
using codOutlayCodePNSQL = DB.Act.DAT.SQL.codOutlayCodePN;

namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// Holds no fields, so callers use the static methods directly. The codOutlayCodePNSQL alias is
    /// required because this class has the same name as the data-access class it calls.
    /// </summary>
    public class codOutlayCodePN
    {

        /// <summary>
        /// Generic read behind the empty-table, search and drop-down methods. The three strings
        /// fill the first three SelectData slots, and the three key and trailing slots go as null,
        /// so pWHERE is the only filter this wrapper supplies.
        /// </summary>
        private static DataTable SelectAnyData(
            string pSELECT, string pWHERE, string pORDER
        )
        {
            return codOutlayCodePNSQL.SelectData(
                pSELECT, pWHERE, pORDER, null, null, null
            );
        }

        #region SELECT
        /// <summary>
        /// codOutlayCodePN 備抵威: SELECT 一筆資料
        /// </summary>
        public static DataTable SelectData(
            int pcodCodeVer, string poulOutlayCode
        )
        {
            // Key values take the fourth and fifth SelectData slots, the same positions DeleteData
            // uses. The select, filter and order slots stay null, and the sixth slot is null in
            // every SelectData call in this class.
            return codOutlayCodePNSQL.SelectData(
                null, null, null, pcodCodeVer, poulOutlayCode, null
            );
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: SELECT 一筆資料
        /// </summary>
        public static DataTable SelectData(
            int pcodCodeVer
        )
        {
            // Sends only the version and leaves the code slot null, unlike the two-key overload.
            return codOutlayCodePNSQL.SelectData(
                null, null, null, pcodCodeVer, null, null
            );
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: SELECT 全部資料
        /// </summary>
        public static DataTable SelectData()
        {
            // All six slots are null, so no filter text, order or key value is supplied.
            return codOutlayCodePNSQL.SelectData(
                null, null, null, null, null, null
            );
        }
        #endregion

        #region SelectEmptyData - 傳回空白的 DataTable
        /// <summary>
        /// codOutlayCodePN 備抵威: 傳回空白的 DataTable
        /// </summary>
        public static DataTable SelectEmptyData()
        {
            // 1=2 is a condition that no row meets, so the result has the query's columns and no
            // rows. Like every filter string in this class it starts with AND, so it is written to
            // follow a condition the SQL layer already has.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 傳回空白的 DataTable: 將欄位定義全部變成 String 型態
        /// </summary>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Starting from the empty table matters. ADO.NET refuses to change DataColumn.DataType
            // once a column holds data, so the loop below only works because no rows were loaded.
            DataTable dt = SelectEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                // After this, a numeric or date column accepts any string, such as an unparsed
                // form value, without a type conversion.
                dc.DataType = typeof(string);
            }

            return dt;
        }
        #endregion

        #region SelectPageData
        /// <summary>
        /// codOutlayCodePN 備抵威: 選擇使用 TempTable配合Condition或 RowNumber分頁 方式
        /// </summary>
        public static DataTable SelectPageDataByAuto(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Only the value 8 takes the temp-table path. Any other value, including a newer
            // version, uses row-number paging.
            int iVersion = DataBaseExt.GetSqlServerVersion();
            if (iVersion == 8)      // SQLServer 2000
            {
                return codOutlayCodePN.SelectPageDataByTempTable(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize
                );
            }
            else
            {
                return codOutlayCodePN.SelectPageDataByRowNumber(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize
                );
            }
        }

        /// <summary>
        /// Passes straight through to the SQL layer with a null trailing argument. It is public, so
        /// a caller can force this path whatever the server version is.
        /// </summary>
        public static DataTable SelectPageDataByTempTable(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            return codOutlayCodePNSQL.SelectPageDataByTempTable(
                pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null
            );
        }

        /// <summary>
        /// Pass-through for row-number paging. The trailing argument is null, as in the temp-table
        /// variant.
        /// </summary>
        public static DataTable SelectPageDataByRowNumber(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            return codOutlayCodePNSQL.SelectPageDataByRowNumber(
                pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null
            );
        }
        #endregion

        #region SelectDataWithSearch
        /// <summary>
        /// codOutlayCodePN 備抵威: 取得搜尋 Filter 條件，回傳找到的結果
        /// </summary>
        public static DataTable SelectDataWithSearch(
            Dictionary<string, string> pSearchValue, string pORDER
        )
        {
            // With a null or empty dictionary the filter is an empty string, so no search clause
            // is added and only pORDER shapes the result.
            return SelectAnyData(
                null, GetSearchFilterSQL(pSearchValue), pORDER
            );
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 取得搜尋 Filter 條件，回傳找到的結果
        /// </summary>
        public static DataTable SelectDataWithSearch(
            Dictionary<string, string> pSearchValue
        )
        {
            // Default order sorts codCodeVer ascending and oulOutlayCode descending, because DESC
            // binds only to the column just before it.
            return SelectDataWithSearch(
                pSearchValue, "A.codCodeVer, A.oulOutlayCode DESC"
            );
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 取得搜尋 Filter 條件，回傳找到的結果: 傳回Page資料
        /// </summary>
        public static DataTable SelectDataWithSearchByPage(
            Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Builds exactly the same filter text as the unpaged search. pSELECT is null, so the
            // paging query chooses its own column list.
            return SelectPageDataByAuto(
                null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize
            );
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 取得搜尋 Filter 條件，回傳找到的結果: 傳回Page資料
        /// </summary>
        public static DataTable SelectDataWithSearchByPage(
            Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize
        )
        {
            // Uses the same default order as the unpaged search, so pages are cut from the listing
            // in that order.
            return SelectDataWithSearchByPage(
                pSearchValue, "A.codCodeVer, A.oulOutlayCode DESC", pPageIndex, pPageSize
            );
        }

        /// <summary>
        /// 字串條件值: 單引號轉成兩個單引號
        /// </summary>
        private static string SqlStr(string pValue)
        {
            // Doubling each single quote turns it's into it''s, so the value stays inside its
            // quoted SQL literal. A null input returns null, which C# string concatenation renders
            // as empty text.
            return (pValue == null) ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 數值條件值: 非數字時傳回 NULL
        /// </summary>
        private static string SqlNum(string pValue)
        {
            long lValue;
            // long.TryParse rewrites valid text: " 42" becomes 42 and "-7" stays -7. Text that
            // does not parse, such as "4a" or "1.5", becomes the unquoted keyword NULL, and an
            // equality test against NULL is not true for any row under standard SQL null
            // comparison. A bad number therefore gives no matches rather than an error.
            return long.TryParse(pValue, out lValue) ? lValue.ToString() : "NULL";
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 取得搜尋 Filter 條件
        /// </summary>
        private static string GetSearchFilterSQL(
            Dictionary<string, string> pSearchValue
        )
        {
            // Collects clauses that each begin with AND and end with a newline. A null or empty
            // dictionary returns the empty string.
            string strWhere = "";
            string strKey = "";

            // Inside, every key is also skipped when its value is null or empty, so blank form
            // fields never constrain the query.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // 代碼年度
                strKey = "codCodeVer";
                // codCodeVer and default_Year both filter the same column. codCodeVer wins when
                // both are filled, so at most one version clause is ever added.
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.codCodeVer = " + SqlNum(pSearchValue[strKey]) + " " + Environment.NewLine;
                }
                // 預設年度 (有可能在同一個網頁出現不同型態的Control ID)
                else
                {
                    strKey = "default_Year";
                    if ( pSearchValue.ContainsKey(strKey) &&
                         ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                    {
                        strWhere += "AND A.codCodeVer = " + SqlNum(pSearchValue[strKey]) + " " + Environment.NewLine;
                    }
                }

                // 用途代碼
                strKey = "oulOutlayCode";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // Text fields match as substrings. For example, oulOutlayCode = 5'1 gives AND
                    // A.oulOutlayCode LIKE '%5''1%'. Percent or underscore characters in the value
                    // are passed on unchanged and keep their LIKE meaning.
                    strWhere += "AND A.oulOutlayCode LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 用途名稱
                strKey = "oulOutlayName";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulOutlayName LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 層級
                strKey = "oulLevel";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // Numeric columns use exact equality through SqlNum. For example, oulLevel =
                    // "3" gives AND A.oulLevel = 3.
                    strWhere += "AND A.oulLevel = " + SqlNum(pSearchValue[strKey]) + " " + Environment.NewLine;
                }

                // 末層級
                strKey = "oulLevelEnd";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulLevelEnd = " + SqlNum(pSearchValue[strKey]) + " " + Environment.NewLine;
                }

                // 科目別
                strKey = "oulAccKind";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // ISNULL turns a missing value into '0', so a search for "0" also returns rows
                    // where oulAccKind is NULL. The oulCodeFinal, oulCheckNo, oulStopFlag and
                    // oulAbateKind clauses below follow the same rule.
                    strWhere += "AND ISNULL(A.oulAccKind, '0') = '" + SqlStr(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 性質代碼
                strKey = "oulCodeKind";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulCodeKind LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 啟用末層
                strKey = "oulCodeFinal";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND ISNULL(A.oulCodeFinal, '0') = '" + SqlStr(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 對應公務(會計)科目
                strKey = "oulMapMainCode";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulMapMainCode LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 對應預算科目
                strKey = "oulMapPlanCode";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulMapPlanCode LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 對應工作計畫
                strKey = "oulMapWorkCode";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulMapWorkCode LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 核章級數
                strKey = "oulCheckNo";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND ISNULL(A.oulCheckNo, '0') = '" + SqlStr(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 別名代號
                strKey = "oulAliasNo";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulAliasNo LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 別名名稱
                strKey = "oulAliasName";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulAliasName LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 建立日期(起)
                strKey = "oulCreateDateS";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // The start date is inclusive. The value is converted by WebDateFun.StrToDate
                    // before it is quoted, and giving only one of the two bounds leaves the range
                    // open on the other side.
                    strWhere += "AND A.oulCreateDate >= '" + WebDateFun.StrToDate(pSearchValue[strKey], 0) + "' " + Environment.NewLine;
                }

                // 建立日期(迄)
                strKey = "oulCreateDateE";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // The end bound is also inclusive, so together with oulCreateDateS it forms a
                    // closed range. If the end is earlier than the start, the two clauses match
                    // nothing.
                    strWhere += "AND A.oulCreateDate <= '" + WebDateFun.StrToDate(pSearchValue[strKey], 0) + "' " + Environment.NewLine;
                }

                // 停用註記
                strKey = "oulStopFlag";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND ISNULL(A.oulStopFlag, '0') = '" + SqlStr(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 停用日期(起)
                strKey = "oulStopDateS";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // Stop dates follow the same inclusive start and end pattern as the creation
                    // dates. A row with a NULL oulStopDate fails both comparisons.
                    strWhere += "AND A.oulStopDate >= '" + WebDateFun.StrToDate(pSearchValue[strKey], 0) + "' " + Environment.NewLine;
                }

                // 停用日期(迄)
                strKey = "oulStopDateE";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.oulStopDate <= '" + WebDateFun.StrToDate(pSearchValue[strKey], 0) + "' " + Environment.NewLine;
                }

                // 子節點層數
                strKey = "oulChildCnt";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // oulChildCnt is compared exactly and has no range form.
                    strWhere += "AND A.oulChildCnt = " + SqlNum(pSearchValue[strKey]) + " " + Environment.NewLine;
                }

                // 廢止類別
                strKey = "oulAbateKind";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND ISNULL(A.oulAbateKind, '0') = '" + SqlStr(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 經費分類
                strKey = "oulCategory";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // Category is the last key checked, and it is also a substring match.
                    strWhere += "AND A.oulCategory LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

            } // End check pSearchValue

            // Keys not named above have no effect, so extra dictionary entries are ignored.
            return strWhere;
        }
        #endregion

        #region SelectDDLData
        /// <summary>
        /// codOutlayCodePN 備抵威: SELECT 資料, 只提供 Value 及 Text 兩個欄位，供 DropDownList 控制項使用
        /// </summary>
        public static DataTable SelectDDLData(
            int pcodCodeVer
        )
        {
            // value joins version and code with a colon, and text joins code and name with a
            // space. For example, version 105, code A1 and name Fuel give '105:A1' and 'A1 Fuel'.
            // The int version is concatenated unquoted, and these columns carry no A alias, unlike
            // the search filter.
            return SelectAnyData(
                "CAST(codCodeVer AS NVARCHAR) + ':' + oulOutlayCode AS value, " +
                "oulOutlayCode + ' ' + oulOutlayName AS text",
                "AND codCodeVer=" + pcodCodeVer,
                null
            );
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: SELECT 資料, 只提供 Value 及 Text 兩個欄位，供 DropDownList 控制項使用
        /// </summary>
        public static DataTable SelectDDLData()
        {
            // Returns the same two columns across every version, with no filter or order text.
            return SelectAnyData(
                "CAST(codCodeVer AS NVARCHAR) + ':' + oulOutlayCode AS value, " +
                "oulOutlayCode + ' ' + oulOutlayName AS text",
                null,
                null
            );
        }
        #endregion

        #region InsertData
        /// <summary>
        /// codOutlayCodePN 備抵威: 新增
        /// </summary>
        public static int InsertData(
            DataTable pDt
        )
        {
            // One ambient transaction covers all rows, and the result is the sum of the counts the
            // SQL layer reports per row. A null table, or one with no rows, returns 0 and still
            // completes the scope.
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow drRow in pDt.Rows)
                        {
                            // If any row throws, Complete is skipped, and disposing the scope
                            // rolls back the rows inserted earlier in this call.
                            iReturn += codOutlayCodePNSQL.InsertData(drRow, null);
                        }
                    }

                    txScope.Complete();
                }
                catch (Exception)
                {
                    // A bare throw keeps the original stack trace. The using block still disposes
                    // the scope without Complete.
                    throw;
                }

                // The scope is disposed after this value is computed, and because Complete was
                // called, the transaction commits.
                return iReturn;
            }
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 新增
        /// </summary>
        public static int InsertData(
            DataRow pDr
        )
        {
            // Same transaction pattern for a single row. A null row inserts nothing, commits an
            // empty scope and returns 0.
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    if (pDr != null)
                    {
                        iReturn += codOutlayCodePNSQL.InsertData(pDr, null);
                    }

                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }//End Using
        }
        #endregion

        #region DeleteData
        /// <summary>
        /// Passes a filter, a parameter dictionary and a field list in the first three DeleteData
        /// slots and leaves the key and trailing slots null, all inside one TransactionScope.
        /// </summary>
        private static int DeleteAnyData(
            string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    iReturn = codOutlayCodePNSQL.DeleteData(
                        pWHERE,
                        pParameters,
                        pMoneyField,
                        null,
                        null,
                        null
                    );

                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 刪除 表Key值決定
        /// </summary>
        public static int DeleteData(
            int pcodCodeVer, string poulOutlayCode
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    // The key values go in the fourth and fifth slots and the filter slots stay
                    // null. The result is the delete count reported by the SQL layer, and it is
                    // committed only if the call returns normally.
                    iReturn = codOutlayCodePNSQL.DeleteData(
                        null, 
                        null, 
                        null, 
                        pcodCodeVer, 
                        poulOutlayCode, 
                        null
                    );

                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 刪除 表Key值決定
        /// </summary>
        public static int DeleteData(
            int pcodCodeVer
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    // Only the version slot is set and the code slot is null. Which rows are
                    // removed then depends on how the SQL layer treats the missing code.
                    iReturn = codOutlayCodePNSQL.DeleteData(
                        null, 
                        null, 
                        null, 
                        pcodCodeVer, 
                        null, 
                        null
                    );

                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }
        }
        #endregion

        #region UpdateData
        /// <summary>
        /// Sends SET text, filter, parameters and field list straight through within one
        /// transaction. The fifth slot, used for a row by the public overloads, stays null.
        /// </summary>
        private static int UpdateAnyData(
            string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    iReturn = codOutlayCodePNSQL.UpdateData(
                        pSET,
                        pWHERE,
                        pParameters,
                        pMoneyField,
                        null,
                        null
                    );

                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 修改
        /// </summary>
        public static int UpdateData(
            DataTable pDt
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow drRow in pDt.Rows)
                        {
                            // The row goes in the fifth slot and the first four are null, so the
                            // row is the only data supplied to each update.
                            iReturn += codOutlayCodePNSQL.UpdateData(
                                null,
                                null,
                                null,
                                null,
                                drRow,
                                null
                            );
                        }
                    }

                    // This is reached only when every row updated without throwing. An empty table
                    // commits with a count of 0.
                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }
        }

        /// <summary>
        /// codOutlayCodePN 備抵威: 修改
        /// </summary>
        public static int UpdateData(
            DataRow pDr
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    if (pDr != null)
                    {
                        // Starting from 0 and adding once means the result equals this single
                        // call's count. A null row returns 0.
                        iReturn += codOutlayCodePNSQL.UpdateData(
                            null,
                            null,
                            null,
                            null,
                            pDr,
                            null
                        );
                    }

                    txScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return iReturn;
            }
        }
        #endregion

    }
}
