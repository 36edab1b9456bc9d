/*
 * Maintains codPayFactory records through the CRUD layer, with each public operation inside a
 * TransactionScope. Insert and update follow the same order: a pre-check, the write of the
 * codPayFactory table from the DataSet, then a post-check that rejects a cpfCode held by more than
 * one record. The check methods open their own scopes with the default option, so they join the
 * caller's ambient transaction. A check that throws therefore rolls back the write made in the
 * same scope. Delete removes a record by its cpfNo key.
 */
using System;
using System.Linq;
using System.Data;
using System.Transactions;
using System.Data.SqlClient;
using ToolsFun;
using MyLibrary;
using BL.Act.WS.DataModel;
using BL.Act.WS.CRUD;






namespace BL.Act.WS
{
    public class BLPayFactory
    {  
        #region InsertData
        public static void InsertData(DataSet pDs)
        {
            // One ambient transaction covers the checks and the insert. If any step throws,
            // scope.Complete is skipped and disposing the scope undoes the write.
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string tableName = "";

                    CheckData(pDs);

                    tableName = "codPayFactory";
                    // The write is skipped when the DataSet has no codPayFactory table or the
                    // table is empty, but the post-check still runs.
                    if (pDs.Tables.Contains(tableName) && pDs.Tables[tableName].Rows.Count > 0)
                    {
                        BL.Act.WS.CRUD.codPayFactory.InsertData(pDs.Tables[tableName]);
                    }

                    // Runs after the write so the duplicate lookup sees the newly saved row. An
                    // exception here rolls the insert back.
                    CheckDataAfterChange(pDs);
                   
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion InsertData

        #region UpdateData
        public static void UpdateData(DataSet pDs, DataModel.codPayFactory pKeys)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string tableName = "";
                    
                    CheckData(pDs);

                    tableName = "codPayFactory";
                    // Follows the same check, write and check order as InsertData. Running the
                    // post-check after the update catches a code that was changed to one already
                    // in use.
                    if (pDs.Tables.Contains(tableName) && pDs.Tables[tableName].Rows.Count > 0)
                    {
                        BL.Act.WS.CRUD.codPayFactory.UpdateData(pDs.Tables[tableName]);
                    }
                    
                    CheckDataAfterChange(pDs);
                   
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion UpdateData

        #region DeleteData
        public static void DeleteData(DataModel.codPayFactory pKeys)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    // Removes the record by cpfNo alone. No duplicate check runs here, since a
                    // delete cannot add a second holder of a code.
                    BL.Act.WS.CRUD.codPayFactory.DeleteData(pKeys.cpfNo);
                   
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion DeleteData

        #region CheckData
        public static void CheckData(DataSet pDs)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string strMsg = "";
                    int iNo = 1;
                    string tableName = "";

                    if (!String.IsNullOrEmpty(strMsg))
                    {
                        throw new Exception(strMsg);
                    }

                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion CheckData

        #region CheckDataAfterChange
        public static void CheckDataAfterChange(DataSet pDs)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string strMsg = "";
                    int iNo = 1;
                    string tableName = "";

                    tableName = "codPayFactory";
                    if (pDs.Tables.Contains(tableName) && pDs.Tables[tableName].Rows.Count > 0)
                    {
                        // Only the first row's cpfCode is checked. Any further rows in the table
                        // go unverified.
                        DataRow drCodPayFactory = pDs.Tables[tableName].Rows[0];

                        string tmpKeyInfo = drCodPayFactory["cpfCode"].ToString();

                        if (!String.IsNullOrEmpty(tmpKeyInfo))
                        {
                            DataTable keyDt = BL.Act.WS.CRUD.codPayFactory.SelectExtDataByCode(tmpKeyInfo);
                            // This check runs after the write, so the saved row itself is expected
                            // among the results. One row passes; two or more mean another record
                            // holds the same code.
                            if (keyDt != null && keyDt.Rows.Count >= 2)
                            {
                                // Messages are numbered with iNo and joined by new lines, so the
                                // first problem reads "1. ...", and any further checks added here
                                // continue the sequence.
                                strMsg = strMsg + (!String.IsNullOrEmpty(strMsg) ? Environment.NewLine : string.Empty) + String.Format("{0}. 廠商代碼不可以重複！", iNo.ToString());
                                iNo++;
                            }
                        }
                    }
                    if (!String.IsNullOrEmpty(strMsg))
                    {
                        throw new Exception(strMsg);
                    }

                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion CheckDataAfterChange

    }
}
