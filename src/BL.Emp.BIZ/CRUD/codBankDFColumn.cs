/*
 * Reads and maintains the transfer-format column settings that define bank file fields, passing
 * each call to the data layer's SQL.codBankDFColumn. Reads take optional select, where and order
 * text, or a single column code. The search helper turns page filters into LIKE clauses. Inserts,
 * updates and deletes each run in their own TransactionScope, so an exception from any row rolls
 * back the whole batch.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// 轉帳格式欄位設定檔作業
    /// </summary>
    public class codBankDFColumn
    {
        #region codBankDFColumn CURD
        /// <summary>
        /// 取得轉帳格式欄位資料
        /// </summary>
        /// <param name="pSELECT">要顯示的欄位,一定要寫所有資料查詢</param>
        /// <param name="pWHERE">檢索條件</param>
        /// <param name="pORDER">排序欄位</param>
        /// <returns></returns>
        public static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            // The select, where and order text go to the data layer as given, with no column code.
            return DB.Emp.DAT.SQL.codBankDFColumn.SelectData(pSELECT, pWHERE, pORDER, null);
        }
        /// <summary>
        /// 取得轉帳格式欄位資料
        /// </summary>
        /// <param name="pcbcCode">銀行格式欄位代碼</param>
        /// <returns></returns>
        public static DataTable SelectData(string pcbcCode)
        {
            // Only the column code is passed, so the lookup is by cbcCode alone.
            return DB.Emp.DAT.SQL.codBankDFColumn.SelectData(null, null, null, pcbcCode);
        }

        /// <summary>
        /// 取得該資料表的全部資料
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.codBankDFColumn.SelectData(null, null, null, null);
        }
        /// <summary>
        /// 依搜尋條件檢索並取回屬於單筆的修改狀態的DataSet/DataTable資料表
        /// </summary>
        /// <param name="pSearchValue">搜尋條件Dictionary</param>
        /// <returns></returns>
        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // A null or empty dictionary yields an empty filter, so every row is returned.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), null);
        }
        /// <summary>
        ///建立空結構COLUMN定義的DATATABLE
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyData()
        {
            // The always-false condition returns no rows but keeps the table's columns, giving an
            // empty table to fill.
            return SelectAnyData(null, "AND 1=2", null);
        }
        /// <summary>
        /// 只允許String用途
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectEmptyDataByStringType()
        {
            // Retyping every column to string works because the table is empty; a DataColumn's
            // DataType cannot be changed once the column holds data.
            DataTable dt = SelectEmptyData();

            foreach(DataColumn dr in dt.Columns)
            {
                dr.DataType = typeof(System.String);
            }
            return dt;
        }

        /// <summary>
        /// 依Dictionary<頁面檢索元件名稱, 資料表欄名>回傳檢索用之WHERE條件式
        /// </summary>
        /// <param name="pSearchValue">搜尋條件Dictionary</param>
        /// <returns></returns>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            // Only non-empty values for cbcCode, cbcName and cbcField add clauses; any other key
            // is ignored.
            string queryStr = "";
            string key = "";
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                key = "cbcCode";  // 銀行格式欄位代碼
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    // Each value becomes a contains-match with single quotes doubled, e.g. "01"
                    // gives "AND A.cbcCode LIKE '%01%' ". Every clause starts with AND and ends
                    // with a newline, so clauses can be chained.
                    queryStr += "AND A.cbcCode LIKE '%" + pSearchValue[key].Replace("'", "''") + "%' " + Environment.NewLine;
                }
                key = "cbcName";  // 欄位名稱
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    queryStr += "AND A.cbcName LIKE '%" + pSearchValue[key].Replace("'", "''") + "%' " + Environment.NewLine;
                }
                key = "cbcField";  // GD資料檔欄位名稱
                if (pSearchValue.ContainsKey(key) && !string.IsNullOrEmpty(pSearchValue[key]))
                {
                    queryStr += "AND A.cbcField LIKE '%" + pSearchValue[key].Replace("'", "''") + "%' " + Environment.NewLine;
                }
            }
            return queryStr;
        }
        /// <summary>
        /// 新增一筆時要寫入資料庫執行的程式碼
        /// </summary>
        /// <returns></returns>
        public static int InsertData(DataTable pDt)
        {
            //設定為交易模式
            using (TransactionScope ts = new TransactionScope())
            {
                // rowsAffected adds up the count the data layer returns for each row. A null table
                // inserts nothing, still completes and returns 0.
                int rowsAffected = 0;
                try
                {
                    //執行新增
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            rowsAffected += DB.Emp.DAT.SQL.codBankDFColumn.InsertData(dr);
                        }
                    }
                    //執行至此沒發生錯誤即進行認可交易的動作
                    ts.Complete();
                }
                catch (Exception)
                {
                    // Rethrowing leaves the scope uncompleted, so its work is rolled back when the
                    // using block disposes it.
                    throw;
                }
                return rowsAffected; //回傳實際更新筆數
            }
        }

        /// <summary>
        /// 刪除銀行格式欄位資料
        /// </summary>
        /// <param name="pcbcCode">銀行格式欄位代碼</param>
        /// <returns></returns>
        public static int DeleteData(string pcbcCode)
        {
            //設定為交易模式
            using (TransactionScope ts = new TransactionScope())
            {
                // Returns the count from the data layer's delete for this cbcCode.
                int rowsAffected = 0;
                try
                {
                    //執行刪除基本設定檔
                    rowsAffected = DB.Emp.DAT.SQL.codBankDFColumn.DeleteData(pcbcCode);
                    //執行至此沒發生錯誤即進行認可交易的動作
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                //回傳實際刪除筆數
                return rowsAffected;
            }
        }
        /// <summary>
        /// 編輯存檔時要寫入資料庫執行的程式碼
        /// </summary>
        /// <returns></returns>
        public static int UpdateData(DataTable pDt)
        {
            //設定為交易模式
            using (TransactionScope ts = new TransactionScope())
            {
                // Rows are updated one at a time in table order within the same transaction, and
                // their counts are summed.
                int rowsAffected = 0;
                try
                {
                    //執行更新
                    if(pDt != null)
                    {
                        foreach(DataRow dr in pDt.Rows)
                        {
                            rowsAffected += DB.Emp.DAT.SQL.codBankDFColumn.UpdateData(dr);
                        }
                    }
                    //執行至此沒發生錯誤即進行認可交易的動作
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                //回傳實際更新筆數
                return rowsAffected;
            }
        }
        #endregion
    }
}
