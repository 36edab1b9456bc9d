/*
 * Serializable data holder for a fee application record, with no behaviour of its own. Only
 * acmYear and acpFeeNo are non-nullable, so they read 0 when unset. Every other number and date
 * may be null, and totamount carries the amount as a nullable decimal.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class actFee
    {
        public int acmYear { get; set; }

        public int acpFeeNo { get; set; }

        public int? acmNo { get; set; }

        public int? acpPayYear { get; set; }

        public int? acpPayNo { get; set; }

        public int? acpPayNoPrv { get; set; }

        public string CaseNo { get; set; }

        public string formtype { get; set; }

        public DateTime? Applydate { get; set; }

        public string sPersonalNo { get; set; }

        public string empName { get; set; }

        public string empDepCode { get; set; }

        public string empDepName { get; set; }

        public string sGrade { get; set; }

        public string applyextension { get; set; }

        public string Payway { get; set; }

        public string sReason { get; set; }

        public decimal? totamount { get; set; }

        public DateTime? fdate { get; set; }
    }
}
