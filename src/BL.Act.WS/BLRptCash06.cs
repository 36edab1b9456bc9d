/*
 * Builds the one-table DataSet a report binds to for a cash-advance print. GetPrintData fetches
 * source rows through CRUD.RptCash.SelectCash06Data. PreparePrintDt gives an empty table the
 * report's column names, and FillPrintData then copies each source row across under those names.
 * The helpers must run in that order, because the copy writes by column name.
 */
using System;

using System.Data;

namespace BL.Act.WS
{
    public class BLRptCash06
    {
        /// <summary>
        /// 準備列印資料
        /// </summary>
        /// <param name="pacmYear">會計年度</param>
        /// <param name="pacmNoTop">案號頂端</param>
        /// <param name="pacmNo1">動支次號</param>
        /// <returns></returns>
        public static DataSet GetPrintData(int pacmYear, int pacmNoTop, int pacmNo1)
        {
            DataTable dtCash06 = CRUD.RptCash.SelectCash06Data(pacmYear, pacmNoTop, pacmNo1);

            DataSet ds = new DataSet();

            DataTable dtPrint1 = new DataTable();

            PreparePrintDt(dtPrint1);

            // If the source table is null or has no rows, nothing is added, and the caller still
            // gets a DataSet holding one empty table with all seven columns.
            FillPrintData(dtPrint1, dtCash06);
            ds.Tables.Add(dtPrint1);
            return ds;
        }

        #region private // Functions

        /// <summary>
        /// 由於Report的Table不能直接指定Select Command, 必須指定一個DataSet
        /// 所以在此必須預先準備好該DataSet內容
        /// </summary>
        /// <param name="pDt">預先準備好的Dataset</param>
        private static void PreparePrintDt(DataTable pDt)
        {
            string strCols = "acpSubMemo, CMoney, 具借人, 單位, 動支編號, GroupNo, AgentName";
            // Splitting on both commas and spaces, with empty entries removed, yields the seven
            // names, so a name containing a space would become two columns. Columns added without
            // a type are string-typed, so every copied value is stored as text.
            foreach (string str in strCols.Split(new string[] { ",", " " }, StringSplitOptions.RemoveEmptyEntries))
            {
                pDt.Columns.Add(str);
            }
        }

        /// <summary>
        /// 填入列印資料
        /// </summary>
        /// <param name="pDt">欲填入資料的資料表</param>
        /// <param name="pdtCash06">原始資料表</param>
        private static void FillPrintData(DataTable pDt, DataTable pdtCash06)
        {
            DataRow drNew = pDt.NewRow();
            DataRow dr = null;

            if (pdtCash06 != null && pdtCash06.Rows.Count > 0)
            {
                foreach (DataRow drCash06 in pdtCash06.Rows)
                {

                    // Each source row gives exactly one print row under renamed columns: BarCode
                    // to 動支編號, GroupField to GroupNo, acmSubMemo to acpSubMemo, acvMoney to
                    // CMoney, acmWorkUserNo to 具借人 and dptName to 單位.
                    dr = pDt.NewRow();
                    dr["動支編號"] = drCash06["BarCode"];
                    dr["GroupNo"] = drCash06["GroupField"];
                    dr["AgentName"] = drCash06["AgentName"];
                    dr["acpSubMemo"] = drCash06["acmSubMemo"];
                    dr["CMoney"] = drCash06["acvMoney"];
                    dr["具借人"] = drCash06["acmWorkUserNo"];
                    dr["單位"] = drCash06["dptName"];
                    pDt.Rows.Add(dr);
                }
            }
        }
        #endregion
    }
}
