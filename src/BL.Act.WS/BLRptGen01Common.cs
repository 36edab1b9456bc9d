/*
 * Produces the print table for a payment voucher report. Each voucher row from
 * CRUD.RptGen.SelectGen01_3Data becomes one print row, filled in with plan and outlay subjects
 * from the matching pay-stage rows of CRUD.PayStage.SelectBaseDataByPayNoPrv. Three GetPrintData
 * overloads all end in the List<string> one, which runs both queries with the same keys and type
 * filter, then PreparePrintDt and FillPrintData in that order. FillPrintData also splits the
 * amount into per-digit boxes and chooses a type label for each row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DB.Act.DAT;
using MyLibrary;
using System.Data;

namespace BL.Act.WS
{
    public class BLRptGen01Common
    {
        /// <summary>
        /// This overload does the work, passing pType unchanged to both queries; when reached
        /// through the overload without a type, pType is null.
        /// </summary>
        public static DataTable GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1, List<string> pType)
        {
            DataTable dtPayStage = CRUD.PayStage.SelectBaseDataByPayNoPrv(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
            DataTable dtGen01 = CRUD.RptGen.SelectGen01_3Data(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
            DataTable dtPrint = new DataTable();
            PreparePrintDt(dtPrint);
            FillPrintData(dtPrint, dtPayStage, dtGen01);
            return dtPrint;
        }
        public static DataTable GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1, string pType)
        {
            // A null or empty type string goes to the overload without a type, so the queries get
            // a null list rather than a one-element list holding an empty string.
            if (!string.IsNullOrEmpty(pType))
            {
                return GetPrintData(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pacmNo1, pacpPayNo1, new List<string> { pType });
            }
            else
            {
                return GetPrintData(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pacmNo1, pacpPayNo1);
            }
        }

        public static DataTable GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1)
        {
            // A typed local is used so the call binds to the List<string> overload; a bare null
            // for pType would be ambiguous between the string and List<string> overloads and would
            // not compile.
            List<string> ListData = null;
            return GetPrintData(
                pacmYear: pacmYear,
                pacmNo: pacmNo,
                pacpPayYear: pacpPayYear,
                pacpPayNo: pacpPayNo,
                pacpPayNoPrv: pacpPayNoPrv,
                pacmNo1: pacmNo1,
                pacpPayNo1: pacpPayNo1,
                pType: ListData);
        }

        /// <summary>
        /// 由於Report的Table不能直接指定Select Command, 必須指定一個DataSet
        /// 所以在此必須預先準備好該DataSet內容
        /// </summary>
        /// <param name="pDt">預先準備好的Dataset</param>
        private static void PreparePrintDt(DataTable pDt)
        {
            // D1 to D10 are digit boxes, D1 holding the ones digit; the split below means names
            // must not contain spaces.
            string strCols = "計畫科目, 用途別科目, 類型, D1, D2, D3, D4, D5, D6, D7, D8, D9, D10, 所屬年度, 電子支付號碼, 動支編號, 用途摘要, 付款說明, acpEtcPayment, GroupNo, AgentName";
            foreach (string str in strCols.Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries))
            {
                pDt.Columns.Add(str);
            }
        }
        private static void FillPrintData(DataTable pDt, DataTable pdtPayStage, DataTable pdtGen01)
        {
            DataRow drNew = pDt.NewRow();
            DataRow dr = null;
            string strVisa = string.Empty;
            // When the voucher query returns null or no rows, the table comes back with its
            // columns but no rows.
            if (pdtGen01 != null && pdtGen01.Rows.Count > 0)
            {
                foreach (DataRow drGen01 in pdtGen01.Rows)
                {
                    string strPlanCodes = string.Empty;
                    string strOutlaysCode = string.Empty;
                    strVisa = string.Empty;

                    // The same DefaultView is reused for every voucher row, so the filter and the
                    // sort are set anew each pass: the view holds the stage rows of the row's own
                    // payment.
                    DataView dv = pdtPayStage.DefaultView;
                    dv.RowFilter = string.Format("acpPayYear={0} AND acpPayNo={1}", drGen01["acpPayYear"], drGen01["acpPayNo"]);
                    dv.Sort = "acvOutlayYear, acvOutlayCode";

                    // With no matching stage rows, both subject cells and strVisa stay empty.
                    if (dv.Count > 0)
                    {
                        //當項次數大於詳支出列表之列印項目數
                        if (StringExt.GetInt(drGen01["計畫個數"].ToString()) >= 2)
                        {
                            strPlanCodes = "詳支出科目分攤表";
                        }
                        else
                        {
                            strPlanCodes = CRUD.codPlanCode.GetLevelConcatName(StringExt.GetInt(dv[0]["acmYear"].ToString()), dv[0]["acvPlanCode"].ToString(), new List<int> { 3, 4 }, "\n", "0");
                        }

                        //當項次數大於詳支出列表之列印項目數
                        if (StringExt.GetInt(drGen01["用途別個數"].ToString()) >= 4)
                        {
                            strOutlaysCode = "詳支出科目分攤表";
                        }
                        else
                        {
                            strOutlaysCode = string.Join("\n", dv.ToTable().AsEnumerable().Select(stageDr => stageDr["acvOutlayCode"].ToString() + " " + stageDr["oulOutlayName"].ToString()).Distinct().ToArray());
                        }
                        // strVisa is set anew for each row, from that row's own stage rows.
                        if (dv.ToTable().AsEnumerable().Any(stageDr => stageDr["Type"].ToString() == "1"))
                        {
                            strVisa = "(暫付)";
                        }
                    }

                    dr = pDt.NewRow();
                    dr["計畫科目"] = strPlanCodes;
                    dr["用途別科目"] = strOutlaysCode;
                    dr["所屬年度"] = drGen01["acmYear"];
                    dr["電子支付號碼"] = drGen01["acpEtcPayWordNum"];
                    dr["動支編號"] = drGen01["BarCode"];
                    // An empty acpSubMemo, including DBNull, whose ToString is empty, falls back
                    // to acpMemo.
                    if (string.IsNullOrEmpty(drGen01["acpSubMemo"].ToString()))dr["用途摘要"] = drGen01["acpMemo"];
                    else dr["用途摘要"] = drGen01["acpSubMemo"];
                    dr["付款說明"] = "";
                    dr["acpEtcPayment"] = drGen01["acpEtcPayment"];

                    // The amount is formatted with no decimals and reversed, so index 0 holds the
                    // ones digit.
                    string MoneyStr = StringExt.GetDecimal(drGen01["acvMoney"].ToString()).ToString("0");
                    List<char> MoneyNumStr = MoneyStr.Reverse().ToList();
                    // Amounts longer than ten characters fill no boxes at all. Trace for 12345: D1
                    // gets '5', D2 '4', D3 '3', D4 '2', D5 '1', then D6 gets '$' after the last
                    // digit. A 10-digit amount fills D1 to D10 and gets no '$'.
                    if (MoneyStr.Length <= 10)
                    {
                        for (int i = 0; i <= MoneyStr.Length - 1; i++)
                        {
                            dr["D" + (i + 1).ToString()] = MoneyNumStr[i];
                            if (i == MoneyStr.Length - 1)
                            {
                                if (!(i + 2 > 10))
                                {
                                    dr["D" + (i + 2).ToString()] = "$";
                                }
                            }//為了不要跑到第11格
                        }
                    }

                    dr["GroupNo"] = drGen01["GroupField"];
                    dr["AgentName"] = drGen01["AgentName"];

                    //"類型"
                    if (drGen01["acpProdVisaKind"].ToString() == "1")
                    {
                        dr["類型"] = "(零用金)";
                    }
                    else if (drGen01["acpEtcPayment"].ToString() == "1")
                    {
                        dr["類型"] = "(電子支付)";
                    }
                    else
                    {
                        dr["類型"] = strVisa;
                    }
                    
                    pDt.Rows.Add(dr);
                }
            }
        }
    }
}
