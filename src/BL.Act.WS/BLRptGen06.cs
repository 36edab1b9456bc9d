/*
 * Builds the print table for an advance payment loan slip. GetPrintData gets the header row from
 * the shared BLRptGen01Common builder, plus the payment method attachments and the loan rows, all
 * for type "1". FillPrintData copies the first header row into a template, fixes its type label
 * and ticks the payment methods. It then adds one printed row per loan row, with subject, amount,
 * borrower, unit and a spaced-out calendar date.
 */
using System;
using System.Data;
using MyLibrary;
using BL.Act.WS.CRUD;

namespace BL.Act.WS
{
    public class BLRptGen06
{
        #region GetPrintData
        public static DataSet GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1)
        {
            // All three sources are read for type "1", so the header, attachments and loan rows
            // describe the same kind of payment.
            DataTable dt = BLRptGen01Common.GetPrintData(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pacmNo1, pacpPayNo1, "1");
            DataTable atDt = actPayAttPaidFrom.SelectData(pacmYear, pacmNo, pacmNo1, pacpPayYear, pacpPayNo, pacpPayNo1, pacpPayNoPrv);
            DataTable gen01_3Dt = RptGen.SelectGen01_3Data(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, "1");

            DataSet ds = new DataSet();
            DataTable pt = new DataTable();
            PreparePrintDt(pt);
            FillPrintData(pt, dt, atDt, gen01_3Dt);
            ds.Tables.Add(pt);

            return ds;
        }
        #endregion GetPrintData

        #region PreparePrintDt
        static private void PreparePrintDt(DataTable pDt)
        {
            //Column: 計畫科目(替代原B)、用途別科目(替代原C)、類型(Type替代原N)、日數(D1.D2.D3.....D10)、所屬年度(acmYear)、電子支付號碼(acpEtcPayWordNum)、動支編號(BarCode)、用途摘要(acpMemo)、付款說明(acpSubMemo)、acpEtcPayment(是否電子支付：1為是)、GroupNo(分類編號) 
            string[] pDtColName = "計畫科目, 用途別科目, 類型, D1, D2, D3, D4, D5, D6, D7, D8, D9, D10, 所屬年度, 電子支付號碼, 動支編號, 用途摘要, 付款說明, acpEtcPayment, GroupNo, AgentName".Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string colName in pDtColName)
            {
                pDt.Columns.Add(colName);
            }

            //加入列印欄位(先加入，在填入值)
            //付款方式0～10、說明0～10
            for (int i = 0; i <= 10; i++)	//付款方式，共11個
            {
                pDt.Columns.Add("付款方式" + i);
                pDt.Columns.Add("說明" + i);
            }

            //GEN01_3
            //acpSubMemo(用途別科目), CMoney(支出金額),具借人(acpPrePayName),單位(dptName),借據日期(acpMarkDate)
            string[] pDtColName2 = "acpSubMemo, CMoney, 具借人, 單位,借據日期".Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string colName in pDtColName2)
            {
                pDt.Columns.Add(colName);
            }
        }
        #endregion PreparePrintDt

        #region FillPrintData
        static private void FillPrintData(DataTable pDt, DataTable pdtGen01, DataTable pdtPayAttPaidFrom, DataTable pdtGen01_3)
        {
            DataRow drN1Values = pDt.NewRow();
            DataRow drNx = null;
            #region drN1

            //drN1Values以drNx當底稿(無付款說明)
            if (pdtGen01 != null && pdtGen01.Rows.Count > 0)
            {
                // Every column of the first header row is copied by name, so each one must also
                // exist in pDt or the indexer throws. Any header rows after the first are ignored.
                foreach (DataColumn dc in pdtGen01.Columns)
                {
                    drN1Values[dc.ColumnName] = pdtGen01.Rows[0][dc.ColumnName];
                }
            }
            //類型(Type替代原N)
            drN1Values["類型"] = "（暫付）";

            //付款說明
            if (pdtPayAttPaidFrom != null && pdtPayAttPaidFrom.Rows.Count > 0)
            {
                foreach (DataRow dr in pdtPayAttPaidFrom.Rows)
                {
                    // Each attachment row ticks its option column and stores acpWho as its note.
                    // acpOption must be 0 to 10 to find a column, and a repeated option keeps the
                    // last value.
                    drN1Values["付款方式" + dr["acpOption"]] = "ˇ";
                    drN1Values["說明" + dr["acpOption"]] = dr["acpWho"];
                }
            }
            #endregion

            #region drNx
            if (pdtGen01_3 != null && pdtGen01_3.Rows.Count > 0)
            {
                foreach (DataRow dr in pdtGen01_3.Rows)
                {
                    drNx = pDt.NewRow();
                    drNx.SetValue(drN1Values);   //以GEN01的drN1當底稿

                    #region 月數
                    drNx["acpSubMemo"] = dr["acpSubMemo"]; //用途別科目
                    drNx["CMoney"] = dr["acvMoney"]; //支出金額
                    drNx["具借人"] = dr["acpPrePayName"];   //單位下支出經辦人
                    drNx["單位"] = dr["dptName"]; //單位名稱
                    DateTime PayDt;
                    // If parsing fails, PayDt stays at DateTime.MinValue, whose year 1 prints as
                    // -1910 below.
                    DateTime.TryParse(dr["acpMarkDate"].ToString(), out PayDt);
                    // Subtracting 1911 from the year gives the year shown after the spaced 中華民國
                    // label. For example, 2023-03-05 prints as year 112, month 03, day 05, with
                    // ideographic spaces (U+3000) between the parts.
                    drNx["借據日期"] = ("中\u3000\u3000華\u3000\u3000民\u3000\u3000國\u3000\u3000"
                                                                + (PayDt.Year - 1911).ToString()
                                                                + "\u3000\u3000年\u3000\u3000"
                                                                + PayDt.Month.ToString("00")
                                                                + "\u3000\u3000月\u3000\u3000"
                                                                + PayDt.Day.ToString("00")
                                                                + "\u3000\u3000日");
                    #endregion 月數
                    pDt.Rows.Add(drNx);

                }
            }
            #endregion
        }
        #endregion FillPrintData
}
}
