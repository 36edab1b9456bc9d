/*
 * Runs the data-layer class-code update inside a TransactionScope, so the work commits only when
 * no exception is thrown, and returns the count the data layer reports.
 */
using System;
using System.Collections.Generic;

using System.Data.SqlClient;
using System.Transactions;

using DB.Emp.DAT.SQL;
using BL.Emp.BIZ.DataModel;

using MyLibrary;

namespace BL.Emp.BIZ.CRUD
{
    /// <summary>
    /// basEmployee公用屬性與方法。
    /// </summary>
    public partial class basEmployee
    {
        #region UPDATE

        /// <summary>
        /// 執行Update
        /// </summary>
        /// <param name="pDty"></param>
        /// <returns></returns>
        public static int UpdateClassCodeData(System.Collections.Generic.Dictionary<string, object> pDty)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {
                    // A null dictionary skips the data call, but the scope still completes and the
                    // method returns 0.
                    if (pDty != null)
                    {
                        intResult += DB.Emp.DAT.SQL.basEmployee.UpdateClassCodeData(pDty);
                    }

                    // This is reached only if the update did not throw.
                    scope.Complete();
                }
                catch (Exception ex)
                {
                    // Rethrowing leaves the scope uncompleted, so disposing it rolls the
                    // transaction back.
                    throw;
                }

                return intResult;
            }

        }
        #endregion UPDATE

    }
}
