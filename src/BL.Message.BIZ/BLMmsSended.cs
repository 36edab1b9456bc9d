/*
 * Reads and records delivered messages. One method loads a sent message by year and number; the
 * other stores a table of edited rows in the delivered-message table, each inside its own
 * transaction scope.
 */
using System;

using System.Data;
using System.Transactions;

using DB.Message.DAT;

namespace BL.Message.BIZ
{
    public class BLMmsSended
    {
        /// <summary>
        /// 配信済みメッセージテーブルからデータを取得する
        /// </summary>
        /// <returns>メッセージ取得用DataTable</returns>
        public static DataTable SelectData(int pMsmYear, int pMsmNo)
        {
            DataTable dt = null;

            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // 配信済みメッセージテーブルからデータを取得する
                    dt = SQL.mmsSended.SelectData(pMsmYear, pMsmNo);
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
        /// 配信データ登録
        /// </summary>
        /// <param name="pDt">編集データ</param>
        public static void InsertData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // Each row is inserted in order within the same scope; a failure on any row
                    // skips Complete, so work enlisted in the scope is rolled back rather than
                    // left half stored.
                    foreach (DataRow drS in pDt.Rows)
                    {
                        // 配信済みメッセージテーブルへの登録
                        SQL.mmsSended.InsertData(drS);
                    }
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
    }
}
