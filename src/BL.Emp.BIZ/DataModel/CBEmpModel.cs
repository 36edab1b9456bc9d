/*
 * Plain serializable property bags for three record shapes with no logic, so every rule about
 * their values lives in the code that fills and reads them. basFestivalGift and basEmpRPData share
 * empCode, empYearMon, SalaryCode and the remittance fields, so code handling either can read
 * those the same way. Nullable value types let a missing value stay null instead of becoming zero.
 */
using System;

namespace BL.Emp.BIZ.DataModel
{
    /// <summary>
    /// [Serializable] makes the runtime serializer include the compiler-generated backing field of
    /// each auto-property, so renaming a property changes the serialized shape.
    /// </summary>
    [Serializable]
    public class basFestivalGift
    {
        /// <summary>
        /// Year-month values are plain strings, and nothing here checks their format or length.
        /// </summary>
        public string formYearMon { get; set; }
        public string empCode { get; set; }
        public string fgfKind { get; set; }
        /// <summary>
        /// Null means no amount was set, which is distinct from 0.
        /// </summary>
        public decimal? fgfMoney { get; set; }
        public decimal? fgfTax { get; set; }
        public string fgfMemo { get; set; }
        public string empBoundYear { get; set; }
        public string empYearMon { get; set; }
        public string SalaryCode { get; set; }
        public DateTime? empRemitDate { get; set; }
        public string empRemitNo { get; set; }
        public string empRemitbat { get; set; }
        public string fgfEmailFlag { get; set; }
        public DateTime? CreateDTime { get; set; }
        public string CreateUser { get; set; }
        public DateTime? ModifyDTime { get; set; }
        public string ModifyUser { get; set; }
    }

    [Serializable]
    public class basPayName
    {
        public string payCode { get; set; }
        public string empCode { get; set; }
        /// <summary>
        /// Unlike the nullable numbers elsewhere, payKind is a plain int, so an unset value reads
        /// as 0.
        /// </summary>
        public int payKind { get; set; }
        public string payID { get; set; }
        public string payName { get; set; }
        public string payAliasNo { get; set; }
        public string payTalk1 { get; set; }
        public string payTel1 { get; set; }
        public string payTalk2 { get; set; }
        public string payTel2 { get; set; }
        public string payEMail { get; set; }
        public string payZipCode { get; set; }
        public string payAddress { get; set; }
        public string payShareKind { get; set; }
        public string payEditKind { get; set; }
        public string payDelKind { get; set; }
        public int? payCreateUserNo { get; set; }
        public DateTime? payCreateDTime { get; set; }
        public string payCreateUser { get; set; }
        public DateTime? payModifyDTime { get; set; }
        public string payModifyUser { get; set; }
        public string payGroup { get; set; }
        public string ranCode { get; set; }
        public string dptCode { get; set; }
        public string dptwCode { get; set; }
        /// <summary>
        /// These are strings, unlike the DateTime audit fields, so no date parsing happens on
        /// assignment.
        /// </summary>
        public string payStartDT { get; set; }
        public string payEndDT { get; set; }
        public string DataSour { get; set; }
        public string payMemo { get; set; }
    }

    [Serializable]
    public class basEmpRPData
    {
        public string empCode { get; set; }
        /// <summary>
        /// RPDate is the only non-nullable DateTime in these classes; if it is never assigned, it
        /// holds DateTime.MinValue.
        /// </summary>
        public DateTime RPDate { get; set; }
        public string RPCode { get; set; }
        public string RPKind { get; set; }
        public int? RPGroupNo { get; set; }
        public decimal? RPMoney { get; set; }
        public string RPMemo { get; set; }
        public int? RPCount { get; set; }
        public string RPDay { get; set; }
        public string RPClassCode { get; set; }
        public decimal? RPPay { get; set; }
        public decimal? RPMagPay { get; set; }
        public string RPEmailFlag { get; set; }
        public string empYearMon { get; set; }
        public string SalaryCode { get; set; }
        public DateTime? empRemitDate { get; set; }
        public string empRemitNo { get; set; }
        public string empRemitbat { get; set; }
        public DateTime? ModifyDTime { get; set; }
        public string ModifyUser { get; set; }
    }
}
