/*
 * Reads zip name rows through the data layer, passing null for the SELECT, WHERE and ORDER
 * fragments and filling the zip code, level and post keys by position. The single-key helpers at
 * the end reuse the wider overloads and leave the earlier keys null, so SelectDataByZipPost calls
 * the three-key form with code and level null. The (object)null casts fix which data-layer
 * overload the keyless calls bind to.
 */
using System;
using System.Data;

namespace BL.Emp.BIZ.CRUD
{
    public class codZipName
    {
        public static DataTable SelectData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.codZipName.SelectData(pSELECT, pWHERE, pORDER, (object)null);
        }

        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.codZipName.SelectData(null, null, null, (object)null);
        }

        public static DataTable SelectDataWithKey(String zipCode)
        {
            return DB.Emp.DAT.SQL.codZipName.SelectData(null, null, null, zipCode);
        }

        public static DataTable SelectDataWithKey(String zipCode, String zipLevel)
        {
            return DB.Emp.DAT.SQL.codZipName.SelectData(null, null, null, zipCode, zipLevel);
        }

        public static DataTable SelectDataWithKey(String zipCode, String zipLevel, String zipPost)
        {
            return DB.Emp.DAT.SQL.codZipName.SelectData(null, null, null, zipCode, zipLevel, zipPost);
        }

        /// <summary>
        /// 依郵遞區號種類選擇資料
        /// </summary>
        /// <param name="zipLevel"></param>
        /// <returns></returns>
        public static DataTable SelectDataByZipLevel(String zipLevel)
        {
            return SelectDataWithKey(null, zipLevel);
        }

        /// <summary>
        /// 依郵遞區號後三碼選擇資料
        /// </summary>
        /// <param name="zipPost"></param>
        /// <returns></returns>
        public static DataTable SelectDataByZipPost(String zipPost)
        {
            return SelectDataWithKey(null, null, zipPost);
        }
    }
}
