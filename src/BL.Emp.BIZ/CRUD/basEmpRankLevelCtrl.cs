/*
 * Hands select, insert and delete calls for basEmpRankLevelCtrl straight to
 * DB.Emp.DAT.SQL.basEmpRankLevelCtrl. Each failure is rethrown as a new Exception carrying only
 * the message. Insert is the only method that changes data: it rescales rlcRate and sends rows one
 * at a time.
 */
using System;
using System.Data;

namespace BL.Emp.BIZ.CRUD
{
    public class basEmpRankLevelCtrl
    {
        #region Select basEmpRankLevelCtrlDT
        /// <summary>
        /// 取得 basEmpRankLevelCtrlDT
        /// </summary>
        public static DataTable SelectbasEmpRankLevelCtrlDT(string strSelectTxt, string strWhereTxt,
                                                      string strOrderTxt)
        {
            try
            {
                return DB.Emp.DAT.SQL.basEmpRankLevelCtrl.SelectbasEmpRankLevelCtrlDT(strSelectTxt, strWhereTxt, strOrderTxt);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        #endregion
        #region Insert basEmpRankLevelCtrlDT

        /// <summary>
        /// 新增 basEmpRankLevelCtrlDT
        /// </summary>
        public static void InsertbasEmpRankLevelCtrlDT(DataTable dt)
        {
            // Clone copies columns and constraints but no rows, giving an empty table with the
            // same schema in which each row can be sent by itself.
            DataTable toDT = dt.Clone();
            double dbTemp = 0;
            foreach (DataRow dr in dt.Rows)
            {
                // When rlcRate does not parse, TryParse sets dbTemp to 0, so empty or non-numeric
                // rates fall through the check below unchanged.
                double.TryParse(dr["rlcRate"].ToString(), out dbTemp);
                if (dbTemp > 0)
                {
                    // A positive rate is read as a percentage, e.g. 12.5 becomes 0.125; this
                    // writes into the caller's own row before it is copied.
                    dr["rlcRate"] = dbTemp / 100;
                }
                try
                {
                    toDT.ImportRow(dr);
                    DB.Emp.DAT.SQL.basEmpRankLevelCtrl.InsertbasEmpRankLevelCtrlDT(toDT);
                    // Clearing after each insert keeps toDT at exactly one row, so every
                    // data-layer call receives only the current row.
                    toDT.Rows.Clear();
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.Message);
                }
            }
        }
        #endregion

        #region Delete basEmpRankLevelCtrlDT
        /// <summary>
        /// 刪除 basEmpRankLevelCtrlDT
        /// </summary>
        public static void DeletebasEmpRankLevelCtrlDT(string strWhereTxt)
        {
            try
            {
                DB.Emp.DAT.SQL.basEmpRankLevelCtrl.DeletebasEmpRankLevelCtrlDT(strWhereTxt);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }
        #endregion

    }
}
