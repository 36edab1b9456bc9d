/*
 * Core of the basEmployee business class: employee selects, drop-down lists, inserts, updates and
 * deletes, each delegating to the data layer. By default, queries add an in-service condition that
 * treats a null leave flag as not having left. Shorter overloads supply empty department or
 * employee codes, and false for including leavers, before calling the full versions. Writes run in
 * a TransactionScope so calls on many rows commit together, and the DataRow overloads join any
 * outer scope.
 */
using System;
using System.Collections.Generic;

using System.Data;
using System.Data.SqlClient;
using System.Transactions;

using DB.Emp.DAT.SQL;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// basEmployee公用屬性與方法。
    /// </summary>
    public partial class basEmployee
    {
        /// <summary>
        /// 在職條件
        /// </summary>
        private static string whereInService =
            "AND ISNULL(A.empLeaveFlag, '0')='0'" + Environment.NewLine;

        #region SELECT

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSELECT">SQL SELECT字串</param>
        /// <param name="pWHERE">SQL WHERE字串</param>
        /// <param name="pORDER">SQL ORDER字串</param>
        /// <returns></returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Private twin of the public three-string SelectData; SelectDDLData calls it with its
            // own column list.
            return DB.Emp.DAT.SQL.basEmployee.SelectData(pSELECT, pWHERE, pORDER);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pSELECT">SQL SELECT字串</param>
        /// <param name="pWHERE">SQL WHERE字串</param>
        /// <param name="pORDER">SQL ORDER字串</param>
        /// <returns></returns>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.basEmployee.SelectData(pSELECT, pWHERE, pORDER);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pIsContainLeave">是否包含離職</param>
        /// <returns></returns>		
        public static DataTable SelectData(bool pIsContainLeave)
        {
            // Leavers are excluded unless pIsContainLeave is true, in which case no WHERE text is
            // sent.
            string strWhereTxt = !pIsContainLeave ? whereInService : string.Empty;
            return DB.Emp.DAT.SQL.basEmployee.SelectData(null, strWhereTxt, null);
        }

        /// <summary>
        /// SELECT一定條件
        /// </summary>
        /// <param name="pEmpCode"></param>
        /// <param name="pEmpDepCode"></param>
        /// <param name="pIsContainLeave">是否包含離職</param>
        /// <returns></returns>	
        public static DataTable SelectData(string pEmpCode, string pEmpDepCode, bool pIsContainLeave)
        {
            string strWhereTxt = !pIsContainLeave ? whereInService : string.Empty;
            // The employee and department codes go to the data layer as separate arguments, while
            // the leave condition goes as WHERE text.
            return DB.Emp.DAT.SQL.basEmployee.SelectData(null, strWhereTxt, null, pEmpCode, pEmpDepCode);
        }

        /// <summary>
        /// 取得所有資料
        /// </summary>
        /// <returns></returns>		
        public static DataTable SelectData()
        {
            // Defaults to in-service employees only.
            return SelectData(false);
        }

        /// <summary>
        /// 取得所有資料
        /// </summary>
        /// <param name="pEmpCode"></param>
        /// <param name="pEmpDepCode"></param>
        /// <returns></returns>		
        public static DataTable SelectData(string pEmpCode, string pEmpDepCode)
        {
            return SelectData(pEmpCode, pEmpDepCode, false);
        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <param name="pIsContainLeave">是否包含離職</param>
        /// <returns></returns>
        public static DataTable SelectDDLData(string pempDepCode, string pempCode, bool pIsContainLeave)
        {
            string strWhereTxt = !pIsContainLeave ? whereInService : string.Empty;
            // Aliases the columns as value and text, the same pair the in-memory drop-down tables
            // in this project use. text is the employee number, a space, then the name.
            string strselect = "empCode AS value, empNum + ' ' + empName AS text";
            // Each optional filter is written as (column='x' OR 'x'=''), so an empty code switches
            // it off. Example: an empty pempDepCode gives (empDepCode='' OR ''=''), which is
            // always true, while D01 gives (empDepCode='D01' OR 'D01'=''), which matches only D01.
            // A null code concatenates as empty and also switches the filter off.
            strWhereTxt += "AND (empDepCode='" + EscapeSql(pempDepCode) + "' OR '" + EscapeSql(pempDepCode) + "'='')" + Environment.NewLine;
            strWhereTxt += "AND (empCode='" + EscapeSql(pempCode) + "' OR '" + EscapeSql(pempCode) + "'='')" + Environment.NewLine;
            // Ordered by the value alias, so rows sort by employee code.
            return SelectAnyData(strselect, strWhereTxt, "value");
        }

        /// <summary>
        /// Doubles single quotes so a code containing an apostrophe stays inside its literal.
        /// </summary>
        private static string EscapeSql(string pValue)
        {
            return pValue == null ? null : pValue.Replace("'", "''");
        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <param name="pempDepCode"></param>
        /// <param name="pIsContainLeave"></param>
        /// <returns></returns>
        public static DataTable SelectDDLData(string pempDepCode, bool pIsContainLeave)
        {
            // An empty employee code includes every employee of the department.
            return SelectDDLData(pempDepCode, string.Empty, pIsContainLeave);

        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// /// <param name="pIsContainLeave">是否包含離職</param>
        /// <returns></returns>
        public static DataTable SelectDDLData(bool pIsContainLeave)
        {
            return SelectDDLData(string.Empty, pIsContainLeave);

        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <param name="pempDepCode"></param>
        /// <param name="pempCode"></param>
        /// <returns></returns>
        public static DataTable SelectDDLData(string pempDepCode, string pempCode)
        {
            return SelectDDLData(pempDepCode, pempCode, false);
        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <param name="pempDepCode"></param>
        /// <returns></returns>
        public static DataTable SelectDDLData(string pempDepCode)
        {
            return SelectDDLData(pempDepCode, string.Empty);
        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectDDLData()
        {
            return SelectDDLData(string.Empty);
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
            // All rows share one transaction; a throw skips Complete, and disposal rolls back the
            // rows already inserted.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            // Adds up the per-row counts, so the result is the total inserted
                            // across the table.
                            intResult += DB.Emp.DAT.SQL.basEmployee.InsertData(dr);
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

        /// <summary>
        /// 執行INSERT
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns></returns>
        public static int InsertData(DataRow pDr)
        {
            // When called inside an outer scope, this joins it, so the row commits only together
            // with the outer work.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    // A null row inserts nothing and returns 0.
                    if (pDr != null)
                    {
                        intResult += DB.Emp.DAT.SQL.basEmployee.InsertData(pDr);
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

        #endregion INSERT

        #region DELETE

        /// <summary>
        /// Passes the caller's WHERE text, parameter values and pMoneyField straight to the data
        /// layer's delete inside its own scope, with the employee code argument null.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {
                    intResult = DB.Emp.DAT.SQL.basEmployee.DeleteData(pWHERE, pParameters, pMoneyField, null);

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
        /// <param name="pempCode"></param>
        /// <returns></returns>
        public static int DeleteData(string pempCode)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {
                    // Only the employee code is given; the WHERE, parameter and pMoneyField
                    // arguments are null.
                    intResult = DB.Emp.DAT.SQL.basEmployee.DeleteData(null, null, null, pempCode);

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
            // Same pattern as InsertData(DataTable): one transaction, with the per-row counts
            // summed.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            intResult += DB.Emp.DAT.SQL.basEmployee.UpdateData(dr);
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

        /// <summary>
        /// 執行UPDATE
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns></returns>
        public static int UpdateData(DataRow pDr)
        {
            // Same pattern as InsertData(DataRow): a null row does nothing, and an outer scope is
            // joined when one exists.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    if (pDr != null)
                    {
                        intResult += DB.Emp.DAT.SQL.basEmployee.UpdateData(pDr);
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

        public static DataTable SelectEmpKindData()
        {
            // The employee kind list comes from the data layer, with no SELECT, WHERE or ORDER
            // text supplied.
            return DB.Emp.DAT.SQL.basEmployee.SelectEmpKindData(null, null, null);
        }

        #endregion 下拉選單
    }
}
