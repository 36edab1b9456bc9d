/*
 * Serializable data holder for a study application. It shares with actFee and actTaxi the header
 * members from acmYear through applyextension, plus Payway, totamount and fdate. acmYear and
 * acpStdNo are its only non-nullable ints and read 0 when unset.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class actStudy
    {
        public int acmYear { get; set; }

        public int acpStdNo { get; set; }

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

        /// <summary>
        /// stayyear, staymonth, applyyear and studytype are nullable ints, while applyperiod,
        /// studyscore and studygrade are free text, so none of them is checked for range here.
        /// </summary>
        public int? stayyear { get; set; }

        public int? staymonth { get; set; }

        public int? applyyear { get; set; }

        public string applyperiod { get; set; }

        public string studyscore { get; set; }

        public int? studytype { get; set; }

        public string studyschool { get; set; }

        public string studymajor { get; set; }

        public string studygrade { get; set; }

        public string Payway { get; set; }

        public decimal? totamount { get; set; }

        public DateTime? fdate { get; set; }
    }
}
