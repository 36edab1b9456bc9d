/*
 * Wraps the income-tax index data layer in static query, delete and transfer calls. Each
 * SelectData overload maps onto one five-argument data-layer SelectData, filling the positions it
 * does not use with null. Search input arrives as a key/value dictionary: GetSearchFilterSQL turns
 * it into AND-prefixed filter text, and GetSearchOrderBySQL admits an ORDER value only if it
 * matches a row built by SelectOrderByData. Deletions run inside a TransactionScope that is
 * completed only after the data-layer call returns, so an exception leaves it uncompleted and the
 * work is rolled back when the scope is disposed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;
using DB.Emp.DAT.SQL;
using basIncomeTaxSQL = DB.Emp.DAT.SQL.basIncomeTax;

/// <summary>
/// 本國人所得索引檔
/// </summary>
namespace BL.Emp.BIZ.CRUD
{
    public class basIncomeTax
    {
        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <param name="pSELECT">要取得的欄位</param>
        /// <param name="pWHERE">WHERE 條件</param>
        /// <param name="pORDER">排序方式</param>
        /// <returns></returns>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            // Positions four and five, year and ID, are passed as null, so only the caller's
            // SELECT, WHERE and ORDER text shape the query.
            return basIncomeTaxSQL.SelectData(pSELECT, pWHERE, pORDER, null, null);
        }

        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <param name="pIncomYear">扣繳單位分所得年度</param>
        /// <param name="pSELECT">要取得的欄位</param>
        /// <param name="pWHERE">WHERE 條件</param>
        /// <param name="pORDER">排序方式</param>
        /// <returns></returns>
        public static DataTable SelectData(string pIncomYear, string pSELECT, string pWHERE, string pORDER)
        {
            return basIncomeTaxSQL.SelectData(pSELECT, pWHERE, pORDER, pIncomYear, null);
        }

        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <param name="pIncomYear">扣繳單位分所得年度</param>
        /// <param name="pIncomID">身分證統一編號(授與統一證號者，則用原身分證統一編號)</param>
        /// <returns></returns>
        public static DataTable SelectData(string pIncomYear, string pIncomID)
        {
            // Narrows by year and ID through the data layer's dedicated arguments, leaving the
            // SELECT, WHERE and ORDER text null.
            return basIncomeTaxSQL.SelectData(null, null, null, pIncomYear, pIncomID);
        }

        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <param name="pIncomYear">扣繳單位分所得年度</param>
        /// <returns></returns>
        public static DataTable SelectData(string pIncomYear)
        {
            return basIncomeTaxSQL.SelectData(null, null, null, pIncomYear, null);
        }

        /// <summary>
        /// 依傳入的條件查詢
        /// </summary>
        /// <param name="pSearchValue">查詢條件 key:欄位名稱 value:欄位值</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // Both fragments are built from the same dictionary. A null or empty dictionary yields
            // two empty strings, which are passed on as empty rather than null.
            return basIncomeTaxSQL.SelectData(null, GetSearchFilterSQL(pSearchValue), GetSearchOrderBySQL(pSearchValue), null, null);
        }

        /// <summary>
        /// 取得查詢條件
        /// </summary>
        /// <param name="pSearchValue">查詢條件 key:欄位名稱 value:欄位值</param>
        /// <returns></returns>
        public static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string strSQL = "", strKey;

            // A null or empty dictionary skips every check and returns an empty string.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                //所得年度
                strKey = "IncomYear";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // This is a substring match, so a value of 13 matches any year containing 13,
                    // such as 113. The value goes through EscapeSQLValue so it stays inside the
                    // quoted literal.
                    strSQL += "AND A.IncomYear LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
            }

            return strSQL;
        }

        /// <summary>
        /// 取得查詢條件
        /// </summary>
        /// <param name="pSearchValue">查詢條件 key:欄位名稱 value:欄位值</param>
        /// <returns></returns>
        public static string GetSearchOrderBySQL(Dictionary<string, string> pSearchValue)
        {
            string strSQL = "", strKey;

            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                //排序方式
                strKey = "OrderBy";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    string strOrderBy = pSearchValue[strKey];

                    // The requested order is accepted only if it equals one of the value strings
                    // from SelectOrderByData, compared ordinally and so case-sensitively. For
                    // example, "IncomID, TaxNo" passes, while "incomid, taxno" or any other text
                    // leaves the result empty.
                    foreach (DataRow drEach in SelectOrderByData().Rows)
                    {
                        if (string.Equals(Convert.ToString(drEach["value"]), strOrderBy, StringComparison.Ordinal))
                        {
                            strSQL += strOrderBy + Environment.NewLine;
                            // Stops at the first match so the clause is appended only once.
                            break;
                        }
                    }
                }
            }

            return strSQL;
        }

        /// <summary>
        /// 全部刪除
        /// </summary>
        /// <param name="pIncomYear">扣繳單位分所得年度</param>
        /// <param name="pIncomID">身分證統一編號(授與統一證號者，則用原身分證統一編號)</param>
        /// <param name="pTaxNo">所得類別/給付代號</param>
        /// <param name="pTaxKindNo">扣繳稅款代號</param>
        /// <returns></returns>
        public static int DeleteData(string pIncomYear, string pIncomID, string pTaxNo, string pTaxKindNo)
        {
            // The scope is completed only if the data-layer delete returns. On an exception,
            // Complete is skipped and the exception is rethrown, and disposing the scope rolls the
            // delete back.
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    intCnt = basIncomeTaxSQL.DeleteData(pIncomYear, pIncomID, pTaxNo, pTaxKindNo);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intCnt;
            }
        }

        /// <summary>
        /// 全部刪除
        /// </summary>
        /// <param name="pIncomYear">扣繳單位分所得年度</param>
        /// <returns></returns>
        public static int DeleteData(string pIncomYear)
        {
            // Passes only the year; the ID, tax number and tax kind arguments are all null.
            return DeleteData(pIncomYear, null, null, null);
        }
        /// <summary>
        /// 全部刪除
        /// </summary>
        /// <param name="pIncomYearMonS">扣繳單位分所得年月(起)</param>
        /// <param name="pIncomYearMonE">扣繳單位分所得年月(迄)</param>
        /// <returns></returns>
        public static int DeleteIncomeTaxData(string pIncomYearMonS, string pIncomYearMonE)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // Takes a start and end year-month pair instead of the key columns used by
                    // DeleteData; completion and rollback follow the same pattern.
                    intCnt = basIncomeTaxSQL.DeleteIncomeTaxData(pIncomYearMonS, pIncomYearMonE);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intCnt;
            }
        }

        /// <summary>
        /// 取得排序依據
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectOrderByData()
        {
            // Builds the fixed list of allowed sort orders in memory. Each value is the ORDER text
            // itself and text is its display label; GetSearchOrderBySQL checks requests against
            // these values.
            DataTable dt = new DataTable ();
            DataRow dr = null;

            dt.Columns.Add("value");
            dt.Columns.Add("text");

            dr = dt.NewRow();
            dr["value"] = "IncomID, TaxNo";
            dr["text"] = "身份證";
            dt.Rows.Add(dr);

            dr = dt.NewRow();
            dr["value"] = "TaxNo, IncomID";
            dr["text"] = "所得類別";
            dt.Rows.Add(dr);
            return dt;
        }

        /// <summary>
        /// 從本國人給付扣繳憑單明細檔轉入本國人所得索引檔
        /// </summary>
        /// <param name="pIncomYear">扣繳單位分所得年度</param>
        /// <param name="pIncomYearMonS">扣繳單位分所得年月(起)</param>
        /// <param name="pIncomYearMonE">扣繳單位分所得年月(迄)</param>
        /// <returns></returns>
        public static int IncomeTaxDetail2IncomeTax(string pIncomYear, string pIncomYearMonS, string pIncomYearMonE)
        {
            // Runs without a TransactionScope of its own, unlike the delete methods in this class.
            return basIncomeTaxSQL.IncomeTaxDetail2IncomeTax(pIncomYear, pIncomYearMonS, pIncomYearMonE);
        }

        /// <summary>
        /// 將字串中的單引號轉為 SQL 字串常值可用的形式
        /// </summary>
        /// <param name="pValue">欄位值</param>
        /// <returns></returns>
        private static string EscapeSQLValue(string pValue)
        {
            // Doubles each single quote, so ab'c becomes ab''c and stays inside the surrounding
            // quotes. Null is returned as null.
            return pValue == null ? null : pValue.Replace("'", "''");
        }
    }
}
