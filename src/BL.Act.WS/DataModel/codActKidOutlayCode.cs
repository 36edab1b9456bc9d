/*
 * Serializable data holder tying acmKidNum and SubKid to an outlay code; acvOutlayYear is its only
 * value-type member.
 */
namespace BL.Act.WS.DataModel
{
    using System;

    [Serializable]
    public class codActKidOutlayCode
    {
        public string acmKidNum { get; set; }

        public string SubKid { get; set; }

        public int acvOutlayYear { get; set; }

        public string acvOutlayCode { get; set; }

        public string acvOutlayName { get; set; }
    }
}
