/*
 * Serializable data holder with the same members, names, types and order as codOutlayCode, so
 * values can be copied property by property between the two. codCodeVer is the only non-nullable
 * number.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class codOutlayCodePN
    {
        public int codCodeVer { get; set; }

        public string oulOutlayCode { get; set; }

        public string oulOutlayName { get; set; }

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

        /// <summary>
        /// oulStopFlag and oulStopDate are set independently; nothing here requires a date when the
        /// flag is set.
        /// </summary>
        public string oulStopFlag { get; set; }

        public DateTime? oulStopDate { get; set; }

        public int? oulChildCnt { get; set; }

        public string oulAbateKind { get; set; }

        public string oulCategory { get; set; }
    }
}
