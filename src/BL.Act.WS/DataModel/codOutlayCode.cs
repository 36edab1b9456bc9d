/*
 * Serializable data holder for one outlay code entry, shaped around codCodeVer and oulOutlayCode.
 * codCodeVer is the only non-nullable number. Levels, child count and dates are nullable, and
 * flags such as oulStopFlag are strings.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class codOutlayCode
    {
        public int codCodeVer { get; set; }

        public string oulOutlayCode { get; set; }

        public string oulOutlayName { get; set; }

        /// <summary>
        /// oulLevel and oulLevelEnd are independent nullable ints, and no order between them is
        /// enforced here.
        /// </summary>
        public int? oulLevel { get; set; }

        public int? oulLevelEnd { get; set; }

        public string oulAccKind { get; set; }

        public string oulCodeKind { get; set; }

        public string oulCodeFinal { get; set; }

        public string oulMapMainCode { get; set; }

        public string oulMapPlanCode { get; set; }

        public string oulMapWorkCode { get; set; }

        public string oulCheckNo { get; set; }

        public string oulAliasNo { get; set; }

        public string oulAliasName { get; set; }

        public DateTime? oulCreateDate { get; set; }

        public string oulStopFlag { get; set; }

        public DateTime? oulStopDate { get; set; }

        public int? oulChildCnt { get; set; }

        public string oulAbateKind { get; set; }

        public string oulCategory { get; set; }
    }
}
