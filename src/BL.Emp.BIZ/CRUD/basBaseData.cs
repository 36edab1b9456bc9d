/*
 * Returns the basic personal data table straight from the data layer's SQL.basBaseData query.
 */
using System.Data;
using System.Transactions;
using DB.Emp.DAT;
using Sys.BusinessLayer.Info;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// 基本資料檔　人身部份(其中一小段單筆)
    /// </summary>
    public class basBaseData
    {
        #region basBaseData CURD

        /// <summary>
        /// 取得基本資料表
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectBasBaseDataDT()
        {
            try
            {
                // Exceptions from the query propagate unchanged, because the catch only rethrows.
                return SQL.basBaseData.SelectBasBaseDataDT();
            }
            catch
            {
                throw;
            }
        }
        #endregion
    }
}
