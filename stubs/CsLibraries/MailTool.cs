// Stand-in for the maker's MailTool library (the original is not available): only the members the
// parts call. Sends through System.Net.Mail with the configuration file's <system.net><mailSettings>
// (server or pickup directory, sender). A template variable k is written {k} in the body.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Net.Configuration;
using System.Net.Mail;
using System.Text;

namespace MailTool
{
    public static class Mail
    {
        /// <summary>One message with every address in BCC; "" when sent, else the error text.</summary>
        public static string SendMailOnlyToBcc(List<MailAddress> pTo, string pSubject, ref string pBody)
        {
            return Send(pTo, true, pSubject, ref pBody, null);
        }

        /// <summary>As SendMailOnlyToBcc, with each {key} of the body replaced by its value; the body sent comes back in pBody.</summary>
        public static string SendMailOnlyToBccDynamic(List<MailAddress> pTo, string pSubject, ref string pBody, Dictionary<string, string> pVariable)
        {
            return Send(pTo, true, pSubject, ref pBody, pVariable);
        }

        /// <summary>One message to the addresses; "" when sent, else the error text.</summary>
        public static string SendMail(List<MailAddress> pTo, string pSubject, ref string pBody)
        {
            return Send(pTo, false, pSubject, ref pBody, null);
        }

        public static string SendMail(List<MailAddress> pTo, string pSubject, ref string pBody, Dictionary<string, string> pVariable)
        {
            return Send(pTo, false, pSubject, ref pBody, pVariable);
        }

        private static string Send(List<MailAddress> pTo, bool pBcc, string pSubject, ref string pBody, Dictionary<string, string> pVariable)
        {
            try
            {
                if (pVariable != null)
                    foreach (var v in pVariable) pBody = (pBody ?? "").Replace("{" + v.Key + "}", v.Value);
                using (var msg = new MailMessage { Subject = pSubject, Body = pBody, SubjectEncoding = Encoding.UTF8, BodyEncoding = Encoding.UTF8 })
                using (var smtp = new SmtpClient())
                {
                    // Mono's SmtpClient reads the server and the sender but not the delivery method.
                    var cfg = (SmtpSection)ConfigurationManager.GetSection("system.net/mailSettings/smtp");
                    smtp.DeliveryMethod = cfg.DeliveryMethod;
                    smtp.PickupDirectoryLocation = cfg.SpecifiedPickupDirectory.PickupDirectoryLocation;
                    foreach (var a in pTo) (pBcc ? msg.Bcc : msg.To).Add(a);
                    // As .NET Framework does, a pickup file names its envelope's recipients (Mono's leaves them out).
                    if (smtp.DeliveryMethod == SmtpDeliveryMethod.SpecifiedPickupDirectory)
                        foreach (var a in pTo) msg.Headers.Add("X-Receiver", a.Address);
                    smtp.Send(msg);
                }
                return "";
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }
    }
}
