/*
 * Reads one message by year and number, and stores edited message rows. Each operation is wrapped
 * in a transaction scope that commits only after its database work finishes without an exception.
 */
using System;

using System.Data;
using System.Transactions;

using DB.Message.DAT;


namespace BL.Message.BIZ
{
    public class BLMmsMessage
    {
        /// <summary>
        /// メッセージテーブルからデータを取得する
        /// </summary>
        /// <returns>メッセージ取得用DataTable</returns>
        public static DataTable SelectData(int pMsmYear, int pMsmNo)
        {
            DataTable dt = null;

            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // メッセージテーブルからデータを取得する
                    dt = SQL.mmsMessage.SelectData(pMsmYear, pMsmNo);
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
        /// 編集データ登録
        /// </summary>
        /// <param name="pDt">配信データ</param>
        public static void InsertData(DataTable pDt)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // Rows are inserted one at a time in table order; if one insert throws,
                    // Complete is skipped and disposing the scope aborts the transaction, so rows
                    // already enlisted in it are rolled back too. An empty table runs no inserts
                    // and commits nothing.
                    foreach (DataRow drD in pDt.Rows)
                    {
                        //メールデータの登録
                        SQL.mmsMessage.InsertData(drD);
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
