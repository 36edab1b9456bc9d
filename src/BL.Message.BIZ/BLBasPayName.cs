/*
 * Looks up pay-name rows for each given pay code and combines them into one DataTable. All lookups
 * run inside a single ambient transaction, which commits only after every lookup has succeeded.
 */
using System;
using System.Data;
using System.Transactions;

using DB.Message.DAT;

namespace BL.Message.BIZ
{
    public class BLBasPayName
    {
        /// <summary>
        /// 指定した給与コードの給与名称・適用期間テーブルのデータの取得
        /// </summary>
        /// <param name="pPayCode">給与データ</param>
        /// <returns>給与名称テーブルのデータ</returns>
        public static DataTable SelectData(string[] pPayCode)
        {
            using (TransactionScope ts = new TransactionScope())
            {
                try
                {
                    // 検索結果格納用DataTableの作成
                    DataTable resultDt = new DataTable();

                    // DB処理結果DataTable
                    DataTable payNameDt = null;

                    // String配列の各要素に対して
                    foreach (string payCode in pPayCode)
                    {
                        // Each call returns a separate table. Merge copies its schema into the
                        // empty result on the first pass and appends its rows, so an empty code
                        // array yields a table with no columns or rows.
                        payNameDt = SQL.basPayName.SelectData(payCode);
                        // 検索結果をマージ
                        resultDt.Merge(payNameDt);
                    }
                    ts.Complete();

                    return resultDt;
                }
                catch (Exception)
                {
                    throw;
                }
            }
        }
    }
}
