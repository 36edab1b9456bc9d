/*
 * Builds the print table for a payment voucher report. GetPrintData loads three sources: payment
 * stage rows, payment method attachments and the report's main rows. It creates an empty table
 * with fixed columns, fills it and returns it as the only table of a new DataSet. FillPrintData
 * first builds a template row with the ticked payment methods. It then adds one printed row per
 * main row, taking the plan and outlay captions from the matching stage rows, spreading the amount
 * over single-digit columns and choosing a type label.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using MyLibrary;
using BL.Act.WS.CRUD;

namespace BL.Act.WS
{
	public class BLRptGen01
    {
        #region GetPrintData
        public static DataSet GetPrintData(int pacmYear, int pacmNo, int pacpPayYear, int pacpPayNo, int pacpPayNoPrv, int pacmNo1, int pacpPayNo1, List<string> pType)
        {
            DataTable dt = PayStage.SelectBaseDataByPayNoPrv(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);
            DataTable atDt = actPayAttPaidFrom.SelectData(pacmYear, pacmNo, pacmNo1, pacpPayYear, pacpPayNo, pacpPayNo1, pacpPayNoPrv);
            DataTable gen01_4Dt = RptGen.SelectGen01_4Data(pacmYear, pacmNo, pacpPayYear, pacpPayNo, pacpPayNoPrv, pType);

            DataSet ds = new DataSet();
            DataTable pt = new DataTable();
            PreparePrintDt(pt);
            FillPrintData(pt, dt, gen01_4Dt, atDt);
            ds.Tables.Add(pt);

            return ds;
        }
        #endregion GetPrintData

        #region PreparePrintDt
        /// <summary>
        /// FillPrintData writes only to columns added here. Writing to any other name throws, so
        /// both methods must be changed together.
        /// </summary>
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
                // Option columns are numbered 0 to 10. Each acpOption value in the attachment data
                // must fall in that range to find its column.
                pDt.Columns.Add("付款方式" + i);
                pDt.Columns.Add("說明" + i);
            }

        }
        #endregion PreparePrintDt

        #region FillPrintData
        static private void FillPrintData(DataTable pDt, DataTable pdtPayStage, DataTable pdtGen01, DataTable pdtPayAttPaidFrom)
        {
            DataRow drN1Values = pDt.NewRow();
            DataRow drNx = null;

            #region drN1
            //付款說明
            if (pdtPayAttPaidFrom != null && pdtPayAttPaidFrom.Rows.Count > 0)
            {
                foreach (DataRow dr in pdtPayAttPaidFrom.Rows)
                {
                    // Each attachment row ticks its option and stores acpWho as the note. A later
                    // row with the same option overwrites an earlier one.
                    drN1Values["付款方式" + dr["acpOption"]] = "ˇ";
                    drN1Values["說明" + dr["acpOption"]] = dr["acpWho"];
                }
            }

            #endregion

            #region drNx
            if (pdtGen01 != null && pdtGen01.Rows.Count > 0)
            {
                foreach (DataRow dr in pdtGen01.Rows)
                {
                    string PlanCodeLevConcat = string.Empty;    //業務計畫名稱
                    string Level4Codes = string.Empty;          //縣市別支出科目名稱
                    // The stage table's DefaultView is shared by every main row, so its filter and
                    // sort are set again on each pass. LIKE with a trailing % matches stage rows
                    // whose plan code starts with the row's PlanCode.
                    DataView stageDv = pdtPayStage.DefaultView;
                    stageDv.RowFilter = string.Format("[Type]='{0}' AND acvPlanCode LIKE '{1}%'"
                                                                      , dr["Type"].ToString()
                                                                      , dr["PlanCode"].ToString());
                    // After sorting, stageDv[0] is the row with the earliest outlay year and
                    // lowest outlay code. It supplies the year and plan code for the level name
                    // below.
                    stageDv.Sort = "acvOutlayYear, acvOutlayCode"; //加入排序
                    // When no stage row matches, both captions stay empty on the printed row.
                    if (stageDv.Count > 0)
                    {
                        //存放業務計畫科目
                        if (StringExt.GetInt(dr["計畫個數"].ToString()) >= 2)
                        {
                            //計畫科目項大於等於2顯示「詳支出科目分攤表」
                            PlanCodeLevConcat = "詳支出科目分攤表";
                        }
                        else
                        {
                            PlanCodeLevConcat = codPlanCode.GetLevelConcatName(StringExt.GetInt(stageDv[0]["acvOutlayYear"].ToString())
                                                                                                                                               , stageDv[0]["acvPlanCode"].ToString()
                                                                                                                                               , new List<int>() { 3, 4 }
                                                                                                                                               , "\n"
                                                                                                                                               , "1");	//單位計畫之層次
                        }

                        //存放縣市別、國有林別、林業區別、營林區別科目
                        if (StringExt.GetInt(dr["用途別個數"].ToString()) >= 4)
                        {
                            //用途別科目項大於等於4顯示「詳支出科目分攤表」
                            Level4Codes = "詳支出科目分攤表";
                        }
                        else
                        {
                            // Lists the distinct outlay names of all matching stage rows, one per
                            // line. For example, stage rows naming X, X and Y print as "X\nY".
                            Level4Codes = string.Join("\n",
                                                    stageDv.ToTable().AsEnumerable().Select(stageDr => stageDr["oulOutlayName"].ToString())
                                                                                 .Distinct()
                                                                                 .ToArray());
                        }
                    }

                    drNx = pDt.NewRow();
                    drNx.SetValue(drN1Values);   //以無付款說明的drN1當底稿

                    drNx["計畫科目"] = PlanCodeLevConcat;
                    drNx["用途別科目"] = Level4Codes;
                    drNx["所屬年度"] = dr["acmYear"];
                    drNx["電子支付號碼"] = dr["acpEtcPayWordNum"];
                    drNx["動支編號"] = dr["BarCode"];
                    // A non-empty acpSubMemo takes precedence; acpMemo is used only when
                    // acpSubMemo is empty.
                    if (string.IsNullOrEmpty(dr["acpSubMemo"].ToString())) 
                         drNx["用途摘要"] = dr["acpMemo"];
                    else
                          drNx["用途摘要"] = dr["acpSubMemo"];

                    //付款說明
                    string acpFullTxt = "";
                    if (pdtPayAttPaidFrom != null && pdtPayAttPaidFrom.Rows.Count > 0)
                    {
                        foreach (DataRow drAttPaid in pdtPayAttPaidFrom.Rows)
                        {
                            // Matches the attachment row on the top case number (acmNoTop) and
                            // year, comparing them as text. The first match supplies the text and
                            // any later matches are ignored; with no match the field stays empty.
                            if (drAttPaid["acmNo"].ToString() == dr["acmNoTop"].ToString()
                                && drAttPaid["acmYear"].ToString() == dr["acmYear"].ToString())
                            {
                                acpFullTxt = drAttPaid["acpFullTxt"].ToString();
                                break;
                            }
                        }
                    }
                    drNx["付款說明"] = acpFullTxt;
                    drNx["acpEtcPayment"] = dr["acpEtcPayment"];

                    // The amount is made positive, rounded to a whole number and reversed, so D1
                    // holds the ones digit. For example, -12345.6 becomes "12346", which fills D1
                    // to D5 with 6, 4, 3, 2, 1, and "$" goes into D6 right after the highest
                    // digit.
                    string tmpMoneyTxt = Math.Abs(StringExt.GetDecimal(dr["acvMoney"].ToString())).ToString("0");
                    List<char> tmpMList = tmpMoneyTxt.Reverse().ToList();
                    // An amount longer than ten digits leaves every D column empty. A ten-digit
                    // amount fills D1 to D10 and leaves no column for "$".
                    if (tmpMoneyTxt.Length <= 10)
                    {
                        for (int i = 0; i <= tmpMoneyTxt.Length - 1; i++)
                        {
                            drNx["D" + (i + 1).ToString()] = tmpMList[i];

                            if (i == tmpMoneyTxt.Length - 1 && i + 2 <= 10)
                            {
                                drNx["D" + (i + 2).ToString()] = "$";
                            }
                        }
                    }
                    drNx["GroupNo"] = dr["GroupField"];
                    drNx["AgentName"] = dr["AgentName"];
                    #region 類型
                    // Types 1 and 3 get fixed labels. For type 2, acpProdVisaKind of 1 gives one
                    // label, otherwise acpEtcPayment of 1 gives another, otherwise the label is
                    // blank. Any other type leaves the column as it came from the template.
                    if (dr["Type"].ToString() == "1")
                    {
                        drNx["類型"] = "(暫付)";
                    }
                    else if (dr["Type"].ToString() == "2")
                    {
                        if (dr["acpProdVisaKind"].ToString() == "1")
                        {
                            drNx["類型"] = "(零用金)";
                        }
                        else if (dr["acpEtcPayment"].ToString() == "1")
                        {
                            drNx["類型"] = "(電子支付)";
                        }
                        else
                        {
                            drNx["類型"] = "";
                        }
                    }
                    else if (dr["Type"].ToString() == "3")
                    {
                        drNx["類型"] = "(沖暫付)";
                    }
                    #endregion

                    pDt.Rows.Add(drNx);
                }
            }
            #endregion
        }
        #endregion FillPrintData
    }
}
