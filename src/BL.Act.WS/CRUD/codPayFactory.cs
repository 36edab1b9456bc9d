/*
 * Static wrappers over the SQL data-access class of the same name, for rows keyed by a single
 * integer cpfNo. They offer reads, paging, dictionary-driven search, drop-down lists, and
 * transactional insert, update and delete. A second family of Ext methods repeats the reads
 * against the SQL layer's Ext queries and reuses the same filter builder, so one search dictionary
 * works with either family. Filters are built as strings of AND clauses. Every member is static,
 * and no state is kept between calls.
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
using codPayFactorySQL = DB.Act.DAT.SQL.codPayFactory;

namespace BL.Act.WS.CRUD
{
    /// <summary>
    /// The codPayFactorySQL alias is required because this class has the same name as the
    /// data-access class it calls.
    /// </summary>
    public class codPayFactory
    {

        /// <summary>
        /// Generic read for the empty-table, search and drop-down methods. The key slot and the
        /// trailing slot go as null, so pWHERE is the only filter this wrapper supplies.
        /// </summary>
        private static DataTable SelectAnyData(
            string pSELECT, string pWHERE, string pORDER
        )
        {
            return codPayFactorySQL.SelectData(
                pSELECT, pWHERE, pORDER, null, null
            );
        }

        #region SELECT
        /// <summary>
        /// codPayFactory 廠商: SELECT 一筆資料
        /// </summary>
        public static DataTable SelectData(
            int pcpfNo
        )
        {
            // SelectData here takes five arguments: select, filter and order text, then the cpfNo
            // key, then a slot that this class always passes as null.
            return codPayFactorySQL.SelectData(
                null, null, null, pcpfNo, null
            );
        }

        /// <summary>
        /// codPayFactory 廠商: SELECT 全部資料
        /// </summary>
        public static DataTable SelectData()
        {
            // Every slot is null, so no filter text or key value is supplied.
            return codPayFactorySQL.SelectData(
                null, null, null, null, null
            );
        }
        #endregion

        #region SelectEmptyData - 傳回空白的 DataTable
        /// <summary>
        /// codPayFactory 廠商: 傳回空白的 DataTable
        /// </summary>
        public static DataTable SelectEmptyData()
        {
            // No row meets 1=2, so only the column layout comes back.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// codPayFactory 廠商: 傳回空白的 DataTable: 將欄位定義全部變成 String 型態
        /// </summary>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Retyping needs an empty table, because ADO.NET rejects a DataType change on a column
            // that already holds data.
            DataTable dt = SelectEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                dc.DataType = typeof(string);
            }

            return dt;
        }
        #endregion

        #region SelectPageData
        /// <summary>
        /// codPayFactory 廠商: 選擇使用 TempTable配合Condition或 RowNumber分頁 方式
        /// </summary>
        public static DataTable SelectPageDataByAuto(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Only the value 8 takes the temp-table path. Any other value uses row-number paging.
            int iVersion = DataBaseExt.GetSqlServerVersion();
            if (iVersion == 8)      // SQLServer 2000
            {
                return codPayFactory.SelectPageDataByTempTable(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize
                );
            }
            else
            {
                return codPayFactory.SelectPageDataByRowNumber(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize
                );
            }
        }

        public static DataTable SelectPageDataByTempTable(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Passes straight through with a null trailing argument. It is public, so a caller can
            // choose this path directly.
            return codPayFactorySQL.SelectPageDataByTempTable(
                pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null
            );
        }

        public static DataTable SelectPageDataByRowNumber(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Row-number pass-through, with the trailing argument null as in the temp-table
            // variant.
            return codPayFactorySQL.SelectPageDataByRowNumber(
                pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null
            );
        }
        #endregion

        #region SelectDataWithSearch
        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果
        /// </summary>
        public static DataTable SelectDataWithSearch(
            Dictionary<string, string> pSearchValue, string pORDER
        )
        {
            // With a null or empty dictionary the filter is an empty string, so no search clause
            // is added.
            return SelectAnyData(
                null, GetSearchFilterSQL(pSearchValue), pORDER
            );
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果
        /// </summary>
        public static DataTable SelectDataWithSearch(
            Dictionary<string, string> pSearchValue
        )
        {
            // Default order is cpfNo ascending.
            return SelectDataWithSearch(
                pSearchValue, "A.cpfNo"
            );
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果: 傳回Page資料
        /// </summary>
        public static DataTable SelectDataWithSearchByPage(
            Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Builds the same filter text as the unpaged search. The null pSELECT leaves the
            // column list to the paging query.
            return SelectPageDataByAuto(
                null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize
            );
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果: 傳回Page資料
        /// </summary>
        public static DataTable SelectDataWithSearchByPage(
            Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize
        )
        {
            return SelectDataWithSearchByPage(
                pSearchValue, "A.cpfNo", pPageIndex, pPageSize
            );
        }

        /// <summary>
        /// 字串條件值: 單引號轉成兩個單引號
        /// </summary>
        private static string SqlStr(string pValue)
        {
            // Doubles single quotes, so it's becomes it''s and stays inside its quoted literal. A
            // null input returns null, which concatenates as empty text.
            return (pValue == null) ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 數值條件值: 非數字時傳回 NULL
        /// </summary>
        private static string SqlNum(string pValue)
        {
            long lValue;
            // Text that does not parse as an integer, such as "12a" or "3.5", becomes the keyword
            // NULL. Valid text such as " 17" is parsed and written back as 17, so only digits and
            // a sign reach the query.
            return long.TryParse(pValue, out lValue) ? lValue.ToString() : "NULL";
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件
        /// </summary>
        private static string GetSearchFilterSQL(
            Dictionary<string, string> pSearchValue
        )
        {
            // Each present, non-empty key adds one clause that starts with AND and ends with a
            // newline. Clauses come out in the fixed order below, not in dictionary order.
            string strWhere = "";
            string strKey = "";

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                // 廠商代號
                strKey = "cpfNo";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // cpfNo uses numeric equality. "15" gives AND A.cpfNo = 15, while "x" gives
                    // AND A.cpfNo = NULL, which no row meets under standard null comparison.
                    strWhere += "AND A.cpfNo = " + SqlNum(pSearchValue[strKey]) + " " + Environment.NewLine;
                }

                // 統一編號
                strKey = "cpfCode";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // Codes match as substrings, so a search for 123 also finds codes that only
                    // contain 123.
                    strWhere += "AND A.cpfCode LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 廠商名稱
                strKey = "cpfName";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.cpfName LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 停用註記
                strKey = "cpfStopFlag";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // A NULL stop flag is read as '0', so a search for "0" includes those rows.
                    strWhere += "AND ISNULL(A.cpfStopFlag, '0') = '" + SqlStr(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 備註
                strKey = "cpfMemo";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.cpfMemo LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 說明
                strKey = "cpfDesc";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.cpfDesc LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 建立者
                strKey = "sysCreateUser";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.sysCreateUser LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 建立日期時間(起)
                strKey = "sysCreateDTimeS";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // The value passes through DateTimeExt.GetValidDateTimeString before it is
                    // quoted, and the start bound is inclusive.
                    strWhere += "AND A.sysCreateDTime >= '" + DateTimeExt.GetValidDateTimeString(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 建立日期時間(迄)
                strKey = "sysCreateDTimeE";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // The end bound is also inclusive, so together with the start it forms a
                    // closed interval. A start later than the end matches nothing.
                    strWhere += "AND A.sysCreateDTime <= '" + DateTimeExt.GetValidDateTimeString(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 異動者
                strKey = "sysModifyUser";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.sysModifyUser LIKE '%" + SqlStr(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                // 異動日期時間(起)
                strKey = "sysModifyDTimeS";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    // Modification times use the same inclusive start and end pattern as creation
                    // times.
                    strWhere += "AND A.sysModifyDTime >= '" + DateTimeExt.GetValidDateTimeString(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                // 異動日期時間(迄)
                strKey = "sysModifyDTimeE";
                if ( pSearchValue.ContainsKey(strKey) &&
                     ! string.IsNullOrEmpty(pSearchValue[strKey]) )
                {
                    strWhere += "AND A.sysModifyDTime <= '" + DateTimeExt.GetValidDateTimeString(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

            } // End check pSearchValue

            // Keys other than those tested above have no effect, and an empty result means no
            // search constraint at all.
            return strWhere;
        }
        #endregion

        #region SelectDDLData
        /// <summary>
        /// codPayFactory 廠商: SELECT 資料, 只提供 Value 及 Text 兩個欄位，供 DropDownList 控制項使用
        /// </summary>
        public static DataTable SelectDDLData(
            int pcpfNo
        )
        {
            // value is cpfNo as text and text is cpfCode. For example, cpfNo 15 with code A12
            // gives value '15' and text 'A12'. The int key is concatenated without quotes.
            return SelectAnyData(
                "CAST(cpfNo AS NVARCHAR) AS value, " +
                "cpfCode AS text",
                "AND cpfNo=" + pcpfNo,
                null
            );
        }

        /// <summary>
        /// codPayFactory 廠商: SELECT 資料, 只提供 Value 及 Text 兩個欄位，供 DropDownList 控制項使用
        /// </summary>
        public static DataTable SelectDDLData()
        {
            // Returns the same two columns for every row, with no filter or order text.
            return SelectAnyData(
                "CAST(cpfNo AS NVARCHAR) AS value, " +
                "cpfCode AS text",
                null,
                null
            );
        }
        #endregion

        #region InsertData
        /// <summary>
        /// codPayFactory 廠商: 新增
        /// </summary>
        public static int InsertData(
            DataTable pDt
        )
        {
            // All rows are inserted in one TransactionScope and their counts are summed. An
            // exception on any row skips Complete, so disposing the scope rolls back the rows
            // already inserted in this call.
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow drRow in pDt.Rows)
                        {
                            iReturn += codPayFactorySQL.InsertData(drRow, null);
                        }
                    }

                    // This is reached for a null or empty table too, committing an empty
                    // transaction and returning 0.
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
        /// codPayFactory 廠商: 新增
        /// </summary>
        public static int InsertData(
            DataRow pDr
        )
        {
            // Single-row form of the same pattern. A null row inserts nothing and returns 0.
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    if (pDr != null)
                    {
                        iReturn += codPayFactorySQL.InsertData(pDr, null);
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
        /// Five-argument DeleteData: filter text, parameters and field list come first, then the
        /// cpfNo slot and a trailing slot, both null here.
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
                    iReturn = codPayFactorySQL.DeleteData(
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
        /// codPayFactory 廠商: 刪除 表Key值決定
        /// </summary>
        public static int DeleteData(
            int pcpfNo
        )
        {
            using (TransactionScope txScope = new TransactionScope())
            {
                int iReturn = 0;

                try
                {
                    // Only the key slot is set. The result is the SQL layer's delete count,
                    // committed only if the call returns normally.
                    iReturn = codPayFactorySQL.DeleteData(
                        null, 
                        null, 
                        null, 
                        pcpfNo, 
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
        /// Sends SET text, filter, parameters and field list through within one transaction, with
        /// the row slot null.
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
                    iReturn = codPayFactorySQL.UpdateData(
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
        /// codPayFactory 廠商: 修改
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
                            // Each row goes in the fifth slot with SET, filter, parameters and
                            // field list null, so the row is the only input to each update.
                            iReturn += codPayFactorySQL.UpdateData(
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
        /// codPayFactory 廠商: 修改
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
                        // Starting from 0 and adding once returns this single call's count. A null
                        // row returns 0.
                        iReturn += codPayFactorySQL.UpdateData(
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


        #region 額外副程式
        /// <summary>
        /// codPayFactory 廠商: SELECT 一筆資料
        /// </summary>
        public static DataTable SelectExtDataByCode(
            string pcpfCode
        )
        {
            // With a null or empty code, the second test becomes ''='' and is true, so every row
            // is returned. With A12 the filter reads cpfCode='A12' OR 'A12'='' and keeps only
            // exact matches, unlike the substring search on cpfCode.
            return SelectExtAnyData(
                null,
                " AND (cpfCode='" + SqlStr(pcpfCode) + "' OR '" + SqlStr(pcpfCode) + "'='') " + Environment.NewLine,
                null
            );
        }

        /// <summary>
        /// codPayFactory 廠商: SELECT 一筆資料
        /// </summary>
        public static DataTable SelectExtDataByLikeName(
            string pcpfName, 
            bool pcpfStopFlag
        )
        {
            // A null or empty name gives LIKE '%%', which matches every non-null name. The stop
            // flag is always constrained: true selects '1', and false selects '0', including rows
            // whose flag is NULL.
            return SelectExtAnyData(
                null,
                " AND cpfName LIKE '%" + SqlStr(pcpfName) + "%' " + Environment.NewLine +
                " AND ISNULL(cpfStopFlag, '0')='" + ((pcpfStopFlag == true) ? "1" : "0") + "'" + Environment.NewLine,
                null
            );
        }

        //廠商查詢

        private static DataTable SelectExtAnyData(
           string pSELECT, string pWHERE, string pORDER
        )
        {
            // Same shape as SelectAnyData but against SelectExtData. The key slot and trailing
            // slot are null.
            return codPayFactorySQL.SelectExtData(
                pSELECT, pWHERE, pORDER, null, null
            );
        }

        #region SELECT
        /// <summary>
        /// codPayFactory 廠商: SELECT 一筆資料
        /// </summary>
        public static DataTable SelectExtData(
            int pcpfNo
        )
        {
            // Ext counterpart of SelectData(int), with cpfNo in the fourth slot.
            return codPayFactorySQL.SelectExtData(
                null, null, null, pcpfNo, null
            );
        }

        /// <summary>
        /// codPayFactory 廠商: SELECT 全部資料
        /// </summary>
        public static DataTable SelectExtData()
        {
            // Every slot is null, so the Ext query runs with nothing supplied by this wrapper.
            return codPayFactorySQL.SelectExtData(
                null, null, null, null, null
            );
        }
        #endregion

        #region SelectExtEmptyData - 傳回空白的 DataTable
        /// <summary>
        /// codPayFactory 廠商: 傳回空白的 DataTable
        /// </summary>
        public static DataTable SelectExtEmptyData()
        {
            // Returns the Ext query's columns with no rows, because no row meets 1=2.
            return SelectExtAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// codPayFactory 廠商: 傳回空白的 DataTable: 將欄位定義全部變成 String 型態
        /// </summary>
        public static DataTable SelectExtEmptyDataByStringType()
        {
            // Must start from the empty Ext table for the same DataType reason as the base
            // version. Its columns come from the Ext query and can differ from the base query's.
            DataTable dt = SelectExtEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                dc.DataType = typeof(string);
            }

            return dt;
        }
        #endregion

        #region SelectExtPageData
        /// <summary>
        /// codPayFactory 廠商: 選擇使用 TempTable配合Condition或 RowNumber分頁 方式
        /// </summary>
        public static DataTable SelectExtPageDataByAuto(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Same switch as SelectPageDataByAuto: 8 uses the temp-table path and any other value
            // uses row-number paging.
            int iVersion = DataBaseExt.GetSqlServerVersion();
            if (iVersion == 8)      // SQLServer 2000
            {
                return codPayFactory.SelectExtPageDataByTempTable(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize
                );
            }
            else
            {
                return codPayFactory.SelectExtPageDataByRowNumber(
                    pSELECT, pWHERE, pORDER, pPageIndex, pPageSize
                );
            }
        }

        public static DataTable SelectExtPageDataByTempTable(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            return codPayFactorySQL.SelectExtPageDataByTempTable(
                pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null
            );
        }

        public static DataTable SelectExtPageDataByRowNumber(
            string pSELECT, string pWHERE, string pORDER, int pPageIndex, int pPageSize
        )
        {
            return codPayFactorySQL.SelectExtPageDataByRowNumber(
                pSELECT, pWHERE, pORDER, pPageIndex, pPageSize, null
            );
        }
        #endregion

        #region SelectExtDataWithSearch
        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果
        /// </summary>
        public static DataTable SelectExtDataWithSearch(
            Dictionary<string, string> pSearchValue, string pORDER
        )
        {
            // Reuses GetSearchFilterSQL, whose clauses name alias A. The Ext query must therefore
            // expose those columns under that alias for the filter to resolve.
            return SelectExtAnyData(
                null, GetSearchFilterSQL(pSearchValue), pORDER
            );
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果
        /// </summary>
        public static DataTable SelectExtDataWithSearch(
            Dictionary<string, string> pSearchValue
        )
        {
            // Uses the same default cpfNo order as the base search.
            return SelectExtDataWithSearch(
                pSearchValue, "A.cpfNo"
            );
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果: 傳回Page資料
        /// </summary>
        public static DataTable SelectExtDataWithSearchByPage(
            Dictionary<string, string> pSearchValue, string pORDER, int pPageIndex, int pPageSize
        )
        {
            // Applies the same filter text as the unpaged Ext search to the Ext paging queries.
            return SelectExtPageDataByAuto(
                null, GetSearchFilterSQL(pSearchValue), pORDER, pPageIndex, pPageSize
            );
        }

        /// <summary>
        /// codPayFactory 廠商: 取得搜尋 Filter 條件，回傳找到的結果: 傳回Page資料
        /// </summary>
        public static DataTable SelectExtDataWithSearchByPage(
            Dictionary<string, string> pSearchValue, int pPageIndex, int pPageSize
        )
        {
            // The default cpfNo order decides where each page is cut.
            return SelectExtDataWithSearchByPage(
                pSearchValue, "A.cpfNo", pPageIndex, pPageSize
            );
        }
        #endregion

        #endregion
    }
}
