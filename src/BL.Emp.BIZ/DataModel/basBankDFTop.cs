/*
 * Holds one bank record as plain get/set properties, each over its own private field, with no
 * logic, validation or defaults. Every string starts as null and both int? values start without a
 * value, so an unset number stays distinct from zero. The class is marked [Serializable], so
 * binary serialization stores the private fields by their names; renaming a field changes the
 * stored form, while renaming only a property does not.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    /// <summary>
    /// Class For Table basBankDFTop
    /// </summary>
    [Serializable()]
    public class basBankDFTop
    {
        string _BankNo;
        public string BankNo
        {
            get { return _BankNo; }
            set { _BankNo = value; }
        }
        string _BankName;
        public string BankName
        {
            get { return _BankName; }
            set { _BankName = value; }
        }
        string _BranchNo;
        public string BranchNo
        {
            get { return _BranchNo; }
            set { _BranchNo = value; }
        }
        string _PayBankAccount;
        public string PayBankAccount
        {
            get { return _PayBankAccount; }
            set { _PayBankAccount = value; }
        }
        string _CompanyNo;
        public string CompanyNo
        {
            get { return _CompanyNo; }
            set { _CompanyNo = value; }
        }
        string _Row1Flag;
        public string Row1Flag
        {
            get { return _Row1Flag; }
            set { _Row1Flag = value; }
        }
        string _RowLFlag;
        public string RowLFlag
        {
            get { return _RowLFlag; }
            set { _RowLFlag = value; }
        }
        /// <summary>
        /// Held as a string, unlike FileLength, so nothing here checks that it is numeric or in any
        /// range.
        /// </summary>
        string _YearLength;
        public string YearLength
        {
            get { return _YearLength; }
            set { _YearLength = value; }
        }
        /// <summary>
        /// Nullable, so a caller must check HasValue before using it; a missing length is not read
        /// as 0.
        /// </summary>
        int? _FileLength;
        public int? FileLength
        {
            get { return _FileLength; }
            set { _FileLength = value; }
        }
        string _UseFlag;
        public string UseFlag
        {
            get { return _UseFlag; }
            set { _UseFlag = value; }
        }
        /// <summary>
        /// Also nullable and unchecked; any int, including negative values, is accepted as set.
        /// </summary>
        int? _DoubleBytes;
        public int? DoubleBytes
        {
            get { return _DoubleBytes; }
            set { _DoubleBytes = value; }
        }
        string _BankPayKind;
        public string BankPayKind
        {
            get { return _BankPayKind; }
            set { _BankPayKind = value; }
        }
        string _BankMemo;
        public string BankMemo
        {
            get { return _BankMemo; }
            set { _BankMemo = value; }
        }
    }
}
