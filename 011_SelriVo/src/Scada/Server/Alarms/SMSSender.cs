/*
 * Sends SMS text messages. SMSSender talks to a REST API: each Send logs in with a GET request,
 * splits the reply at ';' into a user key and a session key, and posts a JSON SendSMS body whose
 * SMSSent reply decides success. SMSSenderOld offers two other routes: a form-encoded HTTP POST to
 * a bulk gateway, and an e-mail to an SMS gateway address with the number in the subject. Event
 * texts are built the same way in both classes: body, event time, subject and location on separate
 * lines, cut to 160 characters.
 */
using System;
using System.Linq;
using System.Text;
using Scada.Server.Configuration;
using System.Net;
using System.Threading;
using System.Net.Mail;
using System.IO;
using System.Web.Script.Serialization;

namespace Scada.Server.Alarms
{
    public class SMSSender
    {
        // The SMSBaseURL setting of the program's configuration file points the API elsewhere.
        public static String BASEURL = System.Configuration.ConfigurationManager.AppSettings["SMSBaseURL"] ?? "https://smspanel.aruba.it/API/v1.0/REST/";

        /// <summary>
        /// Sent as message_type in every request.
        /// </summary>
        public static String MESSAGE_HIGH_QUALITY = "N";

        public SMSSender()
        {
        }

        /// <summary>
        /// Posts the request as JSON to the API's "sms" resource with the keys of the login reply
        /// as headers, and reads the JSON reply.
        /// </summary>
        private static SMSSent sendSMS(string[] auth, SendSMS sendSMS)
        {
            using (WebClient webClient = new WebClient())
            {
                // auth must hold at least the two keys from the login reply, in that order; a
                // shorter array throws IndexOutOfRangeException.
                webClient.Headers.Add("user_key", auth[0]);
                webClient.Headers.Add("Session_key", auth[1]);
                webClient.Headers.Add(HttpRequestHeader.ContentType, "application/json");
                JavaScriptSerializer json = new JavaScriptSerializer();
                // The request's field names become the JSON keys. HTTP errors raise WebException,
                // which is not caught here.
                return json.Deserialize<SMSSent>(webClient.UploadString(BASEURL + "sms", json.Serialize(sendSMS)));
            }
        }
        /// <summary>
        /// Sends a bare text. With isevent false, no time, subject or location is added, so the SMS
        /// is the body plus a newline, still cut to 160 characters.
        /// </summary>
        public static bool Send(string phonenumber,string body,out string errormessage)
        {
            return SMSSender.Send(new SMSMessage() { Body = body, Number = phonenumber }, out errormessage,false);
        }
        /// <summary>
        /// Returns true only when the API's result is exactly "OK"; any result is copied to
        /// errormessage. Login, network and JSON errors are not caught and reach the caller, and
        /// SendTime is not incremented here.
        /// </summary>
        public static bool Send(SMSMessage message, out string errormessage,bool isevent=true)
        {
            String[] auth = null;
            String username = "<SMS_USERNAME>";
            String password = "<SMS_PASSWORD>";
            using (WebClient webClient = new WebClient())
            {
                // A fresh login runs on every call, so each SMS costs two HTTP requests.
                auth = webClient.DownloadString(BASEURL + "login?username=" + username + "&password=" + password).Split(new Char[] { ';' });
            }
            SendSMS smsRequest = new SendSMS();
            string messagetosend = "";
            messagetosend += message.Body + "\n";
            if (isevent==true)
            {
                messagetosend += message.EventTimeStamp.ToShortDateString() + " " + message.EventTimeStamp.ToLongTimeString() + "\n";
                messagetosend += "Evento:" + message.Subject + "\n";
                messagetosend += message.Location;
            }
            // Text longer than 160 characters is cut, not split. A 200-character text keeps its
            // first 160, which can drop the location or more from the end.
            if (messagetosend.Length > 160)
            {
                messagetosend = messagetosend.Substring(0, 160);
                
            }
            smsRequest.message = messagetosend;
            smsRequest.sender = "CTI SISTEMI";
            smsRequest.message_type = MESSAGE_HIGH_QUALITY;
            // Exactly one recipient per request.
            smsRequest.recipient = new String[] { message.Number };
            SMSSent send = sendSMS(auth, smsRequest);
            errormessage=send.result;
            if ("OK".Equals(send.result))
            {                
                return true;
            }
            else
            {
                return false;
            }
        }
    }
    class SMSSenderOld
    {
        public static string SMSEmailService = "smsgate@smsitaly.com";
        public static string SMSBulkService = "http://gateway.smsitaly.com/bulk/send.asp";
        public SMSSenderOld()
        {
        }
        /// <summary>
        /// Posts one SMS to the bulk gateway and treats any reply containing "OK" as success.
        /// Numbers of six characters or fewer are refused before any request, and every exception
        /// ends as false with its message in errormessage.
        /// </summary>
        public static bool Send(SMSMessage message, out string errormessage)
        {
            Stream dataStream = null;
            StreamReader strReader = null;
            string str = "";
            errormessage = "";
            message.SendTime++;
            if (message.Number.Length <= 6)
            {
                return false;
            }
            try
            {

                string messagetosend = "";
                messagetosend += message.Body + "\n";
                messagetosend += message.EventTimeStamp.ToShortDateString() + " " + message.EventTimeStamp.ToLongTimeString() + "\n";
                messagetosend += "Evento:" + message.Subject + "\n";
                messagetosend += message.Location;
                if (messagetosend.Length > 160)
                {
                    messagetosend = messagetosend.Substring(0, 160);
                }

                str = str + "Account=" + EncodeString("<SMS_ACCOUNT>");
                str = str + "&Password=" + EncodeString("<SMS_ACCOUNT_PASSWORD>");
                str = str + "&SMSTest=" + EncodeString("0");
                str = str + "&Sender=" + EncodeString("SelriVo");
                str = str + "&SMSData=" + EncodeString(messagetosend);
                str = str + "&Recipients=" + EncodeString("1");
                // A number without a leading '+' or "00" gets "+39" put in front. The length check
                // above guarantees at least seven characters for Substring(0, 2).
                if (message.Number[0] != '+' && message.Number.Substring(0, 2)!="00")
                {
                    str = str + "&PhoneNumbers=" + EncodeString("+39" + message.Number);
                }
                else
                {
                    str = str + "&PhoneNumbers=" + EncodeString(message.Number);
                }
                
                WebRequest webrequest = WebRequest.Create(SMSBulkService);
                webrequest.ContentType = "application/x-www-form-urlencoded";
                webrequest.Method = "POST";
                byte[] bytes = System.Text.Encoding.ASCII.GetBytes(str);               
                webrequest.ContentLength = bytes.Length;
                dataStream = webrequest.GetRequestStream();
                dataStream.Write(bytes, 0, bytes.Length);    
                // Failures while reading the response are caught here, separately from failures
                // while writing the request.
                try
                {
                    WebResponse webresponse = webrequest.GetResponse();
                    if (webresponse == null)
                    {
                        return false;
                    }
                    strReader = new StreamReader(webresponse.GetResponseStream());

                    string response = strReader.ReadToEnd().Trim();
                    if (response.Contains("OK"))
                    {
                        return true;
                    }
                    else
                    {
                        errormessage = response;
                        return false;
                    }
                }
                catch (Exception exp)
                {
                    errormessage = exp.Message;
                    return false;
                }
            }
            catch (Exception ex)
            {
                errormessage = ex.Message;
                return false;
            }
            finally
            {
                // Streams are closed whatever the outcome; strReader stays null when no response
                // was read.
                if (dataStream != null)
                {
                    dataStream.Close();
                }
                if (strReader != null)
                {
                    strReader.Close();
                }
            }
        }

        /// <summary>
        /// Percent-encodes every character, letters and digits included, as two upper-case hex
        /// digits of its ASCII byte: "A b" becomes "%41%20%62". Characters outside ASCII are
        /// encoded as '?', that is %3F.
        /// </summary>
        private static string EncodeString(string s)
        {
            string encode = "";
            byte[] toencode = System.Text.Encoding.ASCII.GetBytes(s);
            byte value = 0;
            for (int i = 0; i < s.Length; i++)
            {
                value = toencode[i];
                encode += string.Format("%{0:X2}", value);
            }
            return encode;
        }
        /// <summary>
        /// Invia messaggi via smsemail
        /// </summary>
        public static bool SendByEmail(SMSMessage message)
        {
            // Numbers shorter than three characters are refused, which also keeps the Substring
            // calls below in range.
            if (message.Number.Length < 3)
            {
                return false;
            }
            MailMessage eventMessage = null;
            eventMessage = new System.Net.Mail.MailMessage();
            MailAddress toAddress = new MailAddress(SMSEmailService);
            MailAddress fromAddress = new MailAddress(message.FromEmail);
            eventMessage.Priority = System.Net.Mail.MailPriority.High;
            eventMessage.SubjectEncoding = System.Text.Encoding.ASCII;
            // A number with its own international prefix is used as it is; any other number is
            // split after its first three characters to build the subject.
            if (message.Number[0] == '+' || message.Number.StartsWith("00", StringComparison.Ordinal))
            {
                eventMessage.Subject = message.Number;
            }
            else
            {
                // For example, "3331234567" becomes "+39-333-1234567".
                eventMessage.Subject = "+39-" + message.Number.Substring(0, 3) + "-" + message.Number.Substring(3);
            }
            eventMessage.To.Add(toAddress);
            eventMessage.To.Add("sms.copy@mail.example");
            eventMessage.Sender = new MailAddress(message.FromEmail);
            eventMessage.From = fromAddress;
            eventMessage.BodyEncoding = System.Text.Encoding.ASCII;
            eventMessage.IsBodyHtml = false;
            string bodytosend = "";
            bodytosend = message.Body;
            eventMessage.Body = bodytosend;

            try
            {
                // Uses port 25, a 60-second timeout and the sender's own address and password as
                // credentials. Any send failure returns false without further detail.
                SmtpClient client = new System.Net.Mail.SmtpClient(message.SmtpServer);
                client.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network;
                client.Port = 25;
                client.UseDefaultCredentials = false;
                client.Credentials = new System.Net.NetworkCredential(message.FromEmail, message.Password);
                client.Timeout = 60000;
                client.Send(eventMessage);
                System.Console.WriteLine("Inviata sms a:" + message.Number + " Evento:" + message.Body);
                System.Threading.Thread.Sleep(2000);
                return true;
            }
            catch
            {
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

    /// <summary>
    /// JSON request body whose field names are the keys the API receives. scheduled_delivery_time
    /// stays null and returnCredits false unless set.
    /// </summary>
    class SendSMS
    {
        public String message;

        public String message_type;

        public String sender;

        public DateTime? scheduled_delivery_time;

        public String[] recipient;

        public Boolean returnCredits;
    }

    /// <summary>
    /// JSON reply of the send call; Send decides success from result alone.
    /// </summary>
    class SMSSent
    {
        public String result;

        public String order_id;

        public int total_sent;

        public int remaining_credits;
    }
}
