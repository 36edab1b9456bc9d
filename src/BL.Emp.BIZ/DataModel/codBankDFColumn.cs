/*
 * Holds three strings, cbcCode, cbcName and cbcField, as plain properties over private fields with
 * no checks or defaults.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    /// <summary>
    /// Serializable makes the three private backing fields the state that serialization writes and
    /// reads.
    /// </summary>
    [Serializable()]
    public class codBankDFColumn
    {
        private string _cbcCode;
        private string _cbcName;
        private string _cbcField;

        #region 取得/設定 屬性
        public string cbcCode
        {
            get { return this._cbcCode; }
            set { this._cbcCode = value; }
        }
        public string cbcName
        {
            get { return this._cbcName; }
            set { this._cbcName = value; }
        }
        public string cbcField
        {
            get { return this._cbcField; }
            set { this._cbcField = value; }
        }
        #endregion
    }
}
