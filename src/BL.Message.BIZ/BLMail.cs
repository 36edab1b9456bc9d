/*
 * Sends e-mail to recipient lists and can record a sent message in the message tables. Each
 * non-obsolete send overload first turns its recipient source (a message group number, payer
 * codes, a MailAddress list or a caller's DataTable) into a table through GetToData and stores it
 * in the per-thread gDt. Template overloads then get the body through GetBodyData, from a stored
 * template number or a template file, and everything ends in a private SendMail that turns rows
 * into MailAddress objects and calls the Mail class. Plain-body overloads pass no variable
 * dictionary, so all recipients go out in one send; the template overloads always pass one, so a
 * message is sent per row with that row's column values added as variables. LogMail stands apart:
 * it writes one message row and one row per recipient under its own transaction, and returns error
 * text instead of throwing when building or inserting those rows fails.
 */
using System;
using System.Collections.Generic;
using ToolsFun;
using System.Data;
using MailTool;
using System.IO;
using System.Net.Mail;
using System.Text.RegularExpressions;
using System.Data.SqlClient;
using System.Transactions;
using Sys.BusinessLayer.Info;

namespace BL.Message.BIZ
{
    /// <summary>
    /// All members are static. Callers pick an overload by recipient source and by body source
    /// (literal text, template number or template file). Each send overload returns the
    /// concatenated result text of its sends, and an empty recipient table yields a message instead
    /// of an exception.
    /// </summary>
    public class BLMail
    {
        /// <summary>
        /// Recipient source read by GetToData, and each value fixes what pObject must hold.
        /// MsgGroupNo takes one value whose text parses as an int. PayCode takes the payer code
        /// array itself. MailAddress takes one List&lt;MailAddress&gt;. Dt takes the table followed
        /// by the name, e-mail and code column names.
        /// </summary>
        private enum ToType
        {
            MsgGroupNo,
            PayCode,
            MailAddress,
            Dt
        }

        /// <summary>
        /// Body source read by GetBodyData. Body is literal text in pObject[0]. MmtNo is a template
        /// number plus the dictionary that receives the template's mode pairs. TemplatePath is a
        /// file path whose text is read in full.
        /// </summary>
        private enum BodyType
        {
            Body,
            MmtNo,
            TemplatePath
        }

        /// <summary>
        /// One per thread, so calls running at the same time keep their own recipients. Each public
        /// entry point overwrites it with its own recipient table just before sending, so it only
        /// holds meaning inside that one call.
        /// </summary>
        [ThreadStatic]
        private static DataTable gDt = null;

        /// <summary>
        /// Builds the recipient table for one send. A branch that gets too few arguments returns a
        /// new table with no columns and no rows, and the private SendMail reports that as having
        /// nothing to send instead of failing on the missing columns.
        /// </summary>
        private static DataTable GetToData(ToType pToType, params object[] pObject)
        {
            DataTable lReturnDt = new DataTable();

            if (pToType == ToType.MsgGroupNo)
            {
                if (pObject.Length > 0)
                {
                    int MsgGroupNo = 0;
                    // Text that does not parse leaves MsgGroupNo at 0, and that 0 is still passed
                    // to the lookup.
                    int.TryParse(pObject[0].ToString(), out MsgGroupNo);

                    lReturnDt = BLMmsGroupName.SelectMailListData(MsgGroupNo);
                }
            }
            else if (pToType == ToType.PayCode)
            {
                // Callers pass their string[] directly as the params array (array covariance), so
                // pObject is the code array itself. An empty array skips the lookup and yields an
                // empty table, and a null array makes this Length check throw
                // NullReferenceException.
                if (pObject.Length > 0)
                {
                    // The cast back works only because pObject's runtime type is string[]; codes
                    // passed as separate object arguments would arrive in an object[] and throw
                    // InvalidCastException here.
                    string[] PayCode = (string[])pObject;

                    lReturnDt = BLBasPayName.SelectData(PayCode);
                }
            }
            else if (pToType == ToType.MailAddress)
            {
                if (pObject.Length > 0)
                {
                    // These names are the defaults the private SendMail falls back to, so rows
                    // built here need no column names from the caller. payCode is never set and
                    // stays DBNull, which reads as an empty string later.
                    lReturnDt.Columns.Add("payEMail");
                    lReturnDt.Columns.Add("payName");
                    lReturnDt.Columns.Add("payCode");

                    // pObject[0] must be a List<MailAddress>. A null list passes the cast but
                    // makes the foreach throw NullReferenceException.
                    List<MailAddress> MailAddressList = (List<MailAddress>)pObject[0];

                    foreach (MailAddress Recipient in MailAddressList)
                    {
                        DataRow Row = lReturnDt.NewRow();
                        Row["payEMail"] = Recipient.Address;
                        Row["payName"] = Recipient.DisplayName;
                        lReturnDt.Rows.Add(Row);
                    }
                }
            }
            else if (pToType == ToType.Dt)
            {
                // Needs all four entries: table, name column, e-mail column and code column. With
                // fewer, the caller's table is ignored and an empty table is returned.
                if (pObject.Length > 3)
                {
                    // The returned table is the caller's own DataTable instance, not a copy, so
                    // whatever CopyColumn does to it is visible to the caller.
                    lReturnDt = (DataTable)pObject[0];

                    string Name = pObject[1] != null ? pObject[1].ToString() : null;
                    string Email = pObject[2] != null ? pObject[2].ToString() : null;
                    string Code = pObject[3] != null ? pObject[3].ToString() : null;

                    // The pairing is positional: the name column maps to payName, the e-mail
                    // column to payEMail and the code column to payCode. A null entry is passed
                    // through as null.
                    BL.Message.BIZ.Base.BaseMethod.CopyColumn(lReturnDt, new string[] { Name, Email, Code }, new string[] { "payName", "payEMail", "payCode" });
                }
            }

            return lReturnDt;
        }

        /// <summary>
        /// Returns the body text for one send, or null when the source yields nothing (too few
        /// arguments, or no template row for the number). For MmtNo it also fills the caller's
        /// dictionary, which is how the template's mode settings reach the send as variables.
        /// </summary>
        private static string GetBodyData(BodyType pBodyType, params object[] pObject)
        {
            string lReturnBody = null;

            if (pBodyType == BodyType.Body)
            {
                if (pObject.Length > 0)
                    lReturnBody = pObject[0] != null ? pObject[0].ToString() : null;
            }
            else if (pBodyType == BodyType.MmtNo)
            {
                // Needs both the template number and the dictionary. With only one argument
                // nothing is looked up and null is returned.
                if (pObject.Length > 1)
                {
                    int lMmtNo = 0;
                    string lMode = "";
                    Dictionary<string, string> lVariable = null;
                    // pObject[1] is the caller's dictionary and is filled in place. It must not be
                    // null when the template has a mode string, because ContainsKey would then
                    // throw.
                    int.TryParse(pObject[0].ToString(), out lMmtNo);
                    lVariable = (Dictionary<string, string>)pObject[1];

                    DataTable lDt = BLMmsMsgTemplate.SelectData(lMmtNo);
                    // Only the first row of the lookup is used. With no row the body stays null
                    // and lMode stays empty, so no variables are added.
                    if (lDt.Rows.Count > 0)
                    {
                        lReturnBody = lDt.Rows[0]["mmtContent"].ToString();
                        lMode = lDt.Rows[0]["mmtMode"].ToString();
                    }
                    if (!string.IsNullOrEmpty(lMode))
                    {
                        // Each match is a key=value pair between ampersands. For the mode
                        // "a=1&b=2" the matches give a→1 and b→2; a piece with no equals sign,
                        // such as "x" in "x&a=1", yields no match and is dropped.
                        Regex r = new Regex("([^&]*)=([^&]*)");
                        MatchCollection Ms = r.Matches(lMode);
                        foreach (Match M in Ms)
                        {
                            // Only the first occurrence of a key is kept, and keys already in the
                            // caller's dictionary are not overwritten. Callers run this before
                            // adding their own variables, so a template mode value wins over a
                            // caller value with the same key.
                            if (!lVariable.ContainsKey(M.Groups[1].Value))
                            {
                                lVariable.Add(M.Groups[1].Value, M.Groups[2].Value);
                            }
                        }
                    }
                }
            }
            else if (pBodyType == BodyType.TemplatePath)
            {
                if (pObject.Length > 0)
                {
                    string TemplatePath = pObject[0] != null ? pObject[0].ToString() : null;
                    // A null or empty path throws instead of returning null. Template-file sends
                    // therefore stop before any recipient is mailed, although the recipient lookup
                    // has already run.
                    if (string.IsNullOrEmpty(TemplatePath))
                    {
                        throw new Exception("請輸入樣板檔路徑！");
                    }
                    // A path to a file that does not exist throws too. An existing file is read
                    // whole as the body, with no variables taken from it.
                    if (!File.Exists(TemplatePath))
                    {
                        throw new Exception("樣板檔路徑的檔案不存在！");
                    }
                    lReturnBody = File.ReadAllText(TemplatePath);
                }
            }

            return lReturnBody;
        }

        /// <summary>
        /// Core sender for all non-obsolete overloads. pName, pEmail and pCode name the columns to
        /// read, each falling back to payName, payEMail or payCode when null or empty. With
        /// pVariable null it makes one send to every row; otherwise one send per row. The result
        /// texts of the Mail calls are joined in row order into the returned string.
        /// </summary>
        private static string SendMail(DataTable pPayListDt, string pName, string pEmail, string pCode, string pSubject, string pBody, Dictionary<string, string> pVariable, int? pMsgGroupNo)
        {
            List<MailAddress> To = null;
            List<string> ToBccCode = null;
            // Example: pName null and pEmail "mail" give Name = "payName" and Email = "mail". All
            // three columns must exist in the table, because reading a missing column through the
            // DataRow indexer throws ArgumentException.
            string Name = (!string.IsNullOrEmpty(pName)) ? pName : "payName";
            string Email = (!string.IsNullOrEmpty(pEmail)) ? pEmail : "payEMail";
            string Code = (!string.IsNullOrEmpty(pCode)) ? pCode : "payCode";
            string lReturnResult = "";

            // An empty table, including the column-less one GetToData returns on bad input, never
            // reaches the column reads below and only yields the no-data message.
            if (pPayListDt.Rows.Count > 0)
            {
                // A null dictionary selects the batched send. Every template overload passes a
                // non-null dictionary, so only the plain-body overloads reach this branch.
                if (pVariable == null)
                {
                    To = new List<MailAddress>();
                    ToBccCode = new List<string>();
                    foreach (DataRow Row in pPayListDt.Rows)
                    {
                        string lEmail = Row[Email].ToString();
                        // A blank name falls back to the address, so no recipient goes out with an
                        // empty display name. A row with a blank address is left out of the send,
                        // and an address MailAddress cannot parse throws FormatException, ending
                        // the whole call before anything is sent.
                        string lName = (Row[Name].ToString() == "") ? lEmail : Row[Name].ToString();
                        if (!string.IsNullOrEmpty(lEmail))
                            To.Add(new MailAddress(lEmail, lName));
                        ToBccCode.Add(Row[Code].ToString());
                    }
                    // pBody goes by reference, so the Mail call may replace it; this branch makes
                    // only one send, so no later row can see the changed text.
                    lReturnResult += Mail.SendMailOnlyToBcc(To, pSubject, ref pBody);
                }
                else
                {
                    // Per-row mode: each row gets its own recipient list and variable dictionary,
                    // so one row's values never reach another row's message. A FormatException
                    // from a bad address on a later row stops the loop after the earlier rows have
                    // already been sent.
                    foreach (DataRow Row in pPayListDt.Rows)
                    {
                        string lEmail = Row[Email].ToString();
                        string lName = (Row[Name].ToString() == "") ? lEmail : Row[Name].ToString();
                        To = new List<MailAddress>();
                        ToBccCode = new List<string>();
                        // When a row's address is blank, To stays empty but the send call for that
                        // row is still made.
                        if (!string.IsNullOrEmpty(lEmail))
                            To.Add(new MailAddress(lEmail, lName));
                        ToBccCode.Add(Row[Code].ToString());
                        // Incoming variables go in first, and columns only fill keys that are
                        // still free. Example: pVariable {payName: "Dear member"} with a row whose
                        // payName is "Amy" keeps "Dear member", while a column amount holding 100
                        // adds amount→"100".
                        Dictionary<string, string> lVariable = new Dictionary<string, string>();
                        foreach (KeyValuePair<string, string> Item in pVariable)
                        {
                            if (!lVariable.ContainsKey(Item.Key))
                            {
                                lVariable.Add(Item.Key, Item.Value);
                            }
                        }
                        foreach (DataColumn Column in pPayListDt.Columns)
                        {
                            if (!lVariable.ContainsKey(Column.ColumnName))
                            {
                                // Values are taken with ToString, so DBNull becomes an empty
                                // string and numbers follow the current culture's formatting.
                                lVariable.Add(Column.ColumnName, Row[Column.ColumnName].ToString());
                            }
                        }
                        // Each row starts from the unexpanded template: the Mail call gets
                        // tempBody by reference and may replace it with the filled-in text, and
                        // handing it pBody itself would pass that filled text on to the next row.
                        string tempBody = pBody;
                        lReturnResult += Mail.SendMailOnlyToBccDynamic(To, pSubject, ref tempBody, lVariable);
                    }
                }
                return lReturnResult;
            }
            else
            {
                // Returned instead of throwing when the recipient table has no rows; the text says
                // there is nothing to send.
                return "沒有資料可以寄出！";
            }

        }

        /// <summary>
        /// 寄信（透過訊息分組編號）
        /// </summary>
        /// <param name="pMsgGroupNo">訊息分組編號</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pBody">內容</param>
        public static string SendMail(int pMsgGroupNo, string pSubject, string pBody)
        {
            // The int is boxed into a one-element params array and read back in GetToData through
            // ToString and int.TryParse. No variables are passed, so every group member goes out
            // in a single send.
            gDt = GetToData(ToType.MsgGroupNo, pMsgGroupNo);

            return SendMail(gDt, null, null, null, pSubject, pBody, null, pMsgGroupNo);
        }
        /// <summary>
        /// 寄信（透過付款人代號）
        /// </summary>
        /// <param name="pPayCode">付款人代號陣列</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pBody">內容</param>
        public static string SendMail(string[] pPayCode, string pSubject, string pBody)
        {
            // The string[] becomes the params array itself (see GetToData). A plain body with no
            // variables means one send to every payer found.
            gDt = GetToData(ToType.PayCode, pPayCode);

            return SendMail(gDt, null, null, null, pSubject, pBody, null, null);
        }
        /// <summary>
        /// 寄信（透過郵件地址物件）
        /// </summary>
        /// <param name="pMailAddress">郵件物件</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pBody">內容</param>
        public static string SendMail(List<MailAddress> pMailAddress, string pSubject, string pBody)
        {
            // The list is wrapped as the only params element, and its addresses and display names
            // become rows under the default column names.
            gDt = GetToData(ToType.MailAddress, pMailAddress);

            return SendMail(gDt, null, null, null, pSubject, pBody, null, null);
        }
        /// <summary>
        /// Maps the caller's name, e-mail and code columns in GetToData, then sends with the
        /// default names, so payName, payEMail and payCode must be on the table once the mapping is
        /// done.
        /// </summary>
        private static string SendMail(DataTable pDt, string pName, string pEmail, string pCode, string pSubject, string pBody)
        {
            gDt = GetToData(ToType.Dt, pDt, pName, pEmail, pCode);

            return SendMail(gDt, null, null, null, pSubject, pBody, null, null);
        }
        /// <summary>
        /// Uses one column as both the name and the address source. The send reads pDt with that
        /// column for both and with payCode for the code, so a payCode column must be present by
        /// the time the rows are read.
        /// </summary>
        public static string SendMail(DataTable pDt, string pEmail, string pSubject, string pBody)
        {
            gDt = GetToData(ToType.Dt, pDt, pEmail, pEmail, null);

            return SendMail(pDt, pEmail, pEmail, null, pSubject, pBody, null, null);
        }
        /// <summary>
        /// Maps the given name and e-mail columns with no code column, then reads the rows through
        /// the default column names.
        /// </summary>
        public static string SendMail(DataTable pDt, string pName, string pEmail, string pSubject, string pBody)
        {
            gDt = GetToData(ToType.Dt, pDt, pName, pEmail, null);

            return SendMail(gDt, null, null, null, pSubject, pBody, null, null);
        }

        /// <summary>
        /// 寄信（透過訊息分組編號、訊息樣板路徑）
        /// </summary>
        /// <param name="pMsgGroupNo">訊息分組編號</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pMmtNo">訊息樣板編號</param>
        public static string SendMailByMmtNo(int pMsgGroupNo, string pSubject, int pMmtNo)
        {
            // A null dictionary means no extra variables; the four-argument overload still builds
            // its own dictionary, so sending is per member.
            return SendMailByMmtNo(pMsgGroupNo, pSubject, pMmtNo, null);
        }
        /// <summary>
        /// 寄信（透過訊息分組編號、訊息樣板路徑）
        /// </summary>
        /// <param name="pMsgGroupNo">訊息分組編號</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pMmtNo">訊息樣板編號</param>
        /// <param name="pVariable">變數內容</param>
        public static string SendMailByMmtNo(int pMsgGroupNo, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            // Starts empty and is filled first by GetBodyData with the template's mode pairs, then
            // by pVariable. It is never null, so the core sender always sends one message per
            // group member.
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            object[] lObject = new object[] { pMsgGroupNo };
            // Recipients are resolved before the template, so the group lookup runs even when the
            // template number matches no row.
            gDt = GetToData(ToType.MsgGroupNo, lObject);

            lObject = new object[] { pMmtNo, lVariable };
            // With no template row lBody is null, and that null body is still passed on to every
            // send.
            lBody = GetBodyData(BodyType.MmtNo, lObject);

            // pVariable only fills keys the template mode left unset. Example: mode "greet=Hi"
            // with pVariable {greet: Hello, amount: 10} keeps greet→Hi and adds amount→10.
            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, null, null, null, pSubject, lBody, lVariable, pMsgGroupNo);
        }
        /// <summary>
        /// 寄信（透過付款人代號、訊息樣板路徑）
        /// </summary>
        /// <param name="pPayCode">付款人代號陣列</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pMmtNo">訊息樣板編號</param>
        public static string SendMailByMmtNo(string[] pPayCode, string pSubject, int pMmtNo)
        {
            return SendMailByMmtNo(pPayCode, pSubject, pMmtNo, null);
        }
        /// <summary>
        /// 寄信（透過付款人代號、訊息樣板路徑）
        /// </summary>
        /// <param name="pPayCode">付款人代號陣列</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pMmtNo">訊息樣板編號</param>
        /// <param name="pVariable">變數內容</param>
        public static string SendMailByMmtNo(string[] pPayCode, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            // Same flow as the group-number overload, starting from payer codes; an empty code
            // array gives an empty table and the no-data message.
            gDt = GetToData(ToType.PayCode, pPayCode);

            object[] lObject = new object[] { pMmtNo, lVariable };
            lBody = GetBodyData(BodyType.MmtNo, lObject);

            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, null, null, null, pSubject, lBody, lVariable, null);
        }
        /// <summary>
        /// 寄信（透過郵件地址物件、訊息樣板路徑）
        /// </summary>
        /// <param name="pMailAddress">郵件物件</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pMmtNo">訊息樣板編號</param>
        public static string SendMailByMmtNo(List<MailAddress> pMailAddress, string pSubject, int pMmtNo)
        {
            return SendMailByMmtNo(pMailAddress, pSubject, pMmtNo, null);
        }
        /// <summary>
        /// 寄信（透過郵件地址物件、訊息樣板路徑）
        /// </summary>
        /// <param name="pMailAddress">郵件物件</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pMmtNo">訊息樣板編號</param>
        /// <param name="pVariable">變數內容</param>
        public static string SendMailByMmtNo(List<MailAddress> pMailAddress, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            object[] lObject = new object[] { pMailAddress };
            // Same flow as the group-number overload, starting from a MailAddress list whose rows
            // carry no payer code.
            gDt = GetToData(ToType.MailAddress, lObject);

            lObject = new object[] { pMmtNo, lVariable };
            lBody = GetBodyData(BodyType.MmtNo, lObject);

            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, null, null, null, pSubject, lBody, lVariable, null);
        }
        private static string SendMailByMmtNo(DataTable pDt, string pName, string pEmail, string pCode, string pSubject, int pMmtNo)
        {
            return SendMailByMmtNo(pDt, pName, pEmail, pCode, pSubject, pMmtNo, null);
        }
        /// <summary>
        /// Shared body of the DataTable template overloads. pDt is mapped through GetToData, and
        /// the caller's column names also go to the core sender, so rows are read through those
        /// names and not through the defaults.
        /// </summary>
        private static string SendMailByMmtNo(DataTable pDt, string pName, string pEmail, string pCode, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            object[] lObject = new object[] { pDt, pName, pEmail, pCode };
            // lObject holds exactly the four entries the Dt branch of GetToData needs.
            gDt = GetToData(ToType.Dt, lObject);

            lObject = new object[] { pMmtNo, lVariable };
            lBody = GetBodyData(BodyType.MmtNo, lObject);

            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, pName, pEmail, pCode, pSubject, lBody, lVariable, null);
        }
        /// <summary>
        /// Public wrappers pass the single e-mail column as both the name and the address source
        /// and leave the code column to the payCode default.
        /// </summary>
        public static string SendMailByMmtNo(DataTable pDt, string pEmail, string pSubject, int pMmtNo)
        {
            return SendMailByMmtNo(pDt, pEmail, pEmail, null, pSubject, pMmtNo);
        }
        public static string SendMailByMmtNo(DataTable pDt, string pEmail, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            return SendMailByMmtNo(pDt, pEmail, pEmail, null, pSubject, pMmtNo, pVariable);
        }
        /// <summary>
        /// Separate name and e-mail columns, with the code column again left to the payCode
        /// default.
        /// </summary>
        public static string SendMailByMmtNo(DataTable pDt, string pName, string pEmail, string pSubject, int pMmtNo)
        {
            return SendMailByMmtNo(pDt, pName, pEmail, null, pSubject, pMmtNo);
        }
        public static string SendMailByMmtNo(DataTable pDt, string pName, string pEmail, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            return SendMailByMmtNo(pDt, pName, pEmail, null, pSubject, pMmtNo, pVariable);
        }

        /// <summary>
        /// 寄信（透過訊息分組編號、訊息樣板路徑）
        /// </summary>
        /// <param name="pMsgGroupNo">訊息分組編號</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pTemplatePath">訊息樣板路徑</param>
        public static string SendMailByTemplateFile(int pMsgGroupNo, string pSubject, string pTemplatePath)
        {
            // A null dictionary leaves only the per-row column values as variables; sending is
            // still one message per group member.
            return SendMailByTemplateFile(pMsgGroupNo, pSubject, pTemplatePath, null);
        }
        /// <summary>
        /// 寄信（透過訊息分組編號、訊息樣板路徑）
        /// </summary>
        /// <param name="pMsgGroupNo">訊息分組編號</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pTemplatePath">訊息樣板路徑</param>
        /// <param name="pVariable">變數內容</param>
        public static string SendMailByTemplateFile(int pMsgGroupNo, string pSubject, string pTemplatePath, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            object[] lObject = new object[] { pMsgGroupNo };
            gDt = GetToData(ToType.MsgGroupNo, lObject);

            lObject = new object[] { pTemplatePath };
            // Throws for an empty or missing path after the group lookup has run but before any
            // mail is sent.
            lBody = GetBodyData(BodyType.TemplatePath, lObject);

            // Template files bring no mode pairs, so lVariable ends up as a copy of pVariable, or
            // empty when none is given.
            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, null, null, null, pSubject, lBody, lVariable, pMsgGroupNo);
        }
        /// <summary>
        /// 寄信（透過付款人代號、訊息樣板路徑）
        /// </summary>
        /// <param name="pPayCode">付款人代號陣列</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pTemplatePath">訊息樣板路徑</param>
        public static string SendMailByTemplateFile(string[] pPayCode, string pSubject, string pTemplatePath)
        {
            return SendMailByTemplateFile(pPayCode, pSubject, pTemplatePath, null);
        }
        /// <summary>
        /// 寄信（透過付款人代號、訊息樣板路徑）
        /// </summary>
        /// <param name="pPayCode">付款人代號陣列</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pTemplatePath">訊息樣板路徑</param>
        /// <param name="pVariable">變數內容</param>
        public static string SendMailByTemplateFile(string[] pPayCode, string pSubject, string pTemplatePath, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            // Same flow as the group-number file overload, starting from payer codes.
            gDt = GetToData(ToType.PayCode, pPayCode);

            object[] lObject = new object[] { pTemplatePath };
            lBody = GetBodyData(BodyType.TemplatePath, lObject);

            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, null, null, null, pSubject, lBody, lVariable, null);
        }
        /// <summary>
        /// 寄信（透過郵件地址物件、訊息樣板路徑）
        /// </summary>
        /// <param name="pMailAddress">郵件物件</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pTemplatePath">訊息樣板路徑</param>
        public static string SendMailByTemplateFile(List<MailAddress> pMailAddress, string pSubject, string pTemplatePath)
        {
            return SendMailByTemplateFile(pMailAddress, pSubject, pTemplatePath, null);
        }
        /// <summary>
        /// 寄信（透過郵件地址物件、訊息樣板路徑）
        /// </summary>
        /// <param name="pMailAddress">郵件物件</param>
        /// <param name="pSubject">主旨</param>
        /// <param name="pTemplatePath">訊息樣板路徑</param>
        /// <param name="pVariable">變數內容</param>
        public static string SendMailByTemplateFile(List<MailAddress> pMailAddress, string pSubject, string pTemplatePath, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            object[] lObject = new object[] { pMailAddress };
            // Same flow, starting from a MailAddress list; the list is wrapped as one params
            // element.
            gDt = GetToData(ToType.MailAddress, lObject);

            lObject = new object[] { pTemplatePath };
            lBody = GetBodyData(BodyType.TemplatePath, lObject);

            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, null, null, null, pSubject, lBody, lVariable, null);
        }
        private static string SendMailByTemplateFile(DataTable pDt, string pName, string pEmail, string pCode, string pSubject, string pTemplatePath)
        {
            return SendMailByTemplateFile(pDt, pName, pEmail, pCode, pSubject, pTemplatePath, null);
        }
        /// <summary>
        /// Maps pDt through GetToData but sends from pDt with the default column names, so the
        /// table must carry payName, payEMail and payCode once the mapping is done.
        /// </summary>
        private static string SendMailByTemplateFile(DataTable pDt, string pName, string pEmail, string pCode, string pSubject, string pTemplatePath, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            Dictionary<string, string> lVariable = new Dictionary<string, string>();

            object[] lObject = new object[] { pDt, pName, pEmail, pCode };
            gDt = GetToData(ToType.Dt, lObject);

            lObject = new object[] { pTemplatePath };
            lBody = GetBodyData(BodyType.TemplatePath, lObject);

            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(pDt, null, null, null, pSubject, lBody, lVariable, null);
        }
        /// <summary>
        /// Public wrappers pass the single e-mail column as both the name and the address source
        /// and no code column.
        /// </summary>
        public static string SendMailByTemplateFile(DataTable pDt, string pEmail, string pSubject, string pTemplatePath)
        {
            return SendMailByTemplateFile(pDt, pEmail, pEmail, null, pSubject, pTemplatePath);
        }
        public static string SendMailByTemplateFile(DataTable pDt, string pEmail, string pSubject, string pTemplatePath, Dictionary<string, string> pVariable)
        {
            return SendMailByTemplateFile(pDt, pEmail, pEmail, null, pSubject, pTemplatePath, pVariable);
        }
        /// <summary>
        /// Separate name and e-mail columns, with no code column.
        /// </summary>
        public static string SendMailByTemplateFile(DataTable pDt, string pName, string pEmail, string pSubject, string pTemplatePath)
        {
            return SendMailByTemplateFile(pDt, pName, pEmail, null, pSubject, pTemplatePath);
        }
        public static string SendMailByTemplateFile(DataTable pDt, string pName, string pEmail, string pSubject, string pTemplatePath, Dictionary<string, string> pVariable)
        {
            return SendMailByTemplateFile(pDt, pName, pEmail, null, pSubject, pTemplatePath, pVariable);
        }

        /// <summary>
        /// 寄信記錄 (不中斷寄信)
        /// </summary>
        /// <param name="pSubject">主旨</param>
        /// <param name="pBody">內容</param>
        /// <param name="pMsgGroupNo">群體編號</param>
        public static string LogMail(List<MailAddress> pTo, string pSubject, string pBody, int? pMsgGroupNo, List<string> payCode)
        {
            //備份必用參數
            int InsertMsm = 0;
            //備份
            string BackupReturn = "";
            //寄信日誌Start
            TransactionScope tran = new TransactionScope(TransactionScopeOption.RequiresNew);
            // The record is written under a RequiresNew TransactionScope, so it neither joins nor
            // rolls back with any transaction the caller has open. The scope is completed only
            // after the SQL transaction commits, and disposing it without Complete discards it.
            try
            {
                // Errors while creating or opening the connection or starting the SQL transaction
                // lie outside the inner catch. They propagate as exceptions once the finally
                // blocks have run, instead of becoming the returned message.
                SqlConnection conn = MsDbFun.NewConn(null, null);
                //連線資料庫
                conn.Open();
                //交易開始
                SqlTransaction tran_sq = conn.BeginTransaction();
                try
                {
                    try
                    {
                        //備份Start
                        //取得備份資料
                        DataTable mmsMessageInformation = BLMmsMessage.SelectData(0, 0);
                        // Both SelectData(0, 0) results serve as row templates: rows made with
                        // NewRow take those tables' columns.
                        DataTable mmsSendedInformation = BLMmsSended.SelectData(0, 0);
                        //取得序號
                        InsertMsm = MsDbFun.GetDbTableYearInc("mmsMessage", "msmYear", SysSessions.default_Year, "msmNo", 1, false, ref conn, ref tran_sq);
                        //創建信件資料
                        object msgGroupNo = null;
                        // A missing group number is stored as DBNull.Value on the message row and
                        // on every recipient row.
                        if (!pMsgGroupNo.HasValue)
                        { msgGroupNo = System.DBNull.Value; }
                        else
                        { msgGroupNo = pMsgGroupNo; }
                        //製作訊息檔
                        DataRow rw = mmsMessageInformation.NewRow();
                        // The message number comes from GetDbTableYearInc on the same connection
                        // and transaction, keyed by SysSessions.default_Year. Every row written
                        // here carries this same year and number.
                        rw["msmYear"] = SysSessions.default_Year;
                        rw["msmNo"] = InsertMsm;
                        rw["msgGroupNo"] = msgGroupNo;
                        rw["msmTitle"] = pSubject;
                        rw["msmContent"] = pBody;
                        // No attachment is recorded; the column gets an empty string.
                        rw["msmAttachment"] = "";
                        mmsMessageInformation.Rows.Add(rw);
                        //製作傳送訊息檔
                        DataRow rwSended;
                        // One recipient row per entry of pTo. payCode is read at the same index,
                        // so it needs at least pTo.Count entries; a shorter or null payCode list,
                        // or a null pTo, throws inside the try and ends in the catch.
                        for (int j = 0; j < pTo.Count; j++)
                        {
                            rwSended = mmsSendedInformation.NewRow();
                            rwSended["msmYear"] = SysSessions.default_Year;
                            rwSended["msmNo"] = InsertMsm;
                            rwSended["payCode"] = payCode[j].ToString();
                            rwSended["msgGroupNo"] = msgGroupNo;
                            rwSended["msmEMail"] = pTo[j].Address;
                            rwSended["msmName"] = pTo[j].DisplayName;
                            mmsSendedInformation.Rows.Add(rwSended);
                        }
                        //備份
                        BLMmsMessage.InsertData(mmsMessageInformation);
                        BLMmsSended.InsertData(mmsSendedInformation);
                        // Commit runs before Complete, so the scope is marked complete only once
                        // the SQL transaction has committed.
                        tran_sq.Commit();
                        tran.Complete();
                    }
                    catch (Exception ex)
                    {
                        // The failure is rolled back and turned into the returned text, so a
                        // logging error reaches the caller as a message and not as an exception.
                        tran_sq.Rollback();
                        BackupReturn = "備份信件發生錯誤！" + ex.Message;
                    }
                }
                finally
                {
                    // Closes the connection on every way out of the inner block, including a
                    // failure thrown from the catch itself.
                    conn.Close();
                }
            }
            finally
            {
                // Disposing ends the scope; when Complete was not reached, the transaction is
                // discarded.
                if (tran != null) tran.Dispose(); 
            }
            // Empty when the record was written; otherwise the error text with the exception
            // message appended.
            return BackupReturn;
        }

        /// <summary>
        /// Sender used only by the Obsolete overloads. It handles rows and variables like the core
        /// SendMail but with fixed payName, payEMail and payCode columns, and it calls
        /// Mail.SendMail in place of the SendMailOnlyToBcc calls.
        /// </summary>
        private static string SendMail(DataTable pPayListDt, string pSubject, string pBody, Dictionary<string, string> pVariable)
        {
            List<MailAddress> To = null;
            List<string> ToBccCode = null;
            string lReturnResult = "";

            if (pPayListDt.Rows.Count > 0)
            {
                if (pVariable == null)
                {
                    To = new List<MailAddress>();
                    ToBccCode = new List<string>();
                    foreach (DataRow Row in pPayListDt.Rows)
                    {
                        string lEmail = Row["payEMail"].ToString();
                        string lName = (Row["payName"].ToString() == "") ? lEmail : Row["payName"].ToString();
                        if (!string.IsNullOrEmpty(lEmail))
                            To.Add(new MailAddress(lEmail, lName));
                        ToBccCode.Add(Row["payCode"].ToString());
                    }
                    // One send to every row, with the body passed by reference as in the core
                    // sender.
                    lReturnResult += Mail.SendMail(To, pSubject, ref pBody);
                }
                else
                {
                    foreach (DataRow Row in pPayListDt.Rows)
                    {
                        string lEmail = Row["payEMail"].ToString();
                        string lName = (Row["payName"].ToString() == "") ? lEmail : Row["payName"].ToString();
                        To = new List<MailAddress>();
                        ToBccCode = new List<string>();
                        if (!string.IsNullOrEmpty(lEmail))
                            To.Add(new MailAddress(lEmail, lName));
                        ToBccCode.Add(Row["payCode"].ToString());
                        Dictionary<string, string> lVariable = new Dictionary<string, string>();
                        foreach (KeyValuePair<string, string> Item in pVariable)
                        {
                            if (!lVariable.ContainsKey(Item.Key))
                            {
                                lVariable.Add(Item.Key, Item.Value);
                            }
                        }
                        foreach (DataColumn Column in pPayListDt.Columns)
                        {
                            if (!lVariable.ContainsKey(Column.ColumnName))
                            {
                                lVariable.Add(Column.ColumnName, Row[Column.ColumnName].ToString());
                            }
                        }
                        // A fresh copy of the template per row, for the same reason as in the core
                        // sender.
                        string tempBody = pBody;
                        lReturnResult += Mail.SendMail(To, pSubject, ref tempBody, lVariable);
                    }
                }
                return lReturnResult;
            }
            else
            {
                return "沒有資料可以寄出！";
            }

        }

        /// <summary>
        /// Does the template lookup and mode parsing inline. Recipients come straight from
        /// SelectMailListData with no int parsing step, and the send goes through the fixed-column
        /// sender.
        /// </summary>
        [Obsolete("請改使用 SendMailByMmtNo()")]
        public static string SendMail(int pMsgGroupNo, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            string lMode = "";
            Dictionary<string, string> lVariable = null;

            gDt = BLMmsGroupName.SelectMailListData(pMsgGroupNo);

            DataTable lDt = BLMmsMsgTemplate.SelectData(pMmtNo);
            if (lDt.Rows.Count > 0)
            {
                lBody = lDt.Rows[0]["mmtContent"].ToString();
                lMode = lDt.Rows[0]["mmtMode"].ToString();
            }
            // Created before parsing, so the dictionary is never null and these overloads always
            // send one message per row.
            lVariable = new Dictionary<string, string>();
            if (!string.IsNullOrEmpty(lMode))
            {
                Regex r = new Regex("([^&]*)=([^&]*)");
                MatchCollection Ms = r.Matches(lMode);
                foreach (Match M in Ms)
                {
                    if (!lVariable.ContainsKey(M.Groups[1].Value))
                    {
                        lVariable.Add(M.Groups[1].Value, M.Groups[2].Value);
                    }
                }
            }
            // Same precedence as the newer path: mode pairs first, then caller variables only for
            // keys still missing.
            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, pSubject, lBody, lVariable);
        }
        [Obsolete("請改使用 SendMailByMmtNo()")]
        public static string SendMail(string[] pPayCode, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            string lMode = "";
            Dictionary<string, string> lVariable = null;

            // Same as the group version, with recipients from BLBasPayName.SelectData.
            gDt = BLBasPayName.SelectData(pPayCode);

            DataTable lDt = BLMmsMsgTemplate.SelectData(pMmtNo);
            if (lDt.Rows.Count > 0)
            {
                lBody = lDt.Rows[0]["mmtContent"].ToString();
                lMode = lDt.Rows[0]["mmtMode"].ToString();
            }
            lVariable = new Dictionary<string, string>();
            if (!string.IsNullOrEmpty(lMode))
            {
                Regex r = new Regex("([^&]*)=([^&]*)");
                MatchCollection Ms = r.Matches(lMode);
                foreach (Match M in Ms)
                {
                    if (!lVariable.ContainsKey(M.Groups[1].Value))
                    {
                        lVariable.Add(M.Groups[1].Value, M.Groups[2].Value);
                    }
                }
            }
            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, pSubject, lBody, lVariable);
        }
        [Obsolete("請改使用 SendMailByMmtNo()")]
        public static string SendMail(List<MailAddress> pMailAddress, string pSubject, int pMmtNo, Dictionary<string, string> pVariable)
        {
            string lBody = "";
            string lMode = "";
            Dictionary<string, string> lVariable = null;

            // Builds the table inline with the same three columns as the MailAddress branch of
            // GetToData; payCode stays unset.
            gDt = new DataTable();
            gDt.Columns.Add("payEMail");
            gDt.Columns.Add("payName");
            gDt.Columns.Add("payCode");

            foreach (MailAddress Recipient in pMailAddress)
            {
                DataRow Row = gDt.NewRow();
                Row["payEMail"] = Recipient.Address;
                Row["payName"] = Recipient.DisplayName;
                gDt.Rows.Add(Row);
            }

            DataTable lDt = BLMmsMsgTemplate.SelectData(pMmtNo);
            if (lDt.Rows.Count > 0)
            {
                lBody = lDt.Rows[0]["mmtContent"].ToString();
                lMode = lDt.Rows[0]["mmtMode"].ToString();
            }
            lVariable = new Dictionary<string, string>();
            if (!string.IsNullOrEmpty(lMode))
            {
                Regex r = new Regex("([^&]*)=([^&]*)");
                MatchCollection Ms = r.Matches(lMode);
                foreach (Match M in Ms)
                {
                    if (!lVariable.ContainsKey(M.Groups[1].Value))
                    {
                        lVariable.Add(M.Groups[1].Value, M.Groups[2].Value);
                    }
                }
            }
            if (pVariable != null)
            {
                foreach (KeyValuePair<string, string> Item in pVariable)
                {
                    if (!lVariable.ContainsKey(Item.Key))
                    {
                        lVariable.Add(Item.Key, Item.Value);
                    }
                }
            }

            return SendMail(gDt, pSubject, lBody, lVariable);
        }
        /// <summary>
        /// Wrappers that pass a null dictionary. The overload they call still builds a non-null
        /// one, so sending stays per row.
        /// </summary>
        [Obsolete("請改使用 SendMailByMmtNo()")]
        public static string SendMail(int pMsgGroupNo, string pSubject, int pMmtNo)
        {
            return SendMail(pMsgGroupNo, pSubject, pMmtNo, null);
        }
        [Obsolete("請改使用 SendMailByMmtNo()")]
        public static string SendMail(string[] pPayCode, string pSubject, int pMmtNo)
        {
            return SendMail(pPayCode, pSubject, pMmtNo, null);
        }
        [Obsolete("請改使用 SendMailByMmtNo()")]
        public static string SendMail(List<MailAddress> pMailAddress, string pSubject, int pMmtNo)
        {
            return SendMail(pMailAddress, pSubject, pMmtNo, null);
        }
    }
}
