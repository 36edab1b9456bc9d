/*
 * Report pass-through: the caller's where text goes unchanged to the data layer's report query,
 * its DataTable is returned, and any exception is rethrown with its original stack trace.
 */
using System.Data;
using DB.Emp.DAT;

namespace BL.Emp.BIZ
{
    public class BLRptBasEmpRPData
    {

        /// <summary>
        /// 取得所有員工參數數值(報表)
        /// </summary>
        /// <returns></returns>
        public static DataTable GetBasEmpRPDataRptDT(string strWhereTxt)
        {
            try
            {
                return SQL.RptBasEmpRPData.GetBasEmpRPDataRptDT(strWhereTxt);
            }
            catch
            {
                throw;
            }
        }

    }
}
