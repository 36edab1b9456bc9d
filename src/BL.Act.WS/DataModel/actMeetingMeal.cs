/*
 * Serializable data holder for a meeting meal record. acmYear, acmNo and acmNo1 are non-nullable
 * ints, while acmNo2 may be null.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class actMeetingMeal
    {
        public int acmYear { get; set; }

        public int acmNo { get; set; }

        public int acmNo1 { get; set; }

        public int? acmNo2 { get; set; }

        /// <summary>
        /// Meeting start and end are kept as strings, unlike the meal time in acmMealDTime, so no
        /// date parsing or checking happens here.
        /// </summary>
        public string acmMeetSTime { get; set; }

        public string acmMeetETime { get; set; }

        public DateTime? acmMealDTime { get; set; }

        public string acmMealPlace { get; set; }

        public string acmAtt1 { get; set; }

        public string acmAtt2 { get; set; }

        public string acmAtt3 { get; set; }

        public string acmAtt4 { get; set; }

        public string acmAtt5 { get; set; }
    }
}
