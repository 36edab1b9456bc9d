/*
 * Reads basInsPayData rows by three key values and runs the data layer's UpdateRemitData on each
 * row of a table inside one transaction.
 */
using System;
using System.Data;
using System.Transactions;
using DB.Emp.DAT.SQL;

namespace BL.Emp.BIZ.CRUD
{
	public class basInsPayData
	{
        #region SelectData
        /// <summary>SELECT 依查詢SQL(險別參加起訖異動檔)</summary>
        /// <param name="pYearMon">處理年月</param>
        /// <returns>DataTable</returns>
        public static DataTable SelectData(string pYearMon, string pInsKind, string pInsMID)
        {
            return DB.Emp.DAT.SQL.basInsPayData.SelectData(null, null, null, pYearMon, pInsKind, pInsMID);
        }

        #endregion

        public static int UpdateRemitData(DataTable pDt)
        {
            // If any row update throws, Complete is skipped and disposing the scope rolls back
            // every update made so far.
            using (TransactionScope transaction = new TransactionScope())
            {
                int _Count = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            _Count += DB.Emp.DAT.SQL.basInsPayData.UpdateRemitData(dr);
                        }
                    }
                    transaction.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
                // Returns the sum of the per-row counts from the data layer; a null table yields 0
                // and still completes the empty scope.
                return _Count;
            }
        }
	}
}
