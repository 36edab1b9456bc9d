/*
 * Provides static query, insert, update and delete calls over the employee pay data layer, mostly
 * passing arguments straight through. Queries funnel through SelectAnyData with caller-built
 * SELECT, WHERE and ORDER text. The search path turns a key/value dictionary into a chain of AND
 * clauses with GetSearchFilterSQL and then orders by payCode. Every write runs inside its own
 * TransactionScope that is completed only after all of its data-layer calls succeed, so an
 * exception rethrown from any row leaves the scope uncompleted and everything inside it is rolled
 * back on dispose. String values reach SQL text only after EscapeSQLValue doubles their single
 * quotes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;
using DB.Emp.DAT.SQL;
using basPayNameSQL = DB.Emp.DAT.SQL.basPayName;

/// <summary>
/// 員工薪資檔
/// </summary>
namespace BL.Emp.BIZ.CRUD
{
    public class basPayName
    {
        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <param name="pSELECT">要取得的欄位</param>
        /// <param name="pWHERE">WHERE 條件</param>
        /// <param name="pORDER">排序方式</param>
        /// <returns></returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Passes null as the fourth, pay-code argument, so only the given text narrows or
            // shapes the query.
            return basPayNameSQL.SelectData(pSELECT, pWHERE, pORDER, null);
        }

        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <param name="ppayCode">工資代號</param>
        /// <returns></returns>
        public static DataTable SelectData(string ppayCode)
        {
            // Narrows by pay code through the data layer's key argument rather than through WHERE
            // text.
            return basPayNameSQL.SelectData(null, null, null, ppayCode);
        }

        /// <summary>
        /// 查詢使用
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectData()
        {
            // Passes no SELECT, WHERE, ORDER or pay code at all.
            return basPayNameSQL.SelectData(null, null, null, null);
        }

        /// <summary>
        /// 查詢空資料使用
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyData()
        {
            // AND 1=2 is never true, so no rows come back, but the returned table still carries
            // the column schema and can serve as a blank template.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 取得有字串欄位的空資料集(型態全為字串)
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Starts from the zero-row table of SelectEmptyData. This matters because a
            // DataColumn's DataType can only be changed while the table holds no data.
            DataTable dtReturn = SelectEmptyData();

            foreach (DataColumn colEach in dtReturn.Columns)
            {
                // After this loop every column accepts string values, whatever type the database
                // schema gave it.
                colEach.DataType = typeof(String);
            }

            return dtReturn;
        }

        /// <summary>
        /// 依傳入的條件查詢
        /// </summary>
        /// <param name="pSearchValue">查詢條件 key:欄位名稱 value:欄位值</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // Results are always ordered by payCode, whatever the dictionary holds. The filter
            // text may be empty when no recognised key has a value.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.payCode");
        }

        /// <summary>
        /// 取得查詢條件
        /// </summary>
        /// <param name="pSearchValue">查詢條件 key:欄位名稱 value:欄位值</param>
        /// <returns></returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string strSQL = "", strKey;

            // A null or empty dictionary adds no filter text at all.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                //工資代號
                strKey = "payCode";
                // Each key is checked on its own, and a missing key or an empty value leaves that
                // column unfiltered. All filters that are present are joined by AND, so a row must
                // match every one of them.
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // LIKE with % on both sides is a substring match: a payCode search for 01
                    // matches 001, 010 and 101.
                    strSQL += "AND A.payCode LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //員工代號
                strKey = "empCode";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Like every text filter here, the value is escaped before being placed
                    // between the quotes.
                    strSQL += "AND A.empCode LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //員工類別
                strKey = "payKind";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payKind LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //身分證字號
                strKey = "payID";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payID LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //員工姓名
                strKey = "payName";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payName LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //員工暱稱
                strKey = "payAliasNo";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payAliasNo LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //聯絡人１
                strKey = "payTalk1";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payTalk1 LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //電話(聯絡人１)
                strKey = "payTel1";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payTel1 LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //聯絡人２
                strKey = "payTalk2";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payTalk2 LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //電話(聯絡人２)
                strKey = "payTel2";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payTel2 LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //Ｅ－Ｍａｉｌ
                strKey = "payEMail";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payEMail LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //　郵遞區號
                strKey = "payZipCode";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payZipCode LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //通訊地址
                strKey = "payAddress";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payAddress LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }

                //性別
                strKey = "payShareKind";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Uses an exact match instead of LIKE and treats NULL as '0', so searching for
                    // 0 also returns rows whose payShareKind is NULL.
                    strSQL += "AND ISNULL(A.payShareKind, '0') = '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                //結婚
                strKey = "payEditKind";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Same NULL-as-'0' exact match as payShareKind.
                    strSQL += "AND ISNULL(A.payEditKind, '0') = '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                //離職
                strKey = "payDelKind";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Same NULL-as-'0' exact match, so a search for 0 includes rows where
                    // payDelKind was never set.
                    strSQL += "AND ISNULL(A.payDelKind, '0') = '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                //建立人員代號
                strKey = "payCreateUserNo";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Back to substring matching for the creator's code.
                    strSQL += "AND A.payCreateUserNo LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //建立日期(起)
                strKey = "payCreateDTimeS";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // The start bound is inclusive and compared against the quoted text as given.
                    // Together with payCreateDTimeE it forms a closed range, and either end may be
                    // supplied alone.
                    strSQL += "AND A.payCreateDTime >= '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                //建立日期(迄)
                strKey = "payCreateDTimeE";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Inclusive upper bound on the same column; with only this key present, every
                    // row up to the bound matches.
                    strSQL += "AND A.payCreateDTime <= '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }
                
                //建立人
                strKey = "payCreateUser";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payCreateUser LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //修改日期(起)
                strKey = "payModifyDTimeS";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Same inclusive range logic, applied to the modify time.
                    strSQL += "AND A.payModifyDTime >= '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }

                //修改日期(迄)
                strKey = "payModifyDTimeE";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Inclusive upper bound for the modify time.
                    strSQL += "AND A.payModifyDTime <= '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }
                
                //修改者
                strKey = "payModifyUser";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payModifyUser LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //計薪群組代號
                strKey = "payGroup";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payGroup LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //年資代號
                strKey = "ranCode";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.ranCode LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //目前部門
                strKey = "dptCode";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.dptCode LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //目前職稱
                strKey = "dptwCode";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.dptwCode LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //員工到職日
                strKey = "payStartDT";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // Start and end dates use substring LIKE here rather than the >= and <= bounds
                    // used for the create and modify times.
                    strSQL += "AND A.payStartDT LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //員工離職日
                strKey = "payEndDT";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    strSQL += "AND A.payEndDT LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
                
                //來   源
                strKey = "DataSour";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // DataSour is an exact match with NULL read as '0', like the status flags
                    // above.
                    strSQL += "AND ISNULL(A.DataSour, '0') = '" + EscapeSQLValue(pSearchValue[strKey]) + "' " + Environment.NewLine;
                }
                
                //備註說明
                strKey = "payMemo";
                if (pSearchValue.ContainsKey(strKey) && !string.IsNullOrEmpty(pSearchValue[strKey]))
                {
                    // The last filter; the accumulated text is returned unchanged if no key
                    // matched.
                    strSQL += "AND A.payMemo LIKE '%" + EscapeSQLValue(pSearchValue[strKey]) + "%' " + Environment.NewLine;
                }
            }

            return strSQL;
        }

        public static DataTable SelectDDLData()
        {
            // Produces value and text columns for a drop-down list. The value is the pay code, and
            // the text joins the pay code and the employee code with a space; no WHERE or ORDER
            // text is given.
            return SelectAnyData("payCode AS value, payCode + ' ' + empCode AS text", null, null);
        }

        /// <summary>
        /// 新增使用
        /// </summary>
        /// <param name="pDt">依傳入的資料表新增</param>
        /// <returns></returns>
        public static int InsertData(DataTable pDt)
        {
            // All rows share one scope, so the returned count is the sum of the per-row inserts. A
            // failure on any row rolls back the rows inserted before it.
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // A null table skips the loop, completes an empty scope and returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow drEach in pDt.Rows)
                        {
                            intCnt += basPayNameSQL.InsertData(drEach);
                        }
                    }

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
        /// 新增使用
        /// </summary>
        /// <param name="pDr">依傳入的資料列新增</param>
        /// <returns></returns>
        public static int InsertData(DataRow pDr)
        {
            // The single-row form uses its own scope with the same completion rule as the table
            // form.
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // A null row inserts nothing and returns 0.
                    if (pDr != null)
                    {
                        intCnt += basPayNameSQL.InsertData(pDr);
                    }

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
        /// 刪除使用
        /// </summary>
        /// <param name="pWHERE">刪除條件</param>
        /// <param name="pParameters">刪除條件參數</param>
        /// <param name="pMoneyField">會有 Convert.ToInt32() 的參數名稱陣列(金額欄位等)</param>
        /// <returns></returns>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // The fourth argument, the pay-code slot used by DeleteData, is null here, so
                    // only the WHERE text and its parameters pick the rows.
                    intCnt = basPayNameSQL.DeleteData(pWHERE, pParameters, pMoneyField, null);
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
        /// 刪除使用
        /// </summary>
        /// <param name="ppayCode">工資代號</param>
        /// <returns></returns>
        public static int DeleteData(string ppayCode)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // The roles are reversed here: the WHERE text, parameters and money fields are
                    // null, and the pay code alone identifies what to delete.
                    intCnt = basPayNameSQL.DeleteData(null, null, null, ppayCode);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                // Returns the count reported by the data layer, but only after Complete has run.
                return intCnt;
            }
        }

        /// <summary>
        /// 修改使用
        /// </summary>
        /// <param name="pSET">修改的欄位值</param>
        /// <param name="pWHERE">修改條件</param>
        /// <param name="pParameters">修改條件參數</param>
        /// <param name="pMoneyField">會有 Convert.ToInt32() 的參數名稱陣列(金額欄位等)</param>
        /// <returns></returns>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // The fifth argument, the row slot used by UpdateData, is null, so the change
                    // is described entirely by pSET, pWHERE and their parameters.
                    intCnt = basPayNameSQL.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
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
        /// 更新使用
        /// </summary>
        /// <param name="pDt">依傳入的資料表更新</param>
        /// <returns></returns>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow drEach in pDt.Rows)
                        {
                            // Each row goes in the fifth, row argument with the four text
                            // arguments null, so the row itself drives the update. Counts are
                            // summed under one scope, and a failing row undoes the earlier ones.
                            intCnt += basPayNameSQL.UpdateData(null, null, null, null, drEach);
                        }
                    }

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
        /// 更新使用
        /// </summary>
        /// <param name="pDr">依傳入的資料列更新</param>
        /// <returns></returns>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intCnt = 0;

                try
                {
                    // A null row updates nothing, still completes the scope and returns 0.
                    if (pDr != null)
                    {
                        intCnt += basPayNameSQL.UpdateData(null, null, null, null, pDr);
                    }

                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return intCnt;
            }
        }

        public static DataTable SelectDataByEmpCode(string pempCode)
        {
            // An empty pempCode makes the second test '' = '' true, so every employee comes back.
            // A null pempCode escapes to null, which string concatenation treats as empty, giving
            // the same result. Any other value returns only rows with exactly that empCode.
            return SelectAnyData(null, " AND (empCode='" + EscapeSQLValue(pempCode) + "' OR '" + EscapeSQLValue(pempCode) + "'='') ", null);
        }

        /// <summary>
        /// 將字串中的單引號轉為 SQL 字串常值可用的形式
        /// </summary>
        /// <param name="pValue">欄位值</param>
        /// <returns></returns>
        private static string EscapeSQLValue(string pValue)
        {
            // Doubles each single quote, so ab'c becomes ab''c and stays within the literal. Null
            // passes through as null.
            return pValue == null ? null : pValue.Replace("'", "''");
        }
    }
}
