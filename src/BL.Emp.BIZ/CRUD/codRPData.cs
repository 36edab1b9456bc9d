/*
 * Reads and writes codRPData rows through the DB.Emp.DAT.SQL.codRPData data class inside
 * TransactionScope blocks. Reads pass a select list, a where fragment, an order, and an RPCode
 * key, where null leaves a part to the data class. A search dictionary becomes AND clauses:
 * substring LIKE for text fields and an inclusive range on ModifyDTime. Writes accept a whole
 * table or a single row. Table writes run every row in one transaction, so one failure rolls them
 * all back. All members are static apart from an empty public constructor.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Transactions;

using DB.Emp.DAT;
using Sys.BusinessLayer.Info;

namespace BL.Emp.BIZ.CRUD
{
    public class codRPData
    {
        /// <summary>
        /// Private here, so outside callers reach free-form fragments only through SelectEmptyData,
        /// SelectDataWithSearch and SelectDDLData.
        /// </summary>
        private static DataTable SelectAnyData(string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.codRPData.SelectData(
                    pSELECT,
                    pWHERE,
                    pORDER,
                    null
            );
        }

        public static DataTable SelectData(string pRPCode)
        {
            return DB.Emp.DAT.SQL.codRPData.SelectData(
                    null,
                    null,
                    null,
                    pRPCode
            );
        }

        public static DataTable SelectData()
        {
            return DB.Emp.DAT.SQL.codRPData.SelectData(
                    null,
                    null,
                    null,
                    null
            );
        }
        
        public static DataTable SelectEmptyData()
        {
            // 1=2 never holds, giving no rows but the column layout.
            return SelectAnyData(null, "AND 1=2", null);
        }

        public static DataTable SelectEmptyDataByStringType()
        {
            // Retyping works only because the table is empty; DataColumn.DataType throws once a
            // column holds data.
            DataTable dt = SelectEmptyData();
            foreach (DataColumn dc in dt.Columns)
            {
                dc.DataType = typeof(string); 
            }
            return dt;
        }

        public static DataTable SelectDataWithSearch(Dictionary<string, string> pSearchValue)
        {
            // Results are always ordered by A.RPCode, unlike the unsorted search in the bank
            // class.
            return SelectAnyData(null, GetSearchFilterSQL(pSearchValue), "A.RPCode");
        }

        private static string EscapeSqlValue(string pValue)
        {
            // Doubles single quotes, so a'b becomes a''b. It is only reached with non-empty
            // values.
            return pValue.Replace("'", "''");
        }

        /// <summary>
        /// Builds a where fragment from recognised keys only, and a null or empty dictionary yields
        /// an empty string.
        /// </summary>
        private static string GetSearchFilterSQL(Dictionary<string, string> pSearchValue)
        {
            string strSearchFilterSQL = "";
            string strCheckField = "";
            if (pSearchValue != null && pSearchValue.Count > 0)
            {
                strCheckField = "RPCode";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.RPCode LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "RPName";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.RPName LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                strCheckField = "RPMemo";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.RPMemo LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

                // ModifyDTimeS and ModifyDTimeE both filter the one ModifyDTime column. Either
                // bound alone gives an open-ended range, and both together give an inclusive
                // range.
                strCheckField = "ModifyDTimeS";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    // The bound is sent as a quoted literal, not a parameter, so the database must
                    // be able to convert the caller's text format to the column's type.
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.ModifyDTime >= '" + EscapeSqlValue(pSearchValue[strCheckField]) + "' " + Environment.NewLine;
                }
                strCheckField = "ModifyDTimeE";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.ModifyDTime <= '" + EscapeSqlValue(pSearchValue[strCheckField]) + "' " + Environment.NewLine;
                }

                strCheckField = "ModifyUser";
                if (pSearchValue.ContainsKey(strCheckField) && !string.IsNullOrEmpty(pSearchValue[strCheckField]))
                {
                    strSearchFilterSQL = strSearchFilterSQL + "AND A.ModifyUser LIKE '%" + EscapeSqlValue(pSearchValue[strCheckField]) + "%' " + Environment.NewLine;
                }

            }
            return strSearchFilterSQL;
        }

        public static DataTable SelectDDLData()
        {
            // Only the select list is replaced, aliasing two columns as value and text for
            // drop-downs. RPCode A1 with RPName X gives the text "A1 X".
            return SelectAnyData(
                   "RPCode AS value, RPCode + ' ' + RPName AS text"
                   , null
                   , null
           );
        }

        /// <summary>
        /// Inserts all rows under one scope and sums the results. A null table returns 0, and any
        /// exception rolls back earlier rows.
        /// </summary>
        public static int InsertData(DataTable pDt)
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
                            iReturn += DB.Emp.DAT.SQL.codRPData.InsertData(dr);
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
        /// Single-row form. A null row returns 0 and still completes the empty scope.
        /// </summary>
        public static int InsertData(DataRow pDr)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    if (pDr != null)
                    {
                        iReturn += DB.Emp.DAT.SQL.codRPData.InsertData(pDr);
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
        /// Forwards a caller-built where clause, its parameter dictionary and pMoneyField to the
        /// data class unchanged, with the key argument null.
        /// </summary>
        private static int DeleteAnyData(string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    iReturn = DB.Emp.DAT.SQL.codRPData.DeleteData(pWHERE, pParameters, pMoneyField, null);
                    tsCRUD.Complete();
                }
                catch (Exception)
                {
                  throw;
                }
                return iReturn;
            }
        }

        public static int DeleteData(string pRPCode)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    // Only the key is set; the where, parameter and pMoneyField arguments are all
                    // null.
                    iReturn = DB.Emp.DAT.SQL.codRPData.DeleteData(null, null, null, pRPCode);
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
        /// Forwards a free-form set clause, where clause, parameters and pMoneyField, with the row
        /// argument null. It commits only if the data call returns without throwing.
        /// </summary>
        private static int UpdateAnyData(string pSET, string pWHERE, Dictionary<string, object> pParameters, string[] pMoneyField)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    iReturn = DB.Emp.DAT.SQL.codRPData.UpdateData(pSET, pWHERE, pParameters, pMoneyField, null);
                    tsCRUD.Complete();
                }
                catch (Exception)
                {
                  throw;
                }
                return iReturn;
            }
        }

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
                            // The first four arguments are null, so each update is driven by the
                            // row itself.
                            iReturn += DB.Emp.DAT.SQL.codRPData.UpdateData(null, null, null, null, dr);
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

        public static int UpdateData(DataRow pDr)
        {
            using (TransactionScope tsCRUD = new TransactionScope())
            {
                int iReturn = 0;
                try
                {
                    if (pDr != null)
                    {
                        // A null row skips the call and returns 0.
                        iReturn += DB.Emp.DAT.SQL.codRPData.UpdateData(null, null, null, null, pDr);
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
	/// Every other member is static, so an instance carries no data.
	/// </summary>
	public codRPData(){}
    }
}
