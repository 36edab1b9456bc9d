/*
 * Sends a WHERE text built by the caller to the data layer's trial-period employee list query and
 * returns the resulting table. If the call fails, the error is rethrown as a plain Exception that
 * carries only the original message.
 */
using System;

using System.Data;
using System.Data.SqlClient;
using System.Transactions;

using DB.Emp.DAT.SQL;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ
{
    public class BLRptTrialEmpList
    {
        /// <summary>
        /// 以SQL列表試用期員工資料
        /// </summary>
        /// <param name="strWhereTxt">where條件字串</param>
        /// <returns></returns>
        public static DataTable GetTrialEmpListDT(string strWhereTxt)
        {
            try
            {
                return DB.Emp.DAT.SQL.RptTrialEmpList.GetTrialEmpListDT(strWhereTxt);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }           
    }
}
