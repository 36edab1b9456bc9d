/*
 * Saves bank layout settings from a DataSet into a header table, basBankDFTop, and a detail table,
 * basBankDFDetail, with each write inside a TransactionScope. InsertData writes the header rows
 * first, then the detail rows after ReFormBankDFDetail has set each field's StartPosition.
 * UpdateData calls DeleteData and then InsertData inside one outer scope. The nested scopes join
 * that outer scope, so a failed insert also undoes the delete.
 */
using System;
using System.Data;
using System.Transactions;
using MyLibrary;
using BL.Emp.BIZ.DataModel;

namespace BL.Emp.BIZ
{
    public class BLSalySettings
    {
        #region 新增

        /// <summary>
        /// 新增相關階層的資訊(含主鍵Table)
        /// </summary>
        /// <param name="pDs"></param>
        public static void InsertData(DataSet pDs)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string lvTableName = "";

                    CheckData(pDs);
                    // A table that is absent or has no rows is skipped, so a DataSet that carries
                    // only one of the two tables still inserts that one.
                    lvTableName = "basBankDFTop";
                    if (pDs.Tables.Contains(lvTableName) && pDs.Tables[lvTableName].Rows.Count > 0)
                    {
                        CRUD.basBankDFTop.InsertData(pDs.Tables[lvTableName]);
                    }

                    lvTableName = "basBankDFDetail";
                    if (pDs.Tables.Contains(lvTableName) && pDs.Tables[lvTableName].Rows.Count > 0)
                    {
                        // The detail insert uses the reordered copy from ReFormBankDFDetail, not
                        // the table that was passed in.
                        DataTable lvDt = ReFormBankDFDetail(pDs.Tables[lvTableName]);
                        CRUD.basBankDFDetail.InsertData(lvDt);
                    }
                    // If Complete is not reached, disposing the scope rolls back both inserts.
                    // Under UpdateData this call only votes to commit, and the outer scope
                    // decides.
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion 新增

        #region 修改
        /// <summary>
        /// 修改相關階層的資訊(含主鍵Table)
        /// </summary>
        /// <param name="pDs"></param>
        /// <param name="pKeys"></param>
        public static void UpdateData(DataSet pDs, basBankDFTop pKeys)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    // The delete runs first so the inserted rows replace, rather than add to, the
                    // rows stored under pKeys.BankNo.
                    DeleteData(pKeys);
                    InsertData(pDs);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion 修改

        #region 刪除

        public static void DeleteData(basBankDFTop pKeys)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string lvBankNo = pKeys.BankNo;
                    // Detail rows for the bank are removed before its header rows, the reverse of
                    // the insert order.
                    CRUD.basBankDFDetail.DeleteData(lvBankNo);
                    CRUD.basBankDFTop.DeleteData(lvBankNo);
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion 刪除

        #region 系統自定義方法

        /// <summary>
        /// 整理區塊
        /// </summary>
        public static DataTable ReFormBankDFDetail(DataTable pDt)
        {
            DataView lvDV = pDt.DefaultView;
            // Rows are grouped by RowPosition and kept in OrderNo order within each group, so
            // offsets build up in field order.
            lvDV.Sort = "RowPosition, OrderNo";

            int lvStartPos = 0;
            for (int i = 0; i < lvDV.Count; i++)
            {
                if (i-1 > -1)
                {
                    if (lvDV[i]["RowPosition"].ToString() != lvDV[i-1]["RowPosition"].ToString())
                    {        
                        // A new RowPosition starts a new line of fields, so the offset resets to
                        // 0.
                        lvDV[i]["StartPosition"] = 0;
                    }
                    else
                    {
                        // Each field starts where the previous field on the same row ended. For
                        // example, sizes 5 and 3 give starts of 0, 5 and then 8.
                        lvDV[i]["StartPosition"] = lvStartPos + lvDV[i-1]["FieldSize"].ToString().GetInt();
                    }
                }
                else
                {
                    lvDV[i]["StartPosition"] = lvStartPos;
                }

                lvStartPos = lvDV[i]["StartPosition"].ToString().GetInt();
            }
            // StartPosition was written through the view into pDt's own rows. ToTable returns a
            // copy of those rows in sorted order.
            return lvDV.ToTable();
        }

        /// <summary>
        /// 檢查資料
        /// </summary>
        /// <returns></returns>
        public static void CheckData(DataSet pDs)
        {
            using (TransactionScope scope = new TransactionScope())
            {
                try
                {
                    string lvMsg = "";

                    if (!string.IsNullOrEmpty(lvMsg))
                    {
                        throw new Exception(lvMsg);
                    }
                    scope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion
    }
}
