/*
 * Reads and writes basBankDFTop rows through the DB.Emp.DAT.SQL.basBankDFTop data class, and
 * builds two fixed value/text option lists in memory. Reads hand that class four arguments: a
 * select list, a where fragment, an order, and a key, with null leaving that part to the data
 * class. A search first turns a field-to-value dictionary into a chain of AND ... LIKE clauses and
 * passes it as the where fragment. Writes loop over a DataTable's rows inside one
 * TransactionScope, so a failure on any row rolls back the rows already written. The class keeps
 * no state, and its methods can be called in any order.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Transactions;

using DB.Emp.DAT;
using Sys.BusinessLayer.Info;

namespace BL.Emp.BIZ.CRUD
{
    public class basBankDFTop
    {
        /// <summary>
        /// Passes the three SQL fragments through unchanged with a null key, so any filtering comes
        /// only from pWHERE. Callers in this class send fragments that begin with AND.
        /// </summary>
        public static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.basBankDFTop.SelectData(
                    pSELECT,
                    pWHERE,
                    pORDER,
                    null
            );
        }

        /// <summary>
        /// Sets only the key argument. How pBankNo narrows the rows is decided by the data class.
        /// </summary>
        public static DataTable SelectData(string pBankNo)
        {
            return DB.Emp.DAT.SQL.basBankDFTop.SelectData(
                    null,
                    null,
                    null,
                    pBankNo
            );
        }

        /// <summary>
        /// Every argument is null, so this returns whatever the data class selects when given no
        /// fragments and no key.
        /// </summary>
        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.basBankDFTop.SelectData(
                    null,
                    null,
                    null,
                    null
            );
        }
        
        public static DataTable SelectEmptyData()
        {
            // The condition 1=2 is never true, so the query matches no rows but still carries the
            // result's column layout.
            return SelectAnyData(null, "AND 1=2", null);
        }

        /// <summary>
        /// Returns the empty layout with every column retyped to string.
        /// </summary>
        public static DataTable SelectEmptyDataByStringType()
        {
            DataTable dt = SelectEmptyData();
            // DataColumn.DataType may only be changed while the column holds no data. This loop
            // succeeds because SelectEmptyData returns no rows, and it would throw on a filled
            // table.
            foreach (DataColumn dc in dt.Columns)
            {
                dc.DataType = typeof(string); 
            }
            return dt;
        }

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), null);
        }

        /// <summary>
        /// Doubles each single quote so the value stays inside its quoted literal, for example
        /// O'Hara becomes O''Hara. The only caller checks IsNullOrEmpty first, so a null never
        /// reaches Replace.
        /// </summary>
        private static string EscapeSqlValue(string pValue)
        {
            return pValue.Replace("'", "''");
        }

        /// <summary>
        /// Builds a where fragment from recognised keys only. Unknown keys are ignored, and clause
        /// order follows the code below, not the dictionary. Each column is qualified with alias A,
        /// so the query that receives the fragment must use that alias.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string strSearchFilterSQL = "";
            string strCheckField = "";
            // A null or empty dictionary skips every check and yields an empty string.
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                strCheckField = "BankNo";
                // A key that is present but holds null or an empty string adds no clause, just
                // like a missing key.
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    // Trace: BankNo "01" plus BankName "O'Hara" give "AND A.BankNo LIKE '%01%' "
                    // and "AND A.BankName LIKE '%O''Hara%' ", each ended by Environment.NewLine.
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.BankNo LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "BankName";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.BankName LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "BranchNo";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.BranchNo LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "PayBankAccount";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.PayBankAccount LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "CompanyNo";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.CompanyNo LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "Row1Flag";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.Row1Flag LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "RowLFlag";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.RowLFlag LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "YearLength";
                // Every field, including lengths and flags, is matched as a substring. A value of
                // "1" also matches stored values such as "10" or "21".
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.YearLength LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "FileLength";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.FileLength LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "UseFlag";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.UseFlag LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "DoubleBytes";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.DoubleBytes LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "BankPayKind";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.BankPayKind LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "BankMemo";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.BankMemo LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

            }
            return strSearchFilterSQL;
        }
        
        /// <summary>
        /// Inserts every row of pDt in one transaction and returns the sum of the per-row results
        /// from the data class.
        /// </summary>
        public static int InsertData(DataTable pDt)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    // A null table writes nothing, still completes the scope, and returns 0.
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            iReturn += DB.Emp.DAT.SQL.basBankDFTop.InsertData(dr);
                        }
                    }
                    // Complete is reached only after every row succeeds. An exception skips it,
                    // and disposing the scope then rolls back all rows inserted so far.
                    tsCRUD.Complete();
                }
                catch (Exception)
                {
                  // A bare throw keeps the original stack trace. The using block still disposes
                  // the scope as the exception leaves, which triggers the rollback.
                  throw;
                }
                // For example, three rows that each report 1 return 3.
                return iReturn;
            }
        }

        /// <summary>
        /// Deletes by key inside its own scope. The count is whatever the data call reports, and an
        /// exception leaves the scope uncompleted.
        /// </summary>
        public static int DeleteData(string pBankNo)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    iReturn = DB.Emp.DAT.SQL.basBankDFTop.DeleteData(pBankNo);
                    tsCRUD.Complete();
                }
                catch (Exception)
                {
                  throw;
                }
                return iReturn;
            }
        }

        /// <summary>
        /// Mirrors InsertData: all rows are updated in one transaction, results are summed, and a
        /// null table returns 0.
        /// </summary>
        public static int UpdateData(DataTable pDt)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow dr in pDt.Rows)
                        {
                            iReturn += DB.Emp.DAT.SQL.basBankDFTop.UpdateData(dr);
                        }
                    }
                    tsCRUD.Complete();
                }
                catch (Exception)
                {
                  throw;
                }
                return iReturn;
            }
        }

        /// <summary>
        /// Calls the data class's detail query with every argument null, so no filter, order or key
        /// is applied here.
        /// </summary>
        public static DataTable SelectDataAndDetail()
        {
            return DB.Emp.DAT.SQL.basBankDFTop.SelectDataAndDetail(
                    null,
                    null,
                    null,
                    null
            );
        }

        /// <summary>
        /// Builds an in-memory option list; Columns.Add with only a name creates string columns.
        /// </summary>
        public static DataTable SelectYearLengthData()
        {
            DataTable dtObject = new DataTable();
            DataRow drObject = null;
            dtObject.Columns.Add("value");
            dtObject.Columns.Add("text");
            Dictionary<string, string> dicValues = new Dictionary<string, string>();
            // Four codes, "1" to "4", stored as strings with their display labels. Callers that
            // match a stored YearLength must compare strings.
            dicValues.Add("1", "民國年 4 碼");
            dicValues.Add("2", "民國年 3 碼");
            dicValues.Add("3", "民國年 2 碼");
            dicValues.Add("4", "西元年 4 碼");
            foreach (KeyValuePair<string, string> kvp in dicValues)
            {
                drObject = dtObject.NewRow();
                drObject["value"] = kvp.Key;
                drObject["text"] = kvp.Value;
                dtObject.Rows.Add(drObject);
            }
            return dtObject;
        }

        /// <summary>
        /// Same value/text layout as SelectYearLengthData.
        /// </summary>
        public static DataTable SelectBankPayKindData()
        {
            DataTable dtObject = new DataTable();
            DataRow drObject = null;
            dtObject.Columns.Add("value");
            dtObject.Columns.Add("text");
            Dictionary<string, string> dicValues = new Dictionary<string, string>();
            // Three codes, "0" to "2", for BankPayKind, paired with display labels.
            dicValues.Add("0", "統一格式");
            dicValues.Add("1", "同行匯款");
            dicValues.Add("2", "跨行匯款");
            foreach (KeyValuePair<string, string> kvp in dicValues)
            {
                drObject = dtObject.NewRow();
                drObject["value"] = kvp.Key;
                drObject["text"] = kvp.Value;
                dtObject.Rows.Add(drObject);
            }
            return dtObject;
        }
    }
}
