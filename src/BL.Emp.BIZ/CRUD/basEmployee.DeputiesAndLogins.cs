/*
 * Extends basEmployee with the agent drop-down list and the leave-flag update for system users.
 * The agent list starts from the employee drop-down for a department. When the payCode found for
 * the given employee passes codDepMgr.IsDepMgr, the manager list from codDepMgr is appended. The
 * leave update reads each row's empLeaveFlag, copies the row into a sysBaseUser model, and calls
 * sysBaseUser.UpdateLeaveData, all inside a transaction.
 */
using System;

using System.Data;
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
        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <param name="pempDepCode"></param>
        /// <param name="pIsContainLeave"></param>
        /// <returns></returns>
        public static DataTable SelectDDLatmAgentEmpData(string pEmpCode, string pempDepCode, bool pIsContainLeave)
        {
            // pEmpCode is not used as a filter here. The list covers the given department, or
            // every department when the code is empty, and it respects pIsContainLeave.
            DataTable dtEmp = SelectDDLData(pempDepCode, pIsContainLeave);

            DataTable dtPayName = CRUD.basPayName.SelectDataByEmpCode(pEmpCode);
            if (dtPayName != null && dtPayName.Rows.Count > 0)
            {
                DataTable dtDepMgr = new DataTable();
                // Only the first pay row's payCode is checked; when there are no pay rows, the
                // plain employee list is returned.
                string strPayCode = dtPayName.Rows[0]["payCode"].ToString();
                if (CRUD.codDepMgr.IsDepMgr(strPayCode))
                {
                    dtDepMgr = CRUD.codDepMgr.SelectDDLatmAgentEmpData(pempDepCode);
                    if (dtDepMgr != null && dtDepMgr.Rows.Count > 0)
                    {
                        // Merge adds the manager rows into dtEmp, and dtEmp is the table the
                        // method returns.
                        dtEmp.Merge(dtDepMgr);
                    }
                }
            }
            return dtEmp;
        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// /// <param name="pIsContainLeave">是否包含離職</param>
        /// <returns></returns>
        public static DataTable SelectDDLatmAgentEmpData(string pEmpCode, bool pIsContainLeave)
        {
            // An empty department code means every department.
            return SelectDDLatmAgentEmpData(pEmpCode, string.Empty, pIsContainLeave);

        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <param name="pempDepCode"></param>
        /// <returns></returns>
        public static DataTable SelectDDLatmAgentEmpData(string pEmpCode, string pempDepCode)
        {
            return SelectDDLatmAgentEmpData(pEmpCode, pempDepCode, false);
        }

        /// <summary>
        /// 下拉選單用
        /// </summary>
        /// <returns></returns>
        public static DataTable SelectDDLatmAgentEmpData(string pEmpCode)
        {
            return SelectDDLatmAgentEmpData(pEmpCode, string.Empty, false);
        }

        #region UPDATE

        /// <summary>
        /// 執行UPDATE
        /// </summary>
        /// <param name="pDt"></param>
        /// <returns></returns>
        public static int UpdateSysBaseUserLeaveData(DataTable pDt)
        {
            // Each row goes through the DataRow overload, whose own scope joins this one, so all
            // rows commit together or none do.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            intResult += UpdateSysBaseUserLeaveData(dr);
                        }
                    }

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }

                return intResult;
            }

        }


        /// <summary>
        /// 執行UPDATE
        /// </summary>
        /// <param name="pDr"></param>
        /// <returns></returns>
        public static int UpdateSysBaseUserLeaveData(DataRow pDr)
        {
            // Called on its own, this scope is the whole transaction. Called from the table
            // overload, it joins the outer scope, and only the outer Complete commits.
            using (TransactionScope scope = new TransactionScope())
            {
                int intResult = 0;

                try
                {

                    if (pDr != null)
                    {
                        // The row must have an empLeaveFlag column or the indexer throws. Its text
                        // is converted by the GetBoolean extension and passed alongside the model.
                        bool blnEmpLeaveFlag = pDr["empLeaveFlag"].ToString().GetBoolean();

                        DataModel.sysBaseUser objsysBaseUser = new DataModel.sysBaseUser();
                        // SetValue fills the model from the row's columns before the update call.
                        objsysBaseUser.SetValue(pDr);

                        intResult += CRUD.sysBaseUser.UpdateLeaveData(objsysBaseUser, blnEmpLeaveFlag);

                    }

                    scope.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }

                return intResult;
            }

        }

        #endregion UPDATE
    }
}
