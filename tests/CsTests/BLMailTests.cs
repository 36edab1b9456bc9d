/*
 * Checks BLMail's mail jobs end to end against a SQL database and an SMTP pickup folder. The
 * constructor empties that folder and reseeds payees, groups and a template. Each test calls one
 * send method, and Mails parses the files dropped into the folder back into recipients, subject
 * and body for the asserts. The LogMail test reads the message and sent tables instead, and the
 * last test checks the CopyColumn extension on a DataTable. Every test wipes the shared tables and
 * the folder, so the tests must run one at a time.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.Linq;
using System.Net.Configuration;
using System.Net.Mail;
using System.Text;
using BL.Message.BIZ;
using BL.Message.BIZ.Base;
using Xunit;

namespace CsTests
{
    public class BLMailTests
    {
        /// <summary>
        /// Read once from the smtp element of the config's mailSettings. If that section or its
        /// pickup directory is absent, the cast or the property access fails and the whole class
        /// cannot load.
        /// </summary>
        static readonly string MailDir = ((SmtpSection)ConfigurationManager.GetSection("system.net/mailSettings/smtp")).SpecifiedPickupDirectory.PickupDirectoryLocation;

        public BLMailTests()
        {
            Directory.CreateDirectory(MailDir);
            // Old files are deleted so that Mails sees only the mails of the running test.
            foreach (var f in Directory.GetFiles(MailDir)) File.Delete(f);
            // Group 1 holds A01 with no stop date, A02 stopped only far in the future and A03
            // stopped in the past, so only A01 and A02 should receive group mail. Group 2 holds
            // nothing but the stopped A03. Template 5 carries the placeholders {payName},
            // {payTel1}, {x} and {y}, and its mode text supplies the value of x.
            Db.Exec("DELETE FROM mmsMessage", "DELETE FROM mmsSended", "DELETE FROM mmsMsgTemplate", "DELETE FROM mmsGroupMember", "DELETE FROM mmsGroupName", "DELETE FROM basPayName",
                "INSERT INTO basPayName (payCode, payName, payEMail, payTel1) VALUES ('A01', 'Lin', 'lin@x.tw', '02-1'), ('A02', 'Wang', 'wang@x.tw', '02-2'), ('A03', 'Chen', 'chen@x.tw', '02-3')",
                "INSERT INTO mmsGroupName (msgGroupNo, msgGroupName) VALUES (1, 'Staff'), (2, 'Empty')",
                "INSERT INTO mmsGroupMember (msgGroupNo, payCode, mgmStopDate) VALUES (1, 'A01', NULL), (1, 'A02', '2999/12/31'), (1, 'A03', '2001/01/01'), (2, 'A03', '2001/01/01')",
                "INSERT INTO mmsMsgTemplate (mmtNo, mmtContent, mmtMode) VALUES (5, 'Dear {payName} ({payTel1}), {x} {y}', 'x=from template')");
        }

        /// <summary>The mails sent, ordered by their body: envelope recipients, subject, body.</summary>
        static List<(string[] To, string Subject, string Body)> Mails()
        {
            // Directory order is not relied on. Sorting by body lets tests that send one mail per
            // recipient check the mails by index.
            return Directory.GetFiles(MailDir).Select(f =>
            {
                // Only the first blank line separates headers from body; the count of 2 keeps any
                // later blank lines inside the body.
                var parts = File.ReadAllText(f).Split(new[] { "\r\n\r\n" }, 2, StringSplitOptions.None);
                // Folded headers (a line break followed by a space) are joined back first. Each
                // header is then split at its first ": " only, so values that contain colons stay
                // whole.
                var heads = parts[0].Replace("\r\n ", " ").Split(new[] { "\r\n" }, StringSplitOptions.None).Select(h => h.Split(new[] { ": " }, 2, StringSplitOptions.None)).ToList();
                // Returns the first header of that name, or null when there is none.
                string Head(string name) => heads.Where(h => h[0] == name).Select(h => h[1]).FirstOrDefault();
                // A base64 body is decoded as UTF-8; any other body is taken as it stands,
                // trimmed.
                var body = Head("Content-Transfer-Encoding") == "base64" ? Encoding.UTF8.GetString(Convert.FromBase64String(parts[1].Trim())) : parts[1].Trim();
                // Every X-Receiver header is read, and each one may list several comma-separated
                // addresses, so a mail to several recipients yields all of them.
                return (heads.Where(h => h[0] == "X-Receiver").SelectMany(h => h[1].Split(',')).Select(a => a.Trim()).ToArray(), Head("Subject"), body);
            }).OrderBy(m => m.body).ToList();
        }

        [Fact]
        public void SendMail_ToGroup_SendsOneMessageWithTheMembersNotStoppedInBcc()
        {
            // An empty string is the success result. A03 is left out because its stop date has
            // passed, while A02's future stop date keeps it in.
            Assert.Equal("", BLMail.SendMail(1, "Notice", "Hello all"));

            // The whole group goes into one mail, not one mail per member.
            var mail = Assert.Single(Mails());
            Assert.Equal(new[] { "lin@x.tw", "wang@x.tw" }, mail.To);
            Assert.Equal("Notice", mail.Subject);
            Assert.Equal("Hello all", mail.Body);
        }

        [Fact]
        public void SendMail_ToAnEmptyGroup_SendsNothing()
        {
            // A group whose only member is stopped counts as having no recipients. The call
            // returns the message text instead of throwing.
            Assert.Equal("沒有資料可以寄出！", BLMail.SendMail(2, "Notice", "Hello all"));
            // Called with 3, for which no rows are seeded, the template overload returns the same
            // text.
            Assert.Equal("沒有資料可以寄出！", BLMail.SendMailByMmtNo(3, "Notice", 5));
            Assert.Empty(Mails());
        }

        [Fact]
        public void SendMailByMmtNo_SendsEachRecipientTheTemplateWithTemplateCallerAndRecipientValues()
        {
            // Each body is built as follows: payName and payTel1 come from the payee's basPayName
            // row, x from the template's mode text, and y from the caller's dictionary. For A01
            // that gives "Dear Lin (02-1), from template from caller".
            Assert.Equal("", BLMail.SendMailByMmtNo(new[] { "A01", "A02" }, "Pay", 5, new Dictionary<string, string> { ["y"] = "from caller" }));

            var mails = Mails();
            // One mail goes to each payee, addressed to that payee alone.
            Assert.Equal(2, mails.Count);
            Assert.Equal(new[] { "lin@x.tw" }, mails[0].To);
            Assert.Equal("Dear Lin (02-1), from template from caller", mails[0].Body);
            Assert.Equal(new[] { "wang@x.tw" }, mails[1].To);
            Assert.Equal("Dear Wang (02-2), from template from caller", mails[1].Body);
        }

        [Fact]
        public void SendMailByMmtNo_CalledFromSeveralThreadsAtOnce_SendsEachCallToItsOwnRecipients()
        {
            // Eight calls run at once; call i sends subject S{i} to u{i}@x.tw.
            var calls = Enumerable.Range(0, 8).Select(i => System.Threading.Tasks.Task.Run(() =>
                BLMail.SendMailByMmtNo(new List<MailAddress> { new MailAddress("u" + i + "@x.tw", "U" + i) }, "S" + i, 5))).ToArray();
            System.Threading.Tasks.Task.WaitAll(calls);

            var mails = Mails();
            Assert.Equal(8, mails.Count);
            // The digit in each subject points back to the address the mail must have gone to, so
            // any mail that picked up another call's recipient fails here.
            Assert.All(mails, m => Assert.Equal(new[] { "u" + m.Subject.Substring(1) + "@x.tw" }, m.To));
        }

        [Fact]
        public void SendMailByTemplateFile_SendsTheFileToEachRecipient_AndRefusesNoPathOrNoFile()
        {
            // The template sits one folder above the pickup folder, so Mails does not read it as a
            // sent mail.
            string path = Path.Combine(MailDir, "..", "template.txt");
            File.WriteAllText(path, "Hi {payName}, {z}");
            var to = new List<MailAddress> { new MailAddress("a@x.tw", "Ann"), new MailAddress("b@x.tw", "Bob") };

            Assert.Equal("", BLMail.SendMailByTemplateFile(to, "Info", path, new Dictionary<string, string> { ["z"] = "bye" }));
            // For a MailAddress list, {payName} is filled with the display name and {z} with the
            // caller's value.
            Assert.Equal(new[] { "Hi Ann, bye", "Hi Bob, bye" }, Mails().Select(m => m.Body));
            // A blank path and a path to no file both throw a plain Exception, each with its own
            // message.
            Assert.Equal("請輸入樣板檔路徑！", Assert.Throws<Exception>(() => BLMail.SendMailByTemplateFile(to, "Info", "")).Message);
            Assert.Equal("樣板檔路徑的檔案不存在！", Assert.Throws<Exception>(() => BLMail.SendMailByTemplateFile(to, "Info", path + ".none")).Message);
            // Still two mails: the refused calls sent nothing.
            Assert.Equal(2, Mails().Count);
        }

        [Fact]
        public void LogMail_WritesTheMessageAndItsRecipientsUnderTheYearsNextNumber()
        {
            // The session year is 112, so the new message number is one past that year's highest:
            // 4 + 1 = 5. Year 111's number 9 is not counted.
            Web.Begin(("default_Year", 112));
            Db.Exec("INSERT INTO mmsMessage (msmYear, msmNo, msmTitle) VALUES (112, 4, 'old'), (111, 9, 'old')");
            var to = new List<MailAddress> { new MailAddress("lin@x.tw", "Lin"), new MailAddress("wang@x.tw", "Wang") };

            Assert.Equal("", BLMail.LogMail(to, "Notice", "Hello all", 1, new List<string> { "A01", "A02" }));

            var msg = BLMmsMessage.SelectData(112, 5).Rows.Cast<DataRow>().Single();
            // Year, number, group, title, body, and an empty string in the last column.
            Assert.Equal(new object[] { 112, 5, 1, "Notice", "Hello all", "" }, msg.ItemArray);
            var sent = BLMmsSended.SelectData(112, 5).Rows.Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)).OrderBy(r => r);
            // One row per recipient: year, number, the payCode in the same position of the list,
            // group, address and display name, sorted because the query gives no order.
            Assert.Equal(new[] { "112|5|A01|1|lin@x.tw|Lin", "112|5|A02|1|wang@x.tw|Wang" }, sent);
        }

        [Fact]
        public void CopyColumn_AddsTypedTargetsWithTheSourceValues_PairedUpToTheShorterList()
        {
            var dt = new DataTable();
            dt.Columns.Add("No", typeof(int));
            dt.Columns.Add("Mail");
            dt.Rows.Add(7, "a@x.tw");

            // Sources and targets are paired by position up to the shorter list, giving three
            // pairs: No to payCode, Mail to payEMail, Gone to payName. Gone does not exist, so
            // payName is added empty. Extra has no partner and is ignored.
            dt.CopyColumn(new[] { "No", "Mail", "Gone", "Extra" }, new[] { "payCode", "payEMail", "payName" });

            Assert.Equal(new[] { "No", "Mail", "payCode", "payEMail", "payName" }, dt.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            // A target takes the data type of its source column, here int.
            Assert.Equal(typeof(int), dt.Columns["payCode"].DataType);
            Assert.Equal(new object[] { 7, "a@x.tw", 7, "a@x.tw", DBNull.Value }, dt.Rows[0].ItemArray);
        }
    }
}
