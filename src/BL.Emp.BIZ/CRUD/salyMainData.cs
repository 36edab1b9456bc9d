/*
 * Wraps the data layer for main salary rows: key lookups and export queries pass straight through,
 * and remittance updates run row by row inside one TransactionScope. Two methods build small
 * value/text lookup tables in memory. SelectRemitbatData reads the session's default year and
 * month to choose the year-month it queries. The two pay-item summary methods share one data-layer
 * query and differ only in which code slot they fill.
 */
using System;
using System.Data;
using System.Transactions;

namespace BL.Emp.BIZ.CRUD
{
    public class salyMainData
    {
        public static DataTable SelectData(string pEmpYearMon, string pEmpCode, string pSalaryCode)
        {
            return DB.Emp.DAT.SQL.salyMainData.SelectData(null, null, null, pEmpYearMon, pEmpCode, pSalaryCode);
        }

        /// <summary>
        /// Calls the data layer's UpdateRemitData for each row and sums the returns; a null table
        /// gives 0, and a throw on any row leaves the scope uncompleted, so the earlier rows roll
        /// back.
        /// </summary>
        public static int UpdateRemitData(DataTable pDt)
        {
            using (TransactionScope TransScope = new TransactionScope())
            {
                int results = 0;

                try
                {
                    if (pDt != null)
                    {
                        foreach (DataRow Dr in pDt.Rows)
                        {
                            results += DB.Emp.DAT.SQL.salyMainData.UpdateRemitData(Dr);
                        }
                    }

                    TransScope.Complete();
                }
                catch (Exception)
                {
                    throw;
                }

                return results;
            }
        }

        /// <summary>
        /// Callers give the three keys first and the SELECT, WHERE and ORDER fragments last, while
        /// the data layer takes the fragments first, so the arguments are reordered here.
        /// </summary>
        public static DataTable SelectExportData(string pEmpYearMon, string pEmpCode, string pSalaryCode, string pSELECT, string pWHERE, string pORDER)
        {
            return DB.Emp.DAT.SQL.salyMainData.SelectExportData(pSELECT, pWHERE, pORDER, pEmpYearMon, pEmpCode, pSalaryCode);
        }

        /// <summary>
        /// Builds the list in memory with untyped value and text columns; rows keep insertion
        /// order, so 060 is listed before 030 rather than in code order.
        /// </summary>
        public static DataTable SelectProvideKindData()
        {
            DataTable Dt = new DataTable();
            DataRow Dr = null;

            // 設定欄位
            Dt.Columns.Add("value");
            Dt.Columns.Add("text");

            
            Dr = Dt.NewRow();
            Dr["value"] = "010";
            Dr["text"] = "薪資劃帳作業";
            Dt.Rows.Add(Dr);

            Dr = Dt.NewRow();
            Dr["value"] = "011";
            Dr["text"] = "薪資劃帳作業(補發)";
            Dt.Rows.Add(Dr);

            Dr = Dt.NewRow();
            Dr["value"] = "020";
            Dr["text"] = "年終獎金劃帳作業";
            Dt.Rows.Add(Dr);

            Dr = Dt.NewRow();
            Dr["value"] = "060";
            Dr["text"] = "檢索獎金劃帳作業";
            Dt.Rows.Add(Dr);

            Dr = Dt.NewRow();
            Dr["value"] = "030";
            Dr["text"] = "考績獎金劃帳作業";
            Dt.Rows.Add(Dr);

            Dr = Dt.NewRow();
            Dr["value"] = "090";
            Dr["text"] = "三節獎金劃帳作業";
            Dt.Rows.Add(Dr);

            return Dt;
        }
        
        public static DataTable SelectExportRangeData()
        {
            DataTable Dt = new DataTable();
            DataRow Dr = null;

            // 設定欄位
            Dt.Columns.Add("value");
            Dt.Columns.Add("text");

            
            Dr = Dt.NewRow();
            Dr["value"] = "";
            Dr["text"] = "全部";
            Dt.Rows.Add(Dr);

            Dr = Dt.NewRow();
            Dr["value"] = "1";
            Dr["text"] = "選取對象";
            Dt.Rows.Add(Dr);

            return Dt;
        }

        
        /// <summary>
        /// Lists the distinct two-character batch segments of SalaryCode for the given kind in the
        /// session's default year-month. The month is padded with ToString("00"), so month 7
        /// becomes 07, and it is appended to the shifted year to form a single year-month key.
        /// </summary>
        public static DataTable SelectRemitbatData(String pProvideKind)
        {
            String defaultYear = (Sys.BusinessLayer.Info.SysSessions.default_Year + 1911).ToString();
            String defaultMonth = Sys.BusinessLayer.Info.SysSessions.default_Month.ToString("00");
            // Doubles single quotes as in the search filter; a null kind concatenates as empty,
            // which gives the pattern '-%'.
            String provideKind = pProvideKind == null ? pProvideKind : pProvideKind.Replace("'", "''");

            // SQL SUBSTRING is 1-based, so positions 5 and 6 are the two characters after a
            // four-character prefix such as 010-; a code 010-03X yields 03. DISTINCT drops
            // repeats, and ORDER BY 1, 2 sorts by the value column and then the text column.
            return DB.Emp.DAT.SQL.salyMainData.SelectData(
                "DISTINCT SUBSTRING(A.SalaryCode, 5, 2) AS value, SUBSTRING(A.SalaryCode, 5, 2) AS text",
                "AND A.SalaryCode LIKE '" + provideKind + "-%'",
                "1, 2",
                (defaultYear + defaultMonth),
                null,
                null);
        }


        /// <summary>
        /// 依計薪項目代號彙總計算金額 by 員工計算月份起迄區間
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="ppayItemNOSour"></param>
        /// <param name="pEmpYearMonS"></param>
        /// <param name="pEmpYearMonE"></param>
        /// <returns></returns>
        public static DataTable SelectPayItemMoneyGroupByEmpCodeDataSumByPayItemNOSour(String pempCode, String ppayItemNOSour, String pEmpYearMonS, String pEmpYearMonE)
        {
            // Both summary methods call the same data-layer query. This one fills the
            // payItemNOSour slot and leaves payItemNO null, and the next method does the reverse.
            return DB.Emp.DAT.SQL.salyMainData.SelectPayItemMoneyGroupByEmpCodeData(pempCode, ppayItemNOSour, null, pEmpYearMonS, pEmpYearMonE);
        }

        /// <summary>
        /// 依計薪項目代號彙總計算金額 by 員工計算月份起迄區間
        /// </summary>
        /// <param name="pempCode"></param>
        /// <param name="ppayItemNO"></param>
        /// <param name="pEmpYearMonS"></param>
        /// <param name="pEmpYearMonE"></param>
        /// <returns></returns>
        public static DataTable SelectPayItemMoneyGroupByEmpCodeDataSumByPayItemNo(String pempCode, String ppayItemNO, String pEmpYearMonS, String pEmpYearMonE)
        {
            return DB.Emp.DAT.SQL.salyMainData.SelectPayItemMoneyGroupByEmpCodeData(pempCode, null, ppayItemNO, pEmpYearMonS, pEmpYearMonE);
        }
        
    }
}
