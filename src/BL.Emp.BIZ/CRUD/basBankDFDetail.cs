/*
 * Business-layer access to bank detail field definitions. Selects pass optional SELECT, WHERE and
 * ORDER text to the data layer, and a search dictionary is turned into AND … LIKE clauses.
 * Inserts, updates and deletes run inside a TransactionScope, so a call that touches many rows
 * commits all of them or none. Two helpers build fixed value/text tables in memory for the
 * row-position and alignment drop-down lists. Every WHERE fragment built here begins with AND, and
 * that is the form the data layer's WHERE argument receives throughout.
 */
using System;
using System.Collections.Generic;

using System.Data;
using System.Transactions;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// Every member is static and the class has no fields, so its methods can be called in any
    /// order.
    /// </summary>
    public class basBankDFDetail
    {
        #region SELECT

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSELECT">SQL SELECT字串</param>
        /// <param name="pWHERE">SQL WHERE字串</param>
        /// <param name="pORDER">SQL ORDER字串</param>
        /// <returns></returns>
        public static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Raw SQL fragments go straight to the data layer, so any value a caller embeds must
            // already be escaped, as GetSearchFilterSQL does.
            return DB.Emp.DAT.SQL.basBankDFDetail.SelectData(pSELECT, pWHERE, pORDER);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pBankNo"></param>
        /// <param name="pOrderNo"></param>
        /// <returns></returns>
        public static DataTable SelectData(string pBankNo, int pOrderNo)
        {
            // Filters by bank number and order number; the three leading nulls supply no SELECT,
            // WHERE or ORDER text.
            return DB.Emp.DAT.SQL.basBankDFDetail.SelectData(null, null, null, pBankNo, pOrderNo);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pBankNo"></param>		
        public static DataTable SelectData(string pBankNo)
        {
            // Passes null for the order number, so only the bank number key is supplied, unlike
            // the overload that takes an int.
            return DB.Emp.DAT.SQL.basBankDFDetail.SelectData(null, null, null, pBankNo, null);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>		
        public static DataTable SelectData()
        {
            // Every key argument is null, so no key filter is supplied.
            return DB.Emp.DAT.SQL.basBankDFDetail.SelectData(null, null, null, null, null);
        }

        /// <summary>
        /// 空資料列
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyData()
        {
            // The condition 1=2 is never true, so the query returns the table's column layout with
            // zero rows.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// Returns the same empty table, but with every column retyped to string.
        /// </summary>
        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = SelectEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                // A column's DataType can only be changed while the column holds no data; the
                // table from SelectEmptyData has zero rows, so each change is allowed.
                dc.DataType = typeof(string);
            }

            return dt;
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSearchValue">查詢條件</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // A null or empty dictionary produces an empty filter, so no extra condition is added.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), null);
        }

        /// <summary>
        /// 查詢條件
        /// </summary>
        /// <param name="pSearchValue"></param>
        /// <returns></returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Adds one line for each known key that has a non-empty value, each of the form AND
            // A.column LIKE '%value%', which matches any value containing the text. Keys are
            // checked in a fixed order and unknown keys are ignored. Example: {BankNo: "07", Memo:
            // ""} yields AND A.BankNo LIKE '%07%' followed by a newline, and Memo is skipped
            // because it is empty.
            string strSQLFilter = "";
            string strKey = "";

            // A null or empty dictionary skips every check and returns the empty string.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                strKey = "BankNo";
                // ContainsKey is checked first so a missing key never reaches the indexer, which
                // would throw KeyNotFoundException.
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Apostrophes in the value are doubled before it is embedded, so O'Neil
                    // becomes O''Neil and stays inside the quoted literal. Any % or _ in the value
                    // keeps its LIKE wildcard meaning.
                    strSQLFilter += "AND A.BankNo LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "OrderNo";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.OrderNo LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "RowPosition";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.RowPosition LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "FieldName";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.FieldName LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "StartPosition";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.StartPosition LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "FieldSize";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.FieldSize LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "DecimalNum";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.DecimalNum LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "Alignment";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.Alignment LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "FillContent";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.FillContent LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "DefaultValue";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.DefaultValue LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "VariableName";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.VariableName LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                strKey = "Memo";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQLFilter += "AND A.Memo LIKE '%" + EscapeSql(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

            }

            return strSQLFilter;
        }

        /// <summary>
        /// Doubles each single quote, which is the SQL escape inside a string literal. A null value
        /// stays null, and C# concatenation treats null as empty, so the caller's literal becomes
        /// ''.
        /// </summary>
        private static string EscapeSql(string pValue)
        {
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        #endregion SELECT

        #region INSERT

        /// <summary>
        /// 執行INSERT
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns></returns>
        public static int InsertData(DataTable pDt)
        {
            // All rows share one transaction. If any row's insert throws, Complete is skipped and
            // disposing the scope rolls back the rows already inserted.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    // A null table inserts nothing, still completes the scope, and returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // Adds up the count the data layer returns for each row, so the result
                            // is the total affected across all rows.
                            intResult += DB.Emp.DAT.SQL.basBankDFDetail.InsertData(dr);
                        }
                    }

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    // throw; rethrows the original exception with its stack trace, and leaving the
                    // using block without Complete rolls the transaction back.
                    throw;
                }

                // Returned from inside the using block; the scope is disposed as the method exits,
                // and it commits only if Complete ran.
                return intResult;
            }

        }

        #endregion INSERT

        #region DELETE

        /// <summary>
        /// 執行DELETE
        /// </summary>
        /// <param name="pBankNo"></param>
        /// <param name="pOrderNo"></param>
        /// <returns></returns>
        public static int DeleteData(string pBankNo, int pOrderNo)
        {
            // Deletes by bank number and order number in its own scope; a failure skips Complete
            // and rolls the delete back.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {
                    intResult = DB.Emp.DAT.SQL.basBankDFDetail.DeleteData(pBankNo, pOrderNo);

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return intResult;
            }

        }

        /// <summary>
        /// 執行DELETE
        /// </summary>
        /// <param name="pBankNo"></param>		
        public static int DeleteData(string pBankNo)
        {
            // Same pattern as the two-key delete, but passes null for the order number.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {
                    intResult = DB.Emp.DAT.SQL.basBankDFDetail.DeleteData(pBankNo, null);

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return intResult;
            }

        }

        #endregion DELETE

        #region UPDATE

        /// <summary>
        /// 執行UPDATE
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns></returns>
        public static int UpdateData(DataTable pDt)
        {
            // Same all-or-nothing pattern as InsertData: every row is updated in one scope and the
            // affected counts are summed.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            intResult += DB.Emp.DAT.SQL.basBankDFDetail.UpdateData(dr);
                        }
                    }

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
                return intResult;
            }

        }

        #endregion UPDATE


        #region 下拉選單

        /// <summary>
        /// Builds the row-position drop-down table in memory without touching the database.
        /// </summary>
        public static DataTable SelectRowPositionData()
        {

            DataTable dt = new DataTable();
            DataRow dr = null;

            // Columns added by name only default to string; value holds the code and text holds
            // the label.
            dt.Columns.Add("value");
            dt.Columns.Add("text");

            #region

            // 1 => 中間
            // 2 => 第一列
            // 3 => 最後一列

            Dictionary<string, string> dictRowPosition = new Dictionary<string, string>();
            dictRowPosition.Add("1", "中間");
            dictRowPosition.Add("2", "第一列");
            dictRowPosition.Add("3", "最後一列");

            // Each dictionary entry becomes one row, keyed by the codes listed in the comment
            // above.
            foreach (KeyValuePair<string, string> kvp in dictRowPosition)
            {
                dr = dt.NewRow();
                dr["value"] = kvp.Key;
                dr["text"] = kvp.Value;

                dt.Rows.Add(dr);
            }

            #endregion

            return dt;
        }

        /// <summary>
        /// Built the same way as SelectRowPositionData, with two alignment codes.
        /// </summary>
        public static DataTable SelectAlignmentData()
        {

            DataTable dt = new DataTable();
            DataRow dr = null;

            dt.Columns.Add("value");
            dt.Columns.Add("text");

            #region

            // 1 => 靠左
            // 2 => 靠右

            Dictionary<string, string> dictAlignment = new Dictionary<string, string>();
            dictAlignment.Add("1", "靠左");
            dictAlignment.Add("2", "靠右");

            foreach (KeyValuePair<string, string> kvp in dictAlignment)
            {
                dr = dt.NewRow();
                dr["value"] = kvp.Key;
                dr["text"] = kvp.Value;

                dt.Rows.Add(dr);
            }

            #endregion

            return dt;
        }

        #endregion 下拉選單

    }
}
