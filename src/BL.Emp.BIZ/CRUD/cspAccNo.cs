using System.Data;
using System.Transactions;
using DB.Emp.DAT;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// 轉帳銀行代號
    /// </summary>
    public class cspAccNo
    {
        #region cspAccNo CURD

        /// <summary>
        /// 薪資轉帳銀行資料取得與檢索
        /// </summary>
        /// <param name="pSELECT">要顯示的欄位,一定要寫所有資料查詢</param>
        /// <param name="pWHERE">檢索條件</param>
        /// <param name="pORDER">排序欄位</param>
        /// <returns></returns>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            // The fourth argument, the account number, is null, so only the given clauses filter
            // the rows.
            return SQL.cspAccNo.SelectData(pSELECT, pWHERE, pORDER, null);
        }
        /// <summary>
        /// 抓取全部
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectData()
        {
            return SQL.cspAccNo.SelectData(null, null, null, null);
        }

        /// <summary>
        ///抓取明細-轉帳條件
        /// </summary>
        /// <param name="pAccNo"></param>
        /// <returns></returns>
        public static DataTable SelectData(string pAccNo)
        {
            // Detail lookup by paying account number. BLSaly uses it for the default transfer fee.
            return SQL.cspAccNo.SelectData(null, null, null, pAccNo);
        }
        #endregion
    }
}
