/*
 * Builds the one-table DataSet for a report that lists outlay lines. Rows from
 * CRUD.RptGen.SelectGen11Data are copied one-to-one, each stamped with formatted date texts, a
 * running sequence number and the grand total of acvMoney. PreparePrintDt must run before
 * FillPrintData, which writes by column name.
 */
using System;
using System.Collections.Generic;
using DB.Act.DAT;
using ToolsFun;
using System.Data;

namespace BL.Act.WS
{
    public class BLRptGen11
    {
        public static DataSet GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1, List<string> pType)
        {
            DataTable dtGen11 = CRUD.RptGen.SelectGen11Data(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
            
            DataSet ds = new DataSet();
            DataTable dtPrint1 = new DataTable();

            PreparePrintDt(dtPrint1);
            FillPrintData(dtPrint1, dtGen11);

            ds.Tables.Add(dtPrint1);
            return ds;
        }

        /// <summary>
        /// 由於Report的Table不能直接指定Select Command, 必須指定一個DataSet
        /// 所以在此必須預先準備好該DataSet內容
        /// </summary>
        /// <param name="pDt">預先準備好的Dataset</param>
        private static void PreparePrintDt(DataTable pDt)
        {
            string strCols = "acpPayDate, 動支編號, DataYearMonth, CTotalMoney, SubTotal, DataNo, 用途別名稱, acvMoney";
            foreach (string str in strCols.Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries))
            {
                pDt.Columns.Add(str);
            }

        }

        private static void FillPrintData(DataTable pDt, DataTable pdtGen11)
        {
            DataRow drNew = pDt.NewRow();
            DataRow dr = null;
            if (pdtGen11 != null && pdtGen11.Rows.Count > 0)
            {
                decimal decTotalMoney = 0;
                // The total is computed once over all source rows before the loop. If every
                // acvMoney is null, Compute yields DBNull, whose text is empty, so TryParse fails
                // and the total stays 0.
                decimal.TryParse(pdtGen11.Compute("sum(acvMoney)", "").ToString(), out decTotalMoney);
                
                int iDataNo1 = 0;
                int iDataNo2 = 0; //自加之NO
                foreach (DataRow drGen11 in pdtGen11.Rows)
                {
                    iDataNo1 += 1;
                    string strOutlayName = drGen11["oulOutlayName"].ToString();
                 
                    
                    // DataNo counts from 1 in source order, so the third row gets 3.
                    iDataNo2 += 1;

                    dr = pDt.NewRow();
                    // The parts are joined as they are, with no padding: acmYear 113, month 5, day
                    // 20 gives "113 年 5 月 20 日".
                    dr["acpPayDate"] = string.Format("{0} 年 {1} 月 {2} 日", drGen11["acmYear"], drGen11["acpPayMonth"], drGen11["acpPayDay"]);
                    dr["動支編號"] = drGen11["BarCode"];
                    dr["DataYearMonth"] = string.Format("{0} 年度 {1} 月份", drGen11["acmYear"], drGen11["acpPayMonth"]);
                    // CTotalMoney and SubTotal both get the same grand total, repeated on every
                    // row.
                    dr["CTotalMoney"] = decTotalMoney;
                    dr["SubTotal"] = decTotalMoney;
                    dr["DataNo"] = iDataNo2;
                    dr["用途別名稱"] = strOutlayName;
                    dr["acvMoney"] = drGen11["acvMoney"];
                    pDt.Rows.Add(dr);
                }
            }
        }

        
    }

}
