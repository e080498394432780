// Replacement for Kingthy.Mail.MailMessage, MailAttachment and MailInfo (the Kingthy mail library cannot be had
// here): a mail as MimeParser reads it from its MIME text, with the members 010 reads. MimeKit does the parsing.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using MimeKit;

namespace Kingthy.Mail
{
    /// <summary>A parsed mail: addresses as System.Net.Mail addresses, its body parts and its attachments.</summary>
    public class MailMessage
    {
        private readonly MimeMessage m_mime;

        internal MailMessage(MimeMessage mime)
        {
            m_mime = mime;
            var from = mime.From.Mailboxes.FirstOrDefault();
            if (from != null) From = new MailAddress(from.Address, from.Name);
            Fill(To, mime.To);
            Fill(CC, mime.Cc);
            foreach (var part in mime.Attachments.OfType<MimePart>())
            {
                var content = new MemoryStream();
                part.Content?.DecodeTo(content);
                content.Position = 0;
                Attachments.Add(new MailAttachment(part.FileName ?? "attachment", content));
            }
        }

        private static void Fill(MailAddressCollection target, InternetAddressList source)
        {
            foreach (var box in source.Mailboxes)
            {
                try { target.Add(new MailAddress(box.Address, box.Name)); }
                catch (FormatException) { }
            }
        }

        public MailAddress From { get; }
        public MailAddressCollection To { get; } = new MailAddressCollection();
        public MailAddressCollection CC { get; } = new MailAddressCollection();
        public List<MailAttachment> Attachments { get; } = new List<MailAttachment>();
        public string Subject => m_mime.Subject;

        /// <summary>The Date header in local time; a mail without one counts as delivered now.</summary>
        public DateTime DeliveryDate => m_mime.Date == DateTimeOffset.MinValue ? DateTime.Now : m_mime.Date.LocalDateTime;

        /// <summary>The HTML body, or the plain-text body of a mail that has no HTML part.</summary>
        public string Body => m_mime.HtmlBody ?? m_mime.TextBody ?? string.Empty;

        /// <summary>The text of the first body part of the given content type ("text/html"), empty when it has none.</summary>
        public string GetBody(string contentType)
        {
            var part = m_mime.BodyParts.OfType<TextPart>()
                .FirstOrDefault(p => !p.IsAttachment && p.ContentType.MimeType.Equals(contentType, StringComparison.OrdinalIgnoreCase));
            return part?.Text ?? string.Empty;
        }
    }

    /// <summary>An attachment of a parsed mail, its content decoded.</summary>
    public class MailAttachment
    {
        internal MailAttachment(string fileName, Stream content)
        {
            FileName = fileName;
            ContentStream = content;
        }

        public string FileName { get; }
        public Stream ContentStream { get; }

        public void SaveToFile(string fileName)
        {
            long at = ContentStream.Position;
            ContentStream.Position = 0;
            using (var file = File.Create(fileName)) ContentStream.CopyTo(file);
            ContentStream.Position = at;
        }
    }

    /// <summary>One mail in a POP3 mailbox's list: its number in the session, its unique id and its size.</summary>
    public class MailInfo
    {
        public int Id { get; set; }
        public string UID { get; set; }
        public int Size { get; set; }
    }
}
