/*
 * Holds one codRPData record as plain properties: three strings plus the ModifyDTime and
 * ModifyUser pair. Each property is a direct get and set over a private field, with no checks or
 * defaults.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    [Serializable]
    public class codRPData
    {
        private string _RPCode;
        private string _RPName;
        private string _RPMemo;
        /// <summary>
        /// Nullable, so a record with no ModifyDTime holds null here rather than DateTime.MinValue.
        /// </summary>
        private DateTime? _ModifyDTime;
        private string _ModifyUser;

        #region 取得/設定 屬性
        public string RPCode
        {
            get { return this._RPCode; }
            set { this._RPCode = value; }
        }
        public string RPName
        {
            get { return this._RPName; }
            set { this._RPName = value; }
        }
        public string RPMemo
        {
            get { return this._RPMemo; }
            set { this._RPMemo = value; }
        }
        public DateTime? ModifyDTime
        {
            get { return this._ModifyDTime; }
            set { this._ModifyDTime = value; }
        }
        public string ModifyUser
        {
            get { return this._ModifyUser; }
            set { this._ModifyUser = value; }
        }
        #endregion
    }
}
