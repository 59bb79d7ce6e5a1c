/*
 * Sends e-mail over SMTP through System.Net.Mail. SendAlarmEmail fills an embedded HTML template
 * from an EmailAlarmMessage, while SendEmail sends a plain text given as arguments. Both build a
 * UTF-8, high-priority MailMessage, connect with a 30-second timeout, report failures through
 * errormessage instead of throwing, and pause two seconds after a successful send.
 */
using System;
using System.Net;
using System.Net.Mail;
using System.IO;
using System.Reflection;
using System.Text;
using Scada.Server.Logs;

namespace Scada.Server.Alarms
{
    class EmailSender
    {
        const string SuccessCode = "+OK";
        const int TimeoutMs = 15000;

        public EmailSender()
        {
            
        }
        /// <summary>
        /// Returns true when the server accepted the mail. On any exception, including a bad
        /// address, an unreachable server or a missing template resource, it returns false with the
        /// exception text in errormessage. SendTime is raised before trying, so it also counts
        /// failed attempts.
        /// </summary>
        public static bool SendAlarmEmail(EmailAlarmMessage message, out string errormessage)
        {

            System.Net.Mail.SmtpClient client;
            System.Net.Mail.MailMessage eventMessage = null;
            errormessage = "";
            message.SendTime++;
            try
            {
                eventMessage = new System.Net.Mail.MailMessage();
                eventMessage.BodyEncoding = System.Text.Encoding.UTF8;
                eventMessage.SubjectEncoding = System.Text.Encoding.UTF8;
                eventMessage.HeadersEncoding = System.Text.Encoding.UTF8;
                MailAddress toAddress = new MailAddress(message.Email);
                MailAddress fromAddress = new MailAddress(message.FromEmail);
                eventMessage.Priority = System.Net.Mail.MailPriority.High;
                // A non-empty Location is appended to the subject, giving for example "Reset Pump
                // - Plant A".
                if (message.Location != "")
                {
                    eventMessage.Subject = message.Subject + " - " + message.Location;
                }
                else
                {
                    eventMessage.Subject = message.Subject;
                }
                eventMessage.To.Add(toAddress);
                eventMessage.From = fromAddress;

                Assembly currentassembly = Assembly.GetExecutingAssembly();
                StreamReader htmlreader = null;

                // Reset messages use the reset template and every other type the alarm template;
                // both are embedded resources of the running assembly.
                if (message.MessageType == Message.MessageTypes.ResetAlarm)
                {
                    htmlreader = new StreamReader(currentassembly.GetManifestResourceStream("SelriVo.Runtime.Html.AlarmResetEmail.html"));
                }
                else
                {
                    htmlreader = new StreamReader(currentassembly.GetManifestResourceStream("SelriVo.Runtime.Html.AlarmEmail.html"));
                }                

                eventMessage.IsBodyHtml = true;
                string htmlcontent = htmlreader.ReadToEnd();
                // Each {%...%} placeholder is replaced everywhere it occurs. EventTimeStamp and
                // the current time are written as short date plus long time in the current
                // culture.
                htmlcontent = htmlcontent.Replace("{%Body%}", message.Body);
                htmlcontent = htmlcontent.Replace("{%Location%}", message.Location);
                htmlcontent = htmlcontent.Replace("{%EventTimeStamp%}", string.Format("{0} {1}", message.EventTimeStamp.ToShortDateString(), message.EventTimeStamp.ToLongTimeString()));
                htmlcontent = htmlcontent.Replace("{%DateTime%}", string.Format("{0} {1}", System.DateTime.Now.ToShortDateString(), System.DateTime.Now.ToLongTimeString()));
                htmlcontent = htmlcontent.Replace("{%Source%}", message.Source);
                htmlcontent = htmlcontent.Replace("{%Email%}", message.Email);

                eventMessage.Body = htmlcontent;
                htmlreader.Close();

                client = new System.Net.Mail.SmtpClient();
                client.Host = message.SmtpServer;
                client.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network;
                client.UseDefaultCredentials = false;
                // Credentials are set only when both user name and password are non-empty;
                // otherwise the client connects without credentials, since default credentials are
                // switched off.
                if (message.UserName != "" && message.Password != "")
                {
                    client.Credentials = new System.Net.NetworkCredential(message.UserName, message.Password);
                }
                client.Timeout = 30000;
                client.EnableSsl = message.UseSSL;
                client.Port = message.Port;
                client.Send(eventMessage);
                Console.WriteLine("Inviata email a:" + message.Email + " Evento:" + message.Body);
                // The two-second pause makes every successful call last at least that long.
                System.Threading.Thread.Sleep(2000);
                return true;

            }
            catch (Exception ex)
            {
                errormessage = ex.Message;
                return false;
            }
            finally
            {
                // The MailMessage is disposed on every path, success or failure.
                if (eventMessage != null)
                {
                    eventMessage.Dispose();
                }
            }
        }

        /// <summary>
        /// Same SMTP steps as SendAlarmEmail, with subject and plain body taken as given, no
        /// template and no SendTime count.
        /// </summary>
        public static bool SendEmail(string address, string subject, string message,string fromemail,string smtpserver, int port,bool ssl,string username,string password,out string errormessage)
        {
    
            System.Net.Mail.SmtpClient client;
            System.Net.Mail.MailMessage eventMessage = null;

            errormessage = "";



            try
            {
                eventMessage = new System.Net.Mail.MailMessage();
                eventMessage.BodyEncoding = System.Text.Encoding.UTF8;
                eventMessage.SubjectEncoding = System.Text.Encoding.UTF8;
                eventMessage.HeadersEncoding = System.Text.Encoding.UTF8;
                MailAddress toAddress = new MailAddress(address);
                MailAddress fromAddress = new MailAddress(fromemail);
                eventMessage.Priority = System.Net.Mail.MailPriority.High;
                eventMessage.Subject = subject;
                eventMessage.To.Add(toAddress);
                eventMessage.From = fromAddress;
                eventMessage.Body = message;

                client = new System.Net.Mail.SmtpClient();
                client.Host = smtpserver;
                client.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network;
                client.UseDefaultCredentials = false;
                if (username != "" && password != "")
                {
                    client.Credentials = new System.Net.NetworkCredential(username, password);
                }
                client.Timeout = 30000;
                client.EnableSsl = ssl;
                client.Port = port;
                client.Send(eventMessage);
                System.Threading.Thread.Sleep(2000);
                return true;

            }
            catch (Exception ex)
            {
                errormessage = ex.Message;
                return false;
            }
            finally
            {
                if (eventMessage != null)
                {
                    eventMessage.Dispose();
                }
            }
        }
    }
}
