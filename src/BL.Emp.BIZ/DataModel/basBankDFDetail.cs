/*
 * Serializable holder describing how one field is laid out in a bank's fixed-format salary record,
 * from where it starts and how wide it is to how it is aligned, padded and defaulted. Each
 * property reads and writes its own backing field with no checks or conversion, so any value,
 * including null strings, is stored as given.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    /// <summary>
    /// 銀行薪資資料格式明細
    /// </summary>
    [Serializable]
    public class basBankDFDetail
    {
        private string _BankNo;
        /// <summary>
        /// OrderNo is a plain int, so it reads 0 until it is set.
        /// </summary>
        private int _OrderNo;
        private string _RowPosition;
        private string _FieldName;
        /// <summary>
        /// Start position, size and decimal count are nullable, so null marks a value that was
        /// never set, as distinct from 0.
        /// </summary>
        private int? _StartPosition;
        private int? _FieldSize;
        private int? _DecimalNum;
        private string _Alignment;
        private string _FillContent;
        private string _DefaultValue;
        private string _VariableName;
        private string _Memo;

        /// <summary>
        /// 銀行代號
        /// </summary>
        public string BankNo
        {
            get { return _BankNo; }
            set { _BankNo = value; }
        }

        /// <summary>
        /// 順序
        /// </summary>
        public int OrderNo
        {
            get { return _OrderNo; }
            set { _OrderNo = value; }
        }

        /// <summary>
        /// 列位置
        /// </summary>
        public string RowPosition
        {
            get { return _RowPosition; }
            set { _RowPosition = value; }
        }

        /// <summary>
        /// 欄位名稱
        /// </summary>
        public string FieldName
        {
            get { return _FieldName; }
            set { _FieldName = value; }
        }

        /// <summary>
        /// 起始位置
        /// </summary>
        public int? StartPosition
        {
            get { return _StartPosition; }
            set { _StartPosition = value; }
        }

        /// <summary>
        /// 欄位長度
        /// </summary>
        public int? FieldSize
        {
            get { return _FieldSize; }
            set { _FieldSize = value; }
        }

        /// <summary>
        /// 小數位數
        /// </summary>
        public int? DecimalNum
        {
            get { return _DecimalNum; }
            set { _DecimalNum = value; }
        }

        /// <summary>
        /// 對齊方式
        /// </summary>
        public string Alignment
        {
            get { return _Alignment; }
            set { _Alignment = value; }
        }

        /// <summary>
        /// 填補內容
        /// </summary>
        public string FillContent
        {
            get { return _FillContent; }
            set { _FillContent = value; }
        }

        /// <summary>
        /// 預設值
        /// </summary>
        public string DefaultValue
        {
            get { return _DefaultValue; }
            set { _DefaultValue = value; }
        }

        /// <summary>
        /// 變數名稱
        /// </summary>
        public string VariableName
        {
            get { return _VariableName; }
            set { _VariableName = value; }
        }

        /// <summary>
        /// 說明
        /// </summary>
        public string Memo
        {
            get { return _Memo; }
            set { _Memo = value; }
        }
    }
}
