/*
 * Serializable data holder for a payment attachment entry. All seven int keys are non-nullable and
 * default to 0, so an instance built without them carries zero keys rather than nulls. The text
 * members may be null.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class actPayAttPaidFrom
    {
        public int acmYear { get; set; }

        public int acmNo { get; set; }

        public int acmNo1 { get; set; }

        public int acpPayYear { get; set; }

        public int acpPayNo { get; set; }

        public int acpPayNo1 { get; set; }

        public int acpPayNoPrv { get; set; }

        public string acpOption { get; set; }

        public string acpWho { get; set; }

        public string acpWho2 { get; set; }

        public string acpWho3 { get; set; }

        public string acpFullTxt { get; set; }
    }
}
