/*
 * Passes insert, update, select, report and numbering calls for basTrialAssess to
 * DB.Emp.DAT.SQL.basTrialAssess unchanged. Insert and update each have two forms: one makes its
 * own null connection and transaction references, and the other takes the caller's by reference so
 * several calls can share them. Most methods rewrap failures in a new Exception holding only the
 * message, while GetNewTrlNo and SelectEmpPostponeDT let the original exception through.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace BL.Emp.BIZ.CRUD
{
    public class basTrialAssess
    {
        #region Insert 不同Connection
        /// <summary>Insert basTrialAssess</summary>
        public static void InsertbasTrialAssessDT(DataTable dt)
        {
            // Both start as null and are passed by reference, so whatever the data layer stores in
            // them stays inside this method and is never returned to a caller.
            SqlConnection conn = null;
            SqlTransaction tran = null;

            try
            {
                DB.Emp.DAT.SQL.basTrialAssess.InsertbasTrialAssessDT(dt, ref conn, ref tran);
            }
            catch (Exception ex)
            {
                // Only ex.Message survives; the exception type, inner exception and stack trace
                // are dropped, so callers can catch nothing more specific than Exception.
                throw new Exception(ex.Message);
            }
        }
        #endregion
        #region Insert 同一個Connection
        /// <summary>
        /// Insert basTrialAssess
        /// </summary>
        public static void InsertbasTrialAssessDT(DataTable dt, ref SqlConnection conn, ref SqlTransaction tran)
        {
            try
            {
                // Because conn and tran are ref, a connection or transaction the data layer
                // assigns comes back to the caller, who can pass the same pair to the next insert
                // or update.
                DB.Emp.DAT.SQL.basTrialAssess.InsertbasTrialAssessDT(dt, ref conn, ref tran);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        #endregion

        #region Update 不同Connection
        /// <summary>Update basTrialAssess</summary>
        public static void UpdatebasTrialAssessDT(DataTable dt)
        {
            // As in the single-call insert, these locals last only for this call, so the update
            // cannot be joined with other work.
            SqlConnection conn = null;
            SqlTransaction tran = null;

            try
            {
                DB.Emp.DAT.SQL.basTrialAssess.UpdatebasTrialAssessDT(dt, ref conn, ref tran);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        #endregion
        #region Update 同一個Connection
        /// <summary>Update basTrialAssess</summary>
        public static void UpdatebasTrialAssessDT(DataTable dt, ref SqlConnection conn, ref SqlTransaction tran)
        {
            try
            {
                DB.Emp.DAT.SQL.basTrialAssess.UpdatebasTrialAssessDT(dt, ref conn, ref tran);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        #endregion

        #region Select basTrialAssess
		/// <summary>
        /// 取得 basTrialAssess 
        /// </summary>
        public static DataTable SelectbasTrialAssessDT(string strWhereTxt)
        {
            try
            {
                return DB.Emp.DAT.SQL.basTrialAssess.SelectbasTrialAssessDT(strWhereTxt);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// 取得 basTrialAssess 
        /// </summary>
        public static DataTable SelectbasTrialAssessDT(string formYearMon, string empCode)
        {
            try
            {
                return DB.Emp.DAT.SQL.basTrialAssess.SelectbasTrialAssessDT(formYearMon, empCode);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// 取得 basTrialAssess 
        /// </summary>
        public static DataTable SelectbasTrialAssessPageDT(string strWhereTxt, int BRowID, int ERowID, Dictionary<string, string> dc,string strShowPostponeFlag)
        {
            try
            {
                // All five arguments, including the BRowID to ERowID row window, go to the data
                // layer untouched.
                return DB.Emp.DAT.SQL.basTrialAssess.SelectbasTrialAssessPageDT(strWhereTxt, BRowID, ERowID, dc, strShowPostponeFlag);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }


        /// <summary>
        /// 取得 basTrialAssess 
        /// </summary>
        public static DataTable RptbasTrialAssessDT(string formYearMon, string empCode, string trlNo)
        {
            try
            {
                return DB.Emp.DAT.SQL.basTrialAssess.RptbasTrialAssessDT(formYearMon, empCode, trlNo);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        #endregion

        #region GetNewTrlNo
        /// <summary>
        /// 取得最後一次考核次數
        /// </summary>
        public static int GetNewTrlNo(string empCode)
        {
            // No try block here, so a data-layer exception reaches the caller with its original
            // type and stack trace.
            return DB.Emp.DAT.SQL.basTrialAssess.GetNewTrlNo(empCode);
        }
        #endregion

        #region Select SelectEmpPostponeDT
        /// <summary>
        /// 取得 SelectEmpPostponeDT
        /// </summary>
        public static DataTable SelectEmpPostponeDT(string empCode)
        {
            try
            {
                return DB.Emp.DAT.SQL.basTrialAssess.SelectEmpPostponeDT(empCode);
            }
            catch
            {
                // A bare throw rethrows the same exception with its stack trace intact, unlike the
                // wrapping catches above, so this block behaves as if there were no try at all.
                throw;
            }
        }
        #endregion

    }
}
