/*
 * Adds target columns to a DataTable and fills each row from paired source columns, pairing the
 * two name arrays by index, so it acts as a per-row column copy.
 */
using System;
using System.Linq;
using System.Data;

namespace BL.Message.BIZ.Base

{
    /// <summary>
    /// 业务基础方法类
    /// </summary>
    public static class BaseMethod
    {
        /// <summary>
        /// 在DataTable中复制列
        /// </summary>
        /// <param name="pSourceDt">数据源</param>
        /// <param name="pSourceColumn">原始列</param>
        /// <param name="pTargetColumn">目标列</param>
        /// <example><![CDATA[
        /// DataTable entdt = new DataTable();
        /// string[] sourcecolumn = { "EntID", "EntName" };
        /// string[] targetcolumn = { "EntID", "EntName" };
        /// entdt.CopyColumn(sourcecolumn, targetcolumn);
        /// ]]></example> 
        public static void CopyColumn(this DataTable pSourceDt, string[] pSourceColumn, string[] pTargetColumn)
        {
            // Both arrays must be non-null, because their lengths are read before any null check.
            int sourceCount = pSourceColumn.Length;
            int targetCount = pTargetColumn.Length;
            // Only the first min(length) pairs are used; for example, 3 source names and 2 target
            // names handle pairs 0 and 1.
            int actualCount = sourceCount > targetCount ? targetCount : sourceCount;
            if (pSourceDt != null)
            {
                //添加列结构
                for (int i = 0; i < actualCount; i++)
                {
                    // A target name that already exists keeps its type, but the copy loop below
                    // still overwrites its values.
                    if (!string.IsNullOrEmpty(pTargetColumn[i]) && !pSourceDt.Columns.Contains(pTargetColumn[i]))
                    {
                        if (!string.IsNullOrEmpty(pSourceColumn[i]) && pSourceDt.Columns.Contains(pSourceColumn[i]))
                        {
                            //继承列的结构
                            pSourceDt.Columns.Add(pTargetColumn[i], pSourceDt.Columns[pSourceColumn[i]].DataType);
                        }
                        else
                        {
                            // Without a usable source column, the new column gets the default
                            // string type and stays empty, because the copy loop skips that pair.
                            pSourceDt.Columns.Add(pTargetColumn[i]);
                        }
                    }
                }
                //添加数据
                foreach (DataRow row in pSourceDt.Rows)
                {
                    for (int i = 0; i < actualCount; i++)
                    {
                        if (!string.IsNullOrEmpty(pSourceColumn[i]) && pSourceDt.Columns.Contains(pSourceColumn[i]) && !string.IsNullOrEmpty(pTargetColumn[i]))
                        {
                            // If target names repeat, the later pair overwrites the earlier value
                            // in each row.
                            row[pTargetColumn[i]] = row[pSourceColumn[i]];
                        }
                    }
                }
            }
        }
    }
}
