/*
 * Retrieves a single message template by number, running the query in a transaction scope and
 * returning its table, or rethrowing the query's exception.
 */
using System;

using System.Data;
using System.Transactions;

using DB.Message.DAT;

namespace BL.Message.BIZ
{
    public class BLMmsMsgTemplate
    {
        /// <summary>
        /// メッセージテンプレートテーブルから指定したデータを取得する
        /// </summary>
        /// <param name="pMmtNo">メッセージテンプレート番号</param>
        /// <returns>メッセージ取得用DataTable</returns>
        public static DataTable SelectData(int pMmtNo)
        {
            DataTable dt = null;

            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // メッセージテンプレートテーブルからデータを取得する
                    dt = SQL.mmsMsgTemplate.SelectData(pMmtNo);
                    // dt is assigned only in the try, so if the query fails the method exits by
                    // the rethrow and never returns the null initial value.
                    ts.Complete();
                }
                catch (Exception)
                {
                    throw;
                }
            }

            return dt;
        }
    }
}
