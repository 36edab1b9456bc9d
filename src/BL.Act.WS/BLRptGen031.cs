/*
 * Builds the print table for an expense-sharing report. GetPrintData loads the sharing rows and
 * the case record, creates fixed columns, fills them and returns the table inside a new DataSet.
 * FillPrintData puts the case number and name from the case record into a template row. It then
 * adds one printed row per sharing row, with formatted dates, the sharing agency, the ratio and
 * the amount.
 */
using System;
using System.Collections.Generic;
using System.Data;
using MyLibrary;
using BL.Act.WS.CRUD;

namespace BL.Act.WS
{
	public class BLRptGen031
{
        #region GetPrintData
        public static DataSet GetPrintData(int pacmYear, int pacmNoTop, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1, List<string> pType)
        {
            DataTable gen03Dt = RptGen.SelectGen031Data(pacmYear, pacmNoTop, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
            // Uses the three-argument MainVisa2 lookup, keyed by year, top case number and
            // pacmNo1.
            DataTable mainvisa2Dt = MainStage.SelectMainVisa2Data(pacmYear, pacmNoTop, pacmNo1);

            DataSet ds = new DataSet();
            DataTable pt = new DataTable();
            PreparePrintDt(pt);
            FillPrintData(pt, gen03Dt, mainvisa2Dt);
            ds.Tables.Add(pt);

            return ds;
        }
        #endregion GetPrintData

        #region PreparePrintDt
        static private void PreparePrintDt(DataTable pDt)
        {
            //Column: 支出日期、所屬年度月份、BarCode(動支編號)、分攤機關名稱(acvDesc)、分攤比例、acpMoney(支出金額)、GroupNo、AgentName
            //        日期、案號、案名
            string[] pDtColName = "支出日期, 所屬年度月份, 動支編號, 分攤機關名稱, 分攤比例, acpMoney, 案名, 案號, GroupNo, AgentName".Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries);

            foreach (string colName in pDtColName)
            {
                pDt.Columns.Add(colName);
            }
        }
        #endregion PreparePrintDt

        #region FillPrintData
        static private void FillPrintData(DataTable pDt, DataTable pdtGen031, DataTable pdtMainVisa2)
        {
            DataRow drN1Values = pDt.NewRow();
            DataRow drNx = null;

            #region drN1
            //MainVisa2
            if (pdtMainVisa2 != null && pdtMainVisa2.Rows.Count > 0)
            {
                // The case number and name come from the first MainVisa2 row only and repeat on
                // every printed row. With no case row they stay empty.
                drN1Values["案號"] = pdtMainVisa2.Rows[0]["acmProdCaseNum"];
                drN1Values["案名"] = pdtMainVisa2.Rows[0]["acmProdCaseName"];
            }
            #endregion

            #region drNx
            if (pdtGen031 != null && pdtGen031.Rows.Count > 0)
            {
                foreach (DataRow dr in pdtGen031.Rows)
                {
                    drNx = pDt.NewRow();
                    drNx.SetValue(drN1Values);   //以基本資料的drN1當底稿

                    ObjectExt.YMD acpMarkDate = new ObjectExt.YMD(dr["acpMarkDate"].ToString());
                    // The spending date is laid out as year, month and day text from the YYY, MM
                    // and DD parts read from acpMarkDate.
                    drNx["支出日期"] = string.Format("{0} 年 {1} 月 {2} 日", acpMarkDate.YYY, acpMarkDate.MM, acpMarkDate.DD);
                    drNx["所屬年度月份"] = string.Format("{0} 年 {1} 月", dr["acpPayYear"].ToString(), dr["acpPayMonth"].ToString());
                    drNx["動支編號"] = dr["BarCode"];
                    drNx["GroupNo"] = "";
                    drNx["AgentName"] = dr["AgentName"];
                    // A non-empty acvDesc is used as the sharing agency; otherwise the row's agent
                    // name is used.
                    drNx["分攤機關名稱"] = !string.IsNullOrEmpty(dr["acvDesc"].ToString()) ? dr["acvDesc"].ToString() : dr["AgentName"].ToString();
                    drNx["分攤比例"] = StringExt.GetDecimal(dr["acvMoneyPer"].ToString());	//convert為decimal，輸出時可為(#,##0.########)，且百分比會自動轉換
                    // The printed amount comes from acvMoney and is stored as a decimal.
                    drNx["acpMoney"] = StringExt.GetDecimal(dr["acvMoney"].ToString());

                    pDt.Rows.Add(drNx);
                }
            }
            #endregion
        }
        #endregion FillPrintData

    }
}
