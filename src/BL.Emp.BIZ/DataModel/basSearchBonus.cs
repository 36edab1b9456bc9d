using System;
using System.Transactions;

namespace BL.Emp.BIZ.DataModel
{    
    /// <summary>
    /// 年度獎金發放查詢檔
    /// </summary>
    [Serializable]
    public class basSearchBonus
    {
        #region 相關屬性(Properties)

        /// <summary>
        /// 勾選生成年月 PK
        /// </summary>
        public string formYearMon { get; set; }
        /// <summary>
        /// 員工代號  PK
        /// </summary>
        public string empCode { get; set; }
        /// <summary>
        /// 查詢獎金人員序號
        /// </summary>
        public int? srhBnsObjNum { get; set; }
        /// <summary>
        /// 發放金額
        /// </summary>
        public decimal? srhBnsObjMoney { get; set; }
        /// <summary>
        /// 應扣稅額
        /// </summary>
        public decimal? srhBnsObjTax { get; set; }
        /// <summary>
        /// 給付年月
        /// </summary>
        public string empYearMon { get; set; }
        /// <summary>
        /// 薪資算法代號
        /// </summary>
        public string SalaryCode { get; set; }
        /// <summary>
        /// 匯款日期
        /// </summary>
        public DateTime? empRemitDate { get; set; }
        /// <summary>
        /// 銀行匯款序號
        /// </summary>
        public string empRemitNo { get; set; }
        /// <summary>
        /// 匯款批次號
        /// </summary>
        public string empRemitbat { get; set; }
        /// <summary>
        /// 派發Email註記
        /// </summary>
        public string srhBnsEmailFlag { get; set; }
        /// <summary>
        /// 新增日期時間
        /// </summary>
        public DateTime? CreateDTime { get; set; }
        /// <summary>
        /// 建立者帳號
        /// </summary>
        public string CreateUser { get; set; }
        /// <summary>
        /// 修改日期時間
        /// </summary>
        public DateTime? ModifyDTime { get; set; }
        /// <summary>
        /// 修改者帳號
        /// </summary>
        public string ModifyUser { get; set; }
        #endregion 相關屬性(Properties)

    }
}
