/*
 * Reads department settings through the data layer's SQL.codDepartName, either all rows, by
 * department code or filtered by caller text. It also shapes value and text pairs for dropdown
 * lists.
 */
using System;
using System.Data;
using System.Transactions;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// 各部門資料設定檔
    /// </summary>
    public class codDepartName
    {
        #region codDepartName CURD

        /// <summary>
        /// 取得所有資料表
        /// </summary>
        /// <param name="pSELECT"></param>
        /// <param name="pWHERE"></param>
        /// <param name="pORDER"></param>
        /// <returns></returns>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // Used by SelectDDLData; it makes the same data-layer call as the public
            // three-argument SelectData.
            return DB.Emp.DAT.SQL.codDepartName.SelectData(pSELECT, pWHERE, pORDER, null);
        }
        /// <summary>
        /// 依條件取得資料表資料
        /// </summary>
        /// <param name="pSELECT">要顯示的欄位</param>
        /// <param name="pWHERE">檢索條件</param>
        /// <param name="pORDER">排序欄位</param>
        /// <returns></returns>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.codDepartName.SelectData(pSELECT, pWHERE, pORDER, null);
        }

        /// <summary>
        /// 取得該資料表的全部資料
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.codDepartName.SelectData(null, null, null, null);
        }

        /// <summary>
        /// 取得單筆資料
        /// </summary>
        /// <param name="pDptCode">部門代號</param>
        /// <returns></returns>
        public static DataTable SelectData(string pDptCode)
        {
            // Only the department code is passed, so the lookup is by that code alone.
            return DB.Emp.DAT.SQL.codDepartName.SelectData(null, null, null, pDptCode);
        }
        /// <summary>
        /// 取得部門代號代碼檢索資料表
        /// </summary>
        /// <param name="pdptCode"></param>
        /// <returns></returns>
        public static DataTable SelectDDLData(string pdptCode)
        {
            // A null code counts as empty, and single quotes are doubled before the code is placed
            // in the SQL literal.
            string dptCode = (pdptCode ?? "").Replace("'", "''");
            string strSELECT = "dptCode AS value, dptCode + ' ' + dptName AS text";
            // With an empty code the second test compares two empty literals and is true, so every
            // department is returned. Otherwise only the matching code passes, e.g. "A1" gives
            // "AND (dptCode='A1' OR 'A1'='')". The text column is the code, a space and the name,
            // and rows are sorted by value.
            string strWHERE = "AND (dptCode='"+dptCode+"' OR '"+ dptCode +"'='')" + Environment.NewLine;

            return SelectAnyData(strSELECT, strWHERE, "value");
        }
        /// <summary>
        /// 取得所有部門代號代碼資料表
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectDDLData()
        {
            // Passing an empty code lists every department.
            return SelectDDLData(string.Empty);
        }

        #endregion
    }
}
