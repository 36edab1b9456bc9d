/*
 * Serializable holder for ten budget key values: an int CodeVer, a nullable OulYear and eight
 * strings, each stored in a private field behind a plain get/set property with no checks.
 */
using System;
namespace BL.Budget.BIZ.DataModel
{
    /// <summary>
    /// Marks the type so runtime serializers can write and restore all of its fields.
    /// </summary>
    [Serializable()]
    public class OverBgtObject
    {
        /// <summary>
        /// Defaults to 0 when never set.
        /// </summary>
        private int _CodeVer;
        /// <summary>
        /// Nullable, so an unset outlay year reads as null rather than 0.
        /// </summary>
        private Nullable<int> _OulYear;
        /// <summary>
        /// String members stay null until set.
        /// </summary>
        private string _PlanCode;
        private string _OulCode;
        private string _PlanCodePN;
        private string _OulCodePN;
        private string _BizCode;
        private string _BgtSourCode;
        private string _AccKind;
        private string _BgtDepCode;

        /// <summary>
        /// Setters store values as given, with no trimming or validation.
        /// </summary>
        public int CodeVer
        {
            get { return _CodeVer; }
            set { _CodeVer = value; }
        }
        public Nullable<int> OulYear
        {
            get { return _OulYear; }
            set { _OulYear = value; }
        }
        public string PlanCode
        {
            get { return _PlanCode; }
            set { _PlanCode = value; }
        }
        public string OulCode
        {
            get { return _OulCode; }
            set { _OulCode = value; }
        }
        public string PlanCodePN
        {
            get { return _PlanCodePN; }
            set { _PlanCodePN = value; }
        }
        public string OulCodePN
        {
            get { return _OulCodePN; }
            set { _OulCodePN = value; }
        }
        public string BizCode
        {
            get { return _BizCode; }
            set { _BizCode = value; }
        }
        public string BgtSourCode
        {
            get { return _BgtSourCode; }
            set { _BgtSourCode = value; }
        }
        public string AccKind
        {
            get { return _AccKind; }
            set { _AccKind = value; }
        }
        public string BgtDepCode
        {
            get { return _BgtDepCode; }
            set { _BgtDepCode = value; }
        }
    }
}
