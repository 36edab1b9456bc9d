/*
 * Business-layer wrapper over DB.Emp.DAT.SQL.codDepMgr for department-manager records keyed by
 * department code and employee pay code. Overloads forward to the data class and fill unused
 * positions with null, so one data method serves queries for one department, one department and
 * employee, or all rows. There are two parallel query families, Select and SelectExt, each with an
 * empty-schema helper and a string-typed variant. Inserts, updates and deletes each open a
 * TransactionScope, and because default scopes join an ambient transaction, a caller's scope can
 * group several of these calls into one commit.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// 部門主管設定及部門代理人
    /// </summary>
    public class codDepMgr
    {
        #region [ Check ]

        /// <summary>
        /// 是否為部門主管
        /// </summary>
        /// <param name="ppayCode">員工</param>
        /// <returns></returns>
        public static bool IsDepMgr(string ppayCode)
        {
            // Loads every manager row and filters it in memory by payCode, so the result is true
            // when at least one row lists the employee. A null code builds payCode='' and matches
            // only rows with an empty code.
            DataTable dt = SelectData();
            DataView dv = dt.DefaultView;
            dv.RowFilter = "payCode='" + ppayCode + "' ";
            if (dv.Count > 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        #endregion

        #region [ SelectExt ]

        /// <summary>
        /// 查詢共用
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <returns></returns>
        private static DataTable SelectExtAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // The three text arguments are passed through as given, and the department and
            // employee keys are left null.
            return DB.Emp.DAT.SQL.codDepMgr.SelectExtData(pSELECT, pWHERE, pORDER, null, null);
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <param name="ppayCode">員工</param>
        /// <returns></returns>
        public static DataTable SelectExtData(string pdptCode, string ppayCode)
        {
            // The two keys go in the last two positions with all text arguments null. A null key
            // is passed on as null.
            return DB.Emp.DAT.SQL.codDepMgr.SelectExtData(null, null, null, pdptCode, ppayCode);
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <returns></returns>
        public static DataTable SelectExtData(string pdptCode)
        {
            return DB.Emp.DAT.SQL.codDepMgr.SelectExtData(null, null, null, pdptCode, null);
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectExtData()
        {
            return DB.Emp.DAT.SQL.codDepMgr.SelectExtData(null, null, null, null, null);
        }

        /// <summary>
        /// 查詢 - 無資料時的Table結構
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectExtEmptyData()
        {
            // AND 1=2 is a condition no row meets, so the returned table has the query's columns
            // and no rows.
            return SelectExtAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 查詢 - 無資料時的Table結構(非null的欄位要用string type判斷)
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectExtEmptyDataByStringType()
        {
            DataTable EmptyDataTable = SelectExtEmptyData();
            foreach (DataColumn Column in EmptyDataTable.Columns)
            {
                // A column's DataType can only be changed while the column holds no data, which
                // the empty table ensures. Afterwards every column accepts plain strings.
                Column.DataType = typeof(String);
            }

            return EmptyDataTable;
        }

        /// <summary>
        /// 查詢 - 部門代理人
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <returns></returns>
        public static DataTable SelectDDLatmAgentEmpData(String pdptCode)
        {
            // Single quotes are doubled before the code is placed inside a literal. A null code
            // leaves the comparison against an empty string.
            string dptCode = (pdptCode != null) ? pdptCode.Replace("'", "''") : null;
            // Returns value/text pairs for managers outside the given department. The value is
            // empCode. The text is empNum, or empCode when empNum is null, then a space, the name
            // and the 【主管】 marker. DISTINCT collapses identical pairs, such as one manager listed
            // for several departments, and results are ordered by value.
            return SelectExtAnyData("DISTINCT A.empCode AS value, ISNUll(A.empNum, A.empCode) + ' ' + A.empName + '【主管】' AS text", " AND A.dptCode!='" + dptCode + "'" + Environment.NewLine, "value");
        }

        #endregion

        #region [ Select ]

        /// <summary>
        /// 查詢共用
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <returns></returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Same pass-through as SelectExtAnyData, but against the SelectData query of the data
            // class.
            return DB.Emp.DAT.SQL.codDepMgr.SelectData(pSELECT, pWHERE, pORDER, null, null);
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <param name="ppayCode">員工</param>
        /// <returns></returns>
        public static DataTable SelectData(string pdptCode, string ppayCode)
        {
            return DB.Emp.DAT.SQL.codDepMgr.SelectData(null, null, null, pdptCode, ppayCode);
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <returns></returns>
        public static DataTable SelectData(string pdptCode)
        {
            return DB.Emp.DAT.SQL.codDepMgr.SelectData(null, null, null, pdptCode, null);
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.codDepMgr.SelectData(null, null, null, null, null);
        }

        /// <summary>
        /// 查詢 - 無資料時的Table結構
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyData()
        {
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// 查詢 - 無資料時的Table結構(非null的欄位要用string type判斷)
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Same string-typed empty table as SelectExtEmptyDataByStringType, built from the
            // SelectData schema.
            DataTable EmptyDataTable = SelectEmptyData();
            foreach (DataColumn Column in EmptyDataTable.Columns)
            {
                Column.DataType = typeof(String);
            }

            return EmptyDataTable;
        }

        /// <summary>
        /// 查詢
        /// </summary>
        /// <param name="pSearchValue">搜尋物件</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<String, String> pSearchValue)
        {
            // Results are ordered by department ascending, then by pay code descending.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.dptCode, A.payCode DESC");
        }

        /// <summary>
        /// 查詢條件 - 搜尋條件式
        /// </summary>
        /// <param name="pSearchValue">搜尋物件</param>
        /// <returns></returns>
        private static string GetSearchFilterSQL(Dictionary<String, String> pSearchValue)
        {
            string SearchFilter = "";
            string sKey = "";

            // A null or empty dictionary, or keys with empty values, give an empty string and
            // therefore add no filter.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                #region 部門
                sKey = "dptCode";
                if (pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty(pSearchValue[sKey]))
                {
                    // LIKE with % on both sides matches the value anywhere in the code, so A1 also
                    // matches XA10. Quotes are doubled so the value stays inside the literal.
                    SearchFilter += "AND A.dptCode LIKE '%" + pSearchValue[sKey].Replace("'", "''") + "%' " + Environment.NewLine;
                }
                #endregion

                #region 員工
                sKey = "payCode";
                if (pSearchValue.ContainsKey(sKey) && !String.IsNullOrEmpty(pSearchValue[sKey]))
                {
                    SearchFilter += "AND A.payCode LIKE '%" + pSearchValue[sKey].Replace("'", "''") + "%' " + Environment.NewLine;
                }
                #endregion
            }

            return SearchFilter;
        }

        #endregion

        #region [ Insert ]

        /// <summary>
        /// 新增
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns></returns>
        public static int InsertData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                // Result sums the counts returned per row. A null table inserts nothing, completes
                // the scope and returns 0.
                int Result = 0;
                try
                {
                    if (pDt != null)
                    {
                        // All rows share this scope, so a failure on any row rolls back the rows
                        // already inserted.
                        foreach (DataRow dr in pDt.Rows)
                        {
                            Result += DB.Emp.DAT.SQL.codDepMgr.InsertData(dr);
                        }
                    }
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        /// <summary>
        /// 新增
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns></returns>
        public static int InsertData(DataRow pDr)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    // A null row inserts nothing and returns 0.
                    if (pDr != null)
                    {
                        Result += DB.Emp.DAT.SQL.codDepMgr.InsertData(pDr);
                    }
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        #endregion

        #region [ Delete ]

        /// <summary>
        /// 刪除
        /// </summary>
        /// <param name="pWHERE"></param>
        /// <param name="pParameters"></param>
        /// <param name="pMoneyField"></param>
        /// <returns></returns>
        private static int DeleteAnyData(string pWHERE, Dictionary<String, Object> pParameters, String[] pMoneyField)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    // Passes the condition text, parameters and money-field names with both keys
                    // null.
                    Result = DB.Emp.DAT.SQL.codDepMgr.DeleteData(pWHERE, pParameters, pMoneyField, null, null);
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        /// <summary>
        /// 刪除
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <param name="ppayCode">員工</param>
        /// <returns></returns>
        public static int DeleteData(string pdptCode, string ppayCode)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    // The department and employee keys go in the last two positions, and whatever
                    // count the data class returns is passed back.
                    Result = DB.Emp.DAT.SQL.codDepMgr.DeleteData(null, null, null, pdptCode, ppayCode);
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        /// <summary>
        /// 刪除
        /// </summary>
        /// <param name="pdptCode">部門</param>
        /// <returns></returns>
        public static int DeleteData(string pdptCode)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    // Only the department key is set, and the employee position is null.
                    Result = DB.Emp.DAT.SQL.codDepMgr.DeleteData(null, null, null, pdptCode, null);
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        #endregion

        #region [ Update ]

        /// <summary>
        /// 異動
        /// </summary>
        /// <param name="pSET"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pParameters"></param>
        /// <param name="pMoneyField"></param>
        /// <returns></returns>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<String, Object> pParameters, String[] pMoneyField)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    // Passes the SET and condition text with parameters and money fields, and
                    // leaves the row position null.
                    Result = DB.Emp.DAT.SQL.codDepMgr.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        /// <summary>
        /// 異動
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns></returns>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // Each row goes in the row position with all other arguments null. The
                            // per-row counts are summed, and a failure on any row rolls back the
                            // others.
                            Result += DB.Emp.DAT.SQL.codDepMgr.UpdateData(null, null, null, null, dr);
                        }
                    }
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        /// <summary>
        /// 異動
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns></returns>
        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                int Result = 0;
                try
                {
                    if (pDr != null)
                    {
                        // A null row updates nothing and returns 0.
                        Result += DB.Emp.DAT.SQL.codDepMgr.UpdateData(null, null, null, null, pDr);
                    }
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                return Result;
            }
        }

        #endregion
    }
}
