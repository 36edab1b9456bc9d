/*
 * Builds the print table for an instalment payment report. GetPrintData loads three sources:
 * payment rows from a server function, the case record, and payment method history. It creates
 * fixed columns, fills them and returns the table inside a new DataSet. FillPrintData puts the
 * case number, name and contract amount into a template row and turns the option-6 history rows
 * into a numbered instalment text. It then adds one printed row per payment row, each carrying the
 * same case data and instalment text. GettsbPayAttPaidFromDT is a separate parameterised lookup of
 * tsbPayAttPaidFrom rows.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using MyLibrary;
using BL.Act.WS.CRUD;

namespace BL.Act.WS
{
	public class BLRptGen02
{
        #region GetPrintData
        public static DataSet GetPrintData(string pacmWordNum, int pacmYear, int pacmNoTop, int? pacmNo1, int? pacmNo2, int? pacpPayYear, int? pacpPayNo, int pacpPayNoPrv, int pacpPayNo1)
        {
            DataTable gen02Dt = ServerFuncs.fn_GetActSourPayDTData(pacmWordNum, pacmNo1, pacmNo2, pacpPayYear, pacpPayNo);
            DataTable mainvisa2Dt = MainStage.SelectMainVisa2Data(pacmYear, pacmNoTop, pacmNo1, pacmNo2);
            // The optional case and payment numbers fall back to 0 for the history lookup; the
            // other two queries receive them as nullable values.
            DataTable atDt = actPayAttPaidFrom.SelectHistoryData(pacmYear, pacmNoTop, pacmNo1 ?? 0, pacpPayYear ?? 0, pacpPayNo ?? 0);

            DataSet ds = new DataSet();
            DataTable pt = new DataTable();
            PreparePrintDt(pt);
            FillPrintData(pt, gen02Dt, mainvisa2Dt, atDt);
            ds.Tables.Add(pt);

            return ds;
        }
        #endregion GetPrintData

        #region PreparePrintDt
        static private void PreparePrintDt(DataTable pDt)
        {
            //Column: BarCode(動支編號)、acmYear(年度)、acpPayMonth(支出所屬月份)、acpPayDay(支出日期)、acmMoney(合約金額)、acpPayNo(支出編號)
            //        日期、案號、案名、合約金額、付款說明、單位、具領人、款項、用途、PayThisTime(本次付款)、TotalPay(已累計付款)
            string[] pDtColName = "BarCode, acmYear, acpPayMonth, acpPayDay, acmMoney, PayThisTime, TotalPay, acpPayNo, 日期, 案號, 案名, 付款說明, GroupNo, AgentName,合約金額".Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string colName in pDtColName)
            {
                pDt.Columns.Add(colName);
            }
        }
        #endregion PreparePrintDt

        #region FillPrintData
        static private void FillPrintData(DataTable pDt, DataTable pdtGen02, DataTable pdtMainVisa2, DataTable pdtPayAttPaidFrom)
        {
            DataRow drN1Values = pDt.NewRow();
            DataRow drNx = null;

            decimal decAcmMoney = 0;

            #region drN1
            //MainVisa2
            if (pdtMainVisa2 != null && pdtMainVisa2.Rows.Count > 0)
            {
                drN1Values["案號"] = pdtMainVisa2.Rows[0]["acmProdCaseNum"];
                drN1Values["案名"] = pdtMainVisa2.Rows[0]["acmProdCaseName"];
                drN1Values["合約金額"] = pdtMainVisa2.Rows[0]["acmProdCaseMoney"];

                // If parsing fails, decAcmMoney stays 0, and each printed row then keeps its own
                // acmMoney.
                decimal.TryParse(drN1Values["合約金額"].ToString(), out decAcmMoney);
            }

            string PayThisTime = string.Empty;

            decimal acsMoney = 0;
            string acsMemoS = string.Empty;
            string acsMemoT = string.Empty;
            //付款說明
            if (pdtPayAttPaidFrom != null && pdtPayAttPaidFrom.Rows.Count > 0)
            {

                // The work is done on a copy with an added integer column so that instalments sort
                // by number. Sorting the text acpWho would put "10" before "2".
                DataTable tempDt = pdtPayAttPaidFrom.Clone();
                tempDt.Columns.Add("acpWhoSort", typeof(int));

                foreach (DataRow drAttPaid in pdtPayAttPaidFrom.Rows)
                {
                    tempDt.ImportRow(drAttPaid);
                    // tempDt starts empty and ImportRow appends rows in source order, so a source
                    // row's index is also the index of its copy.
                    tempDt.Rows[pdtPayAttPaidFrom.Rows.IndexOf(drAttPaid)]["acpWhoSort"] = StringExt.GetInt(drAttPaid["acpWho"].ToString());
                }

                DataView instalmentDv = tempDt.DefaultView;
                // Only option 6 rows are instalments. Their acpWho holds the instalment number,
                // acpWho2 the amount and acpWho3 the memo.
                instalmentDv.RowFilter = "acpOption='6'";
                instalmentDv.Sort = "acpWhoSort";
                if (instalmentDv.Count > 0)
                {
                    foreach (DataRowView dr in instalmentDv)
                    {
                        PayThisTime = dr["acpWho"].ToString();
                        acsMoney = StringExt.GetDecimal(dr["acpWho2"].ToString());
                        acsMemoS = dr["acpWho3"].ToString();

                        // Lines are joined with newlines. For example, instalment 2 with memo "X"
                        // and amount 1234567 gives "第 2 期： X 1,234,567 元。", because #,0 adds
                        // thousands separators and rounds to a whole number.
                        acsMemoT += (!string.IsNullOrEmpty(acsMemoT) ? "\n" : string.Empty) +
                                            string.Format("第 {0} 期： {1} {2:#,0} 元。"
                                                          , PayThisTime
                                                          , acsMemoS
                                                          , acsMoney);
                    }

                }
            }
            #endregion

            #region drNx
            if (pdtGen02 != null && pdtGen02.Rows.Count > 0)
            {
                foreach (DataRow dr in pdtGen02.Rows)
                {
                    drNx = pDt.NewRow();
                    drNx.SetValue(drN1Values);   //以基本資料的drN1當底稿

                    drNx["BarCode"] = dr["BarCode"];
                    drNx["acmYear"] = dr["acpPayYear"];
                    drNx["acpPayMonth"] = dr["acpPayMonth"];
                    drNx["acpPayDay"] = dr["acpPayDay"];
                    drNx["日期"] = string.Format("{0} 年 {1} 月 {2} 日", dr["acpPayYear"], dr["acpPayMonth"], dr["acpPayDay"]);
                    // A positive contract amount from the case record overrides the payment row's
                    // own acmMoney.
                    drNx["acmMoney"] = decAcmMoney > 0 ? (object)decAcmMoney : dr["acmMoney"];
                    drNx["PayThisTime"] = dr["PayThisTime"];
                    drNx["TotalPay"] = dr["TotalPay"];
                    // Every printed row gets the same instalment text built above.
                    drNx["付款說明"] = acsMemoT;
                    drNx["GroupNo"] = "";
                    drNx["AgentName"] = dr["sysOrgName"];

                    pDt.Rows.Add(drNx);
                }
            }
            #endregion
        }
        #endregion FillPrintData

        #region 付款方式說明
        //付款方式說明(tsbPayAttPaidFrom)
        public static DataTable GettsbPayAttPaidFromDT(string tmptsbKeys, int tmptsbRptType)
        {
            // Returns all tsbPayAttPaidFrom rows for the given key and report type, both passed as
            // SQL parameters.
            string strSql = @"
     SELECT  *
from tsbPayAttPaidFrom as PA
WHERE PA.tsbKeys=@tsbKeys
 AND  PA.tsbRptType=@tsbRptType ";

            SqlParameter[] parms = new SqlParameter[] {
            new SqlParameter("@tsbKeys", tmptsbKeys),
            new SqlParameter("@tsbRptType",tmptsbRptType),};

            return DataBaseExt.SelectQueryData(strSql, parms);
        }
        #endregion 付款方式說明
}
}
