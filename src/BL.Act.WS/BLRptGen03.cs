/*
 * Builds a one-table DataSet for the cost-sharing printout from the Gen03 query rows. GetPrintData
 * fetches those rows, PreparePrintDt defines the columns the report layout binds to, and
 * FillPrintData copies each row whose plan code does not start with 'A' into that table. A grand
 * total is computed once over the same set of rows and repeated on every printed row. Plan names
 * arrive as "##"-separated levels and are reshaped into printed lines, with the first level kept
 * or dropped according to the SysKind app setting.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Configuration;
using MyLibrary;
using BL.Act.WS.CRUD;

namespace BL.Act.WS
{
    public class BLRptGen03
{
        #region GetPrintData
        /// <summary>
        /// Builds the cost-sharing sheet. The extra parameters are not used here.
        /// </summary>
        public static DataSet GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1, List<string> pType)
        {
            DataTable gen03Dt = RptGen.SelectGen03Data(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

            DataSet ds = new DataSet();
            DataTable pt = new DataTable();
            PreparePrintDt(pt);
            FillPrintData(pt, gen03Dt);
            ds.Tables.Add(pt);

            return ds;
        }
        #endregion GetPrintData

        #region PreparePrintDt
        static private void PreparePrintDt(DataTable pDt)
        {
            //Column: BarCode(動支編號)、日期、DataYearMonth(年 月)、CTotalMoney(總計)、SubTotal(小計)、DataNo(資料筆數)、計畫名稱(分攤計畫名稱)、用途別名稱(oulOutlayName)、acvMoney(支出金額)、acvMemo(用途摘要)
            string[] pDtColName = "acpPayDate, 動支編號, DataYearMonth, CTotalMoney, SubTotal, DataNo, 計畫名稱, 用途別名稱, acvMoney, acvMemo, GroupNo, AgentName".Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries);
            // Columns added by name only are string columns, so the decimal totals and row numbers
            // assigned later are stored as text.
            foreach (string colName in pDtColName)
            {
                pDt.Columns.Add(colName);
            }
        }
        #endregion PreparePrintDt

        #region FillPrintData
        static private void FillPrintData(DataTable pDt, DataTable pdtGen03)
        {
            DataRow drNx = null;

            #region drNx
            // A null or empty query result leaves the printed table with its columns but no rows.
            if (pdtGen03 != null && pdtGen03.Rows.Count > 0)
            {
                //計算總計(自身行轄區者不列入)
                decimal CTotalMoney = decimal.Zero;
                // If no row passes the filter, Compute returns DBNull, whose text is empty, so
                // TryParse fails and the total stays 0.
                decimal.TryParse(pdtGen03.Compute("sum(acvMoney)", "SUBSTRING(acvPlanCode,1,1)<>'A'").ToString()
                                            , out CTotalMoney);

                foreach (DataRow dr in pdtGen03.Rows)
                {
                    // This must stay the same 'A' test as the Compute filter above, or the grand
                    // total will disagree with the rows that are listed.
                    if (dr["acvPlanCode"].ToString().Substring(0, 1) != "A")
                    {
                        drNx = pDt.NewRow();

                        // The year is printed exactly as stored, with no calendar conversion.
                        drNx["acpPayDate"] = string.Format("{0} 年 {1} 月 {2} 日", dr["acmYear"], dr["acpPayMonth"], dr["acpPayDay"]);
                        drNx["動支編號"] = dr["BarCode"];
                        drNx["DataYearMonth"] = string.Format("{0} 年度 {1} 月份", dr["acmYear"], dr["acpPayMonth"]);
                        drNx["CTotalMoney"] = CTotalMoney;
                        // SubTotal repeats the grand total. There is no per-group subtotal.
                        drNx["SubTotal"] = CTotalMoney;
                        // Numbering uses the position in the source table, so skipped 'A' rows
                        // leave gaps in DataNo.
                        drNx["DataNo"] = dr.Table.Rows.IndexOf(dr) + 1;

                        //依系統類別判斷是否列出第一層計畫名稱
                        string sysKind = ConfigurationManager.AppSettings["SysKind"] ?? "";
                        // Only when SysKind is "HPAGBC" is the first "##" segment of the plan name
                        // dropped. A missing setting counts as not HPAGBC.
                        bool showFirstLevel = (sysKind.Equals("HPAGBC") == false);

                        // For example, "X##Y##Z" splits into X, Y and Z, giving "Y\rZ" under
                        // HPAGBC and "X\rY\rZ" otherwise. Empty segments from a doubled "##" are
                        // removed before the first segment is chosen.
                        string[] dataAry = dr["業務計畫名稱"].ToString().Split(new string[] { "##" }, StringSplitOptions.RemoveEmptyEntries);
                        List<string> dataList = new List<string>();
                        for (int i = 0; i < dataAry.Length; i++)
                        {
                            if (i == 0)
                            {
                                if (showFirstLevel)
                                    dataList.Add(dataAry[i]);
                            }
                            else
                                dataList.Add(dataAry[i]);
                        }

                        // The remaining segments are joined with carriage returns, one segment per
                        // printed line.
                        drNx["計畫名稱"] = string.Join("\r", dataList.ToArray());

                        drNx["用途別名稱"] = dr["oulOutlayName"];
                        drNx["acvMoney"] = dr["acvMoney"];
                        drNx["acvMemo"] = dr["acvMemo"];
                        drNx["GroupNo"] = dr["GroupField"];
                        drNx["AgentName"] = dr["AgentName"];

                        pDt.Rows.Add(drNx);
                    }
                }
            }
            #endregion

        }
        #endregion FillPrintData
    }
}
