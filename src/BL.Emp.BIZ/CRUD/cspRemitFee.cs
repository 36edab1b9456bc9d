using System.Data;
using System.Transactions;

namespace BL.Emp.BIZ.CRUD
{   
    /// <summary>
    ///  轉帳銀行代號與銀行機構的手續費
    /// </summary>
    public class cspRemitFee
    {

        #region cspRemitFee CURD
        /// <summary>
        /// 轉帳手續費資料取得與檢索
        /// </summary>
        /// <param name="pSELECT">要顯示的欄位,一定要寫所有資料查詢</param>
        /// <param name="pWHERE">檢索條件</param>
        /// <param name="pORDER">排序欄位</param>
        /// <returns></returns>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            // The account and payee bank keys are passed as null, so no single-fee lookup is done.
            return DB.Emp.DAT.SQL.cspRemitFee.SelectData(pSELECT, pWHERE, pORDER, null , null);
        }
        /// <summary>
        /// 取得單筆銀行手續費
        /// </summary>
        /// <param name="pAccNo">轉帳銀行代號</param>
        /// <param name="pBillBankNo">被轉帳的銀行代號</param>
        /// <returns></returns>
        public static DataTable SelectData(string pAccNo, string pBillBankNo)
        {
            // Returns the fee row for a paying account and payee bank pair. An empty result makes
            // BLSaly fall back to cspAccNo.
            return DB.Emp.DAT.SQL.cspRemitFee.SelectData(null, null, null, pAccNo, pBillBankNo);
        }
        #endregion
    }
}
