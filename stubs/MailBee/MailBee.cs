// Stand-in for the MailBee mail component (namespaces MailBee, MailBee.Mime, MailBee.SmtpMail, and
// MailBee.Security and MailBee.XmlHtmlDocument, which the forms only import). Its licence check stays in
// force and no key is valid here: setting Smtp.LicenseKey, making an Smtp or sending throws
// LicenseException, so no mail leaves through it.
using System;
using System.Collections.Generic;
using MailBee.Mime;

namespace MailBee
{
    public enum AuthenticationMethods
    {
        None,
        SaslPlain
    }

    public class LicenseException : Exception
    {
        public LicenseException()
            : base("The MailBee licence key is not valid.")
        {
        }
    }
}

namespace MailBee.Mime
{
    public class EmailAddress
    {
        public EmailAddress(string address)
        {
            Address = address;
        }

        public string Address { get; }
    }
}

namespace MailBee.SmtpMail
{
    public class Smtp
    {
        /// <summary>Every key is refused.</summary>
        public static string LicenseKey
        {
            get { return null; }
            set { throw new LicenseException(); }
        }

        public Smtp()
        {
            throw new LicenseException();
        }

        public EmailAddress From { get; set; }
        public List<string> To { get; } = new List<string>();
        public List<string> Cc { get; } = new List<string>();
        public List<string> DnsServers { get; } = new List<string>();
        public SmtpServerCollection SmtpServers { get; } = new SmtpServerCollection();
        public string Subject { get; set; }
        public string BodyHtmlText { get; set; }
        public List<string> Attachments { get; } = new List<string>();

        public void AddAttachment(string path)
        {
            // Only the path is recorded and the file is never opened, so a missing file goes
            // unnoticed here, whereas MailBee's AddAttachment reads the file into the message.
            Attachments.Add(path);
        }

        public bool Send()
        {
            throw new LicenseException();
        }
    }

    public class SmtpServer
    {
        public SmtpServer(string name)
        {
            Name = name;
        }

        public string Name { get; }
        public int Port { get; set; }
        public AuthenticationMethods AuthMethods { get; set; }
        public string AccountName { get; set; }
        public string Password { get; set; }
    }

    public class SmtpServerCollection : List<SmtpServer>
    {
        public SmtpServer Add(string name)
        {
            SmtpServer server = new SmtpServer(name);
            base.Add(server);
            return server;
        }

        public new int Add(SmtpServer server)
        {
            base.Add(server);
            return Count - 1;
        }
    }
}

namespace MailBee.Security { internal static class Marker { } }
namespace MailBee.XmlHtmlDocument { internal static class Marker { } }
