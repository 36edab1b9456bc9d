/*
 * Reads salary income detail records through the data layer and lists the distinct income years
 * for dropdown binding.
 */
using System.Data;
using System.Transactions;
using DB.Emp.DAT;
using Sys.BusinessLayer.Info;
using MyLibrary;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// 薪資所得明細檔作業
    /// </summary>
    public class basIncomeTaxDetail
    {
        #region basIncomeTaxDetail CURD

        /// <summary>
        /// 薪資所得明細檔
        /// </summary>
        /// <param name="pSELECT">要顯示的欄位,一定要寫所有資料查詢</param>
        /// <param name="pWHERE">檢索條件</param>
        /// <param name="pORDER">排序欄位</param>
        /// <returns></returns>
        public static DataTable SelectCustomData(string pSELECT, string pWHERE, string pORDER)
        {
            return SQL.basIncomeTaxDetail.SelectData(pSELECT, pWHERE, pORDER, null, null, null, null);
        }

        #endregion

        #region for DropdownList select binding

        /// <summary>
        /// basIncomeTaxDetail 取出所有年份資料
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectYear()
        {
            // The first four characters of IncomYearMon give the Western year, and that year minus
            // 1911 gives the second label. For example, "202303" yields "2023" and "112". DISTINCT
            // with descending order lists each year once, newest first.
            string selectStr = "DISTINCT SUBSTRING(IncomYearMon, 1, 4) AS IncomYear, "
                             + "CAST((SUBSTRING(IncomYearMon, 1, 4)-1911) AS VARCHAR) AS IncomYearChinese";

            return SelectCustomData(selectStr, null, "IncomYear DESC");
        }
        #endregion
    }
}
