/*
 * Wraps the data-layer codCountryData.SelectData and returns DataTables; the two shorter overloads
 * add a filter keeping only rows whose StopFlag is null or '0', and one of them also passes a
 * country code.
 */
using System.Data;

namespace BL.Emp.BIZ.CRUD
{
    public class codCountryData
    {
        /// <summary>
        /// Passes the select, where and order text through unchanged with no country code, so no
        /// StopFlag filter is added.
        /// </summary>
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.codCountryData.SelectData(pSELECT, pWHERE, pORDER, null);
        }

        /// <summary>
        /// 取國籍資料檔列表。
        /// </summary>
        /// <returns>國籍資料檔</returns>
        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.codCountryData.SelectData(null, "AND ISNULL(A.StopFlag, '0')='0'", null, null);
        }

        /// <summary>
        /// 讀取單一國籍資料檔
        /// </summary>
        /// <param name="pCtryCode">國籍代號。</param> 
        /// <returns>單筆國籍資料檔</returns>
        public static DataTable SelectData(string pCtryCode)
        {
            return DB.Emp.DAT.SQL.codCountryData.SelectData(null, "AND ISNULL(A.StopFlag, '0')='0'", null, pCtryCode);
        }
    }
}
