/*
 * Validates and saves employee training rows held in a DataSet table named basEmpTraing, passing
 * them one row at a time to the basEmpTraing data class, and formats a training report. Insert,
 * update, delete and check each run inside a TransactionScope. Nested scopes created with the
 * default option join the caller's transaction, so CheckData, and the InsertData reused by
 * UpdateData, commit or roll back together with the outer call. UpdateData replaces a group by
 * deleting it and inserting every row again, so callers send the complete group.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Transactions;

using BL.Emp.BIZ.CRUD;

namespace BL.Emp.BIZ
{
    public class BLEmpTraing
    {
        #region [ 基本資料維護 ]
        /// <summary>
        /// 新增員工訓練資料
        /// </summary>
        /// <param name="pDs"></param>
        /// <returns></returns>
        public static void InsertData(DataSet pDs)
        {
            // Leaving this block without Complete, as when CheckData or an insert throws, rolls
            // back every row inserted so far.
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    String TableName = "";
                    // Validation runs first, so a missing employee code stops the call before any
                    // row is written.
                    CheckData(pDs);

                    TableName = "basEmpTraing";
                    if (pDs.Tables.Contains(TableName))
                    {
                        // Clone copies only the schema and gives an empty buffer. Each row is
                        // imported, inserted on its own and then cleared, so the data class always
                        // receives a table with exactly one row.
                        DataTable dtOneRow = pDs.Tables[TableName].Clone();

                        foreach (DataRow dr in pDs.Tables[TableName].Rows)
                        {
                            dtOneRow.ImportRow(dr);

                            basEmpTraing.InsertData(dtOneRow);
                            dtOneRow.Rows.Clear();
                        }
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// 更新員工訓練歷程
        /// </summary>
        /// <param name="pDs"></param>
        public static void UpdateData(DataSet pDs)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    String TableName = "";
                    CheckData(pDs);

                    TableName = "basEmpTraing";
                    if (pDs.Tables.Contains(TableName) && pDs.Tables[TableName].Rows.Count > 0)
                    {
                        // The group number is read from the first row only, so all rows are taken
                        // to share it. The whole group is removed before InsertData writes the
                        // rows again.
                        basEmpTraing.DeleteData(null, pDs.Tables[TableName].Rows[0]["traGroupNo"].ToString());

                        // InsertData runs CheckData again and opens its own scope, which joins
                        // this one, so a failed insert also undoes the delete above.
                        InsertData(pDs);
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// 刪除
        /// </summary>
        /// <param name="pTraNo">訓練流水號</param>
        public static void DeleteData(string pTraNo)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    basEmpTraing.DeleteData(pTraNo);

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// 檢查
        /// </summary>
        /// <param name="pDs">Dataset</param>
        public static void CheckData(DataSet pDs)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    String TableName = "", CheckMessage = "";
                    int No = 1;

                    TableName = "basEmpTraing";
                    if (pDs.Tables.Contains(TableName) && pDs.Tables[TableName].Rows.Count > 0)
                    {
                        // Only the first row is checked, and further rows are not validated here.
                        DataRow dr = pDs.Tables[TableName].Rows[0];

                        // 員工編號不可為空白
                        if (string.IsNullOrEmpty(dr["empCode"].ToString()))
                        {
                            // Each message is prefixed with its number from No, which goes up
                            // after use. Any collected message makes the method throw with the
                            // whole text.
                            CheckMessage += No.ToString() + ".尚未選擇員工！" + Environment.NewLine;
                            No += 1;
                        }
                    }

                    if (!string.IsNullOrEmpty(CheckMessage))
                    {
                        throw new Exception(CheckMessage);
                    }

                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
        #endregion

        #region [ Report ]
        /// <summary>
        /// Returns null when the query gives no table or no rows. Otherwise it returns a copy whose
        /// 總金額 column is text with digit grouping, so 1234567 becomes 1,234,567.
        /// </summary>
        public static DataTable RptTrainging(Dictionary<String, String> pSearchValue)
        {
            DataTable rptTable = basEmpTraing.SelectRptTrainingData(pSearchValue);
            DataTable Table = null;

            if (rptTable != null && rptTable.Rows.Count > 0)
            {
                Table = rptTable.Clone(); //複製資料結構
                // The total is written back as formatted text, so its column holds text.
                Table.Columns["總金額"].DataType = typeof(string);

                foreach (DataRow Row in rptTable.Rows)
                {
                    Table.ImportRow(Row);
                    // Rows are imported in the same order as in rptTable, so the source row's
                    // index locates its copy in Table.
                    Table.Rows[rptTable.Rows.IndexOf(Row)]["總金額"] = String.Format("{0:#,0}", Row["總金額"]);
                }
            }

            return Table;
        }
        #endregion
    }
}
