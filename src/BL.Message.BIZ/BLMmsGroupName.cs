/*
 * Fetches the per-employee delivery list for a delivery group as of a stop date, with an overload
 * that fills in today's date. The query runs inside its own transaction scope.
 */
using System;

using System.Data;
using System.Transactions;

using DB.Message.DAT;

namespace BL.Message.BIZ
{
    public class BLMmsGroupName
    {
        /// <summary>
        /// 指定社員ごとの配信先一覧データの取得
        /// </summary>
        /// <param name="pMsgGroupNo">配信先グループ番号</param>
        /// <param name="pMsgStopDate">配信停止日</param>
        /// <returns>社員ごとの配信先一覧データ</returns>
        public static DataTable SelectMailListData(int pMsgGroupNo, string pMsgStopDate)
        {
            DataTable dt = null;

            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // 配信先名称テーブルから社員ごとの配信先一覧データを取得
                    dt = SQL.mmsGroupName.SelectMailListData(pMsgGroupNo, pMsgStopDate);
                    // Complete is reached only when the query returns; if it throws, the scope is
                    // disposed without it and the exception propagates unchanged.
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return dt;
        }

        /// <summary>
        /// 指定社員ごとの配信先一覧データの取得
        /// </summary>
        /// <param name="pMsgGroupNo">配信先グループ番号</param>
        /// <returns>社員ごとの配信先一覧データ</returns>
        public static DataTable SelectMailListData(int pMsgGroupNo)
        {
            // 配信先名称テーブルから社員ごとの配信先一覧データを取得
            return SelectMailListData(pMsgGroupNo, DateTime.Today.ToString("yyyy/MM/dd"));
        }
    }
}
