/*
 * Serializable data holder with the same set of member names and types as codPlanCode. Only the
 * order differs: plnPlanMemo comes before plnExpeMemo, and plnCategory comes last.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class codPlanCodePN
    {
        /// <summary>
        /// codCodeVer is the only non-nullable number, so an instance built without it carries 0.
        /// </summary>
        public int codCodeVer { get; set; }

        public string plnPlanCode { get; set; }

        public string plnPlanName { get; set; }

        public int? plnLevel { get; set; }

        public int? plnLevelEnd { get; set; }

        public DateTime? plnCreateDate { get; set; }

        public string plnStopFlag { get; set; }

        public DateTime? plnStopDate { get; set; }

        public string plnAliasNo { get; set; }

        public string plnAliasNo1 { get; set; }

        public string plnAliasNo2 { get; set; }

        public string plnAliasNo3 { get; set; }

        public string plnAliasName { get; set; }

        public string plnCodeSide { get; set; }

        public string plnAccKind { get; set; }

        public string plnCodeKind { get; set; }

        public string plnCodeType { get; set; }

        public string plnCodeFinal { get; set; }

        public string plnCheckNo { get; set; }

        /// <summary>
        /// plnAbatedKind and plnAbateKind are two distinct properties; setting one leaves the other
        /// unchanged.
        /// </summary>
        public string plnAbatedKind { get; set; }

        public string plnAbateKind { get; set; }

        public int? plnChildCnt { get; set; }

        public string plnCreateDpt { get; set; }

        public string plnPlanMemo { get; set; }

        public string plnExpeMemo { get; set; }

        public string plnWorker { get; set; }

        public string plnCategory { get; set; }
    }
}
