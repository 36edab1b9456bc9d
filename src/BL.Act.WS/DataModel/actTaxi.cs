/*
 * Serializable data holder for a taxi fare claim line, with the same application header members as
 * actFee and actStudy. acmYear, acpTaxiNo and acpTaxiDNo are non-nullable ints and read 0 when
 * unset.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class actTaxi
    {
        public int acmYear { get; set; }

        public int acpTaxiNo { get; set; }

        public int acpTaxiDNo { get; set; }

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

        public string sBranch { get; set; }

        public string nseqno { get; set; }

        public DateTime? subapplydate { get; set; }

        public string destinationS { get; set; }

        public string destinationE { get; set; }

        public string sReason { get; set; }

        public string Payway { get; set; }

        /// <summary>
        /// amount and totamount are separate nullable decimals; nothing here keeps totamount equal
        /// to a sum of amounts.
        /// </summary>
        public decimal? amount { get; set; }

        public decimal? totamount { get; set; }

        public DateTime? fdate { get; set; }
    }
}
