/*
 * Sets up and tears down budget check configuration rows in the chkActBgtCode table for the
 * session's default year. Two initialisers copy every outlay row returned for that year into new
 * configuration rows; one fills the plain outlay code columns and the other fills the PN columns.
 * The insert and delete methods act on only the first row of a caller-supplied table, checking for
 * a unique match first. Each method runs inside a TransactionScope, so an exception before
 * Complete leaves the scope's work uncommitted.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Transactions;

using BL.Budget.BIZ;
using ToolsFun;
using MyLibrary;

using Sys.BusinessLayer.Info;


namespace BL.Budget.BIZ
{
    public class BLBudget
    {
        /// <summary>
        /// Creates one configuration row per outlay row returned for the default year, with the
        /// outlay code in chkOulCode and the PN code columns left empty.
        /// </summary>
        public static void InitCheckOverBgtConfigDataByOutlayCode()
        {
            using (TransactionScope ts = new TransactionScope())
            {
                SqlConnection conn = MsDbFun.NewConn();
                conn.Open();
                // The explicit SqlTransaction exists mainly so GetDbTableYearInc can run its
                // sequence lookup on this same connection and transaction, passed by ref.
                SqlTransaction tx = conn.BeginTransaction();
                try
                {
                    DataTable dt, dtGrd;
                    int chsNo;
                    DataRow vdr;

                    dt = CRUD.chkActBgtCode.SelectInitialByOutlayCodeData(SysSessions.default_Year);
                    // Null or empty results skip the loop, but the transaction is still committed,
                    // so the call succeeds and writes nothing.
                    if ((dt != null) && (dt.Rows.Count > 0))
                    {
                        // Gives an empty table whose schema is used only to build rows with
                        // NewRow; the rows are never added to it and go straight to InsertDataV2.
                        dtGrd = CRUD.chkActBgtCode.SelectEmptyDataByStringType();
                        foreach (DataRow dr in dt.Rows)
                        {
                            // Called once per source row with an increment of 1, so three outlay
                            // rows mean three calls and three distinct chsNo values, each paired
                            // with chkNo 1.
                            chsNo = MsDbFun.GetDbTableYearInc("chkActBgtCode", "codCodeVer", SysSessions.default_Year
                                    , "chsNo", 1, false
                                    , ref conn, ref tx);

                            vdr = dtGrd.NewRow();
                            vdr["codCodeVer"] = dr["codCodeVer"];
                            vdr["chsNo"] = chsNo;
                            vdr["chkNo"] = 1;
                            // chkOulYear is filled from codCodeVer rather than from a separate
                            // year column in the source row.
                            vdr["chkOulYear"] = dr["codCodeVer"];
                            // DBNull here and an empty string in the PN columns mark this row as
                            // keyed by the plain outlay code, which is the reverse of the PN
                            // initialiser.
                            vdr["chkPlanCode"] = DBNull.Value;
                            vdr["chkOulCode"] = dr["oulOutlayCode"];
                            vdr["chkPlanCodePN"] = "";
                            vdr["chkOulCodePN"] = "";
                            vdr["chkAutoSaveFlag"] = 1;
                            CRUD.chkActBgtCode.InsertDataV2(vdr);
                        }
                    }
                    tx.Commit();
                    ts.Complete();
                }
                catch (Exception ex)
                {
                    // The rollback runs before the exception is rethrown; the scope is then
                    // disposed without Complete, so its ambient transaction is also not committed.
                    tx.Rollback();
                    throw;
                }
                finally
                {
                    conn.Close();
                }
            }
        }
        /// <summary>
        /// Mirrors the method above, but the outlay code goes into chkOulCodePN and the plain code
        /// columns are set to empty strings.
        /// </summary>
        public static void InitCheckOverBgtConfigDataByOutlayCodePN()
        {
            using (TransactionScope ts = new TransactionScope())
            {
                SqlConnection conn = MsDbFun.NewConn();
                conn.Open();
                SqlTransaction tx = conn.BeginTransaction();
                try
                {
                    DataTable dt, dtGrd;
                    int chsNo;
                    DataRow vdr;

                    dt = CRUD.chkActBgtCode.SelectInitialByOutlayCodePNData(SysSessions.default_Year);
                    if ((dt != null) && (dt.Rows.Count > 0))
                    {
                        dtGrd = CRUD.chkActBgtCode.SelectEmptyDataByStringType();
                        foreach (DataRow dr in dt.Rows)
                        {
                            chsNo = MsDbFun.GetDbTableYearInc("chkActBgtCode", "codCodeVer", SysSessions.default_Year
                                    , "chsNo", 1, false
                                    , ref conn, ref tx);

                            vdr = dtGrd.NewRow();
                            vdr["codCodeVer"] = dr["codCodeVer"];
                            vdr["chsNo"] = chsNo;
                            vdr["chkNo"] = 1;
                            vdr["chkOulYear"] = dr["codCodeVer"];
                            vdr["chkPlanCode"] = "";
                            vdr["chkOulCode"] = "";
                            vdr["chkPlanCodePN"] = DBNull.Value;
                            vdr["chkOulCodePN"] = dr["oulOutlayCode"];
                            vdr["chkAutoSaveFlag"] = 1;
                            CRUD.chkActBgtCode.InsertDataV2(vdr);
                        }
                    }
                    tx.Commit();
                    ts.Complete();
                }
                catch (Exception ex)
                {
                    tx.Rollback();
                    throw;
                }
                finally
                {
                    conn.Close();
                }
            }
        }
        /// <summary>
        /// Inserts the first row of pDt as a new configuration entry and throws if a row with the
        /// same unique key already exists.
        /// </summary>
        public static void InsertCheckOverBgtConfigData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                SqlConnection conn = MsDbFun.NewConn();
                conn.Open();
                SqlTransaction tx = conn.BeginTransaction();
                try
                {
                    if ((pDt != null) && (pDt.Rows.Count > 0))
                    {
                        DataRow configRow = pDt.Rows[0];
                        // chsNo is overwritten before the key is built, so the uniqueness check
                        // and the insert both use the newly drawn number.
                        configRow["chsNo"] = MsDbFun.GetDbTableYearInc("chkActBgtCode", "codCodeVer", SysSessions.default_Year
                                , "chsNo", 1, false
                                , ref conn, ref tx);
                        BL.Budget.BIZ.DataModel.chkActBgtCode configKey
                            = new BL.Budget.BIZ.DataModel.chkActBgtCode();
                        configKey.SetValue(configRow);

                        DataTable dt;
                        dt = CRUD.chkActBgtCode.SelectDataByUnique(configKey);
                        if ((dt != null) && (dt.Rows.Count > 0))
                        {
                            // Throwing here passes through the catch, which rolls back the
                            // transaction, so the chsNo just drawn is not committed.
                            throw new Exception("此預算已經是管制項目，不用再設定！");
                        }
                            
                        CRUD.chkActBgtCode.InsertData(configRow);
                    }
                    tx.Commit();
                    ts.Complete();
                }
                catch (Exception ex)
                {
                    tx.Rollback();
                    throw;
                }
                finally
                {
                    conn.Close();
                }
            }
        }
        /// <summary>
        /// Unlike the other methods, this one opens no connection of its own and relies only on the
        /// TransactionScope around the CRUD calls.
        /// </summary>
        public static void DeleteCheckOverBgtConfigData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    if ((pDt != null) && (pDt.Rows.Count > 0))
                    {
                        DataRow configRow = pDt.Rows[0];
                        BL.Budget.BIZ.DataModel.chkActBgtCode configKey
                            = new BL.Budget.BIZ.DataModel.chkActBgtCode();
                        configKey.SetValue(configRow);

                        DataTable dt;
                        dt = CRUD.chkActBgtCode.SelectDataByUnique(configKey);
                        if ((dt != null) && (dt.Rows.Count > 0))
                        {
                            CRUD.chkActBgtCode.DeleteDataByUnique(configKey);
                        }
                        else
                        {
                            // Deleting a configuration that does not exist is treated as an error
                            // rather than ignored; the scope is left incomplete and the exception
                            // reaches the caller.
                            throw new Exception("此預算已經不是管制項目，不用再刪除！");
                        }
                    }
                    // Also reached when pDt is null or empty, in which case nothing is deleted and
                    // no exception is raised.
                    ts.Complete();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }
        }
    }
}
