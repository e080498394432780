// Replacement for LumiSoft.Net.Mime.MimeConstructor (LumiSoft.Net cannot be had here): builds the MIME text of a
// new mail (plain and HTML body, attachments from files) through MimeKit.
using System;
using System.Collections.Generic;
using System.IO;
using MimeKit;
using MimeKit.Utils;

namespace LumiSoft.Net.Mime
{
    public class MimeConstructor
    {
        public string CharSet { get; set; } = "utf-8";
        public string From { get; set; }
        public string[] To { get; set; } = new string[0];
        public string[] Cc { get; set; } = new string[0];
        public string Subject { get; set; }
        public string Body { get; set; }
        public string BodyHtml { get; set; }
        /// <summary>Paths of the files to attach.</summary>
        public List<string> Attachments { get; } = new List<string>();
        /// <summary>The Message-ID of the mail built (made at the first build when not set).</summary>
        public string MessageID { get; set; }

        /// <summary>The mail as MIME text, positioned at its start. Empty entries of To and Cc are left out.</summary>
        public MemoryStream ConstructBinaryMime()
        {
            var from = MailboxAddress.Parse(From);
            var message = new MimeMessage();
            message.From.Add(from);
            Add(message.To, To);
            Add(message.Cc, Cc);
            message.Subject = Subject ?? string.Empty;
            message.Date = DateTimeOffset.Now;
            if (string.IsNullOrEmpty(MessageID)) MessageID = MimeUtils.GenerateMessageId(from.Domain);
            message.MessageId = MessageID;

            var body = new MultipartAlternative { Text("plain", Body), Text("html", BodyHtml) };
            if (Attachments.Count == 0)
            {
                message.Body = body;
            }
            else
            {
                var mixed = new Multipart("mixed") { body };
                foreach (string path in Attachments)
                {
                    mixed.Add(new MimePart(MimeTypes.GetMimeType(path))
                    {
                        Content = new MimeContent(new MemoryStream(File.ReadAllBytes(path))),
                        ContentDisposition = new ContentDisposition(ContentDisposition.Attachment),
                        ContentTransferEncoding = ContentEncoding.Base64,
                        FileName = Path.GetFileName(path)
                    });
                }
                message.Body = mixed;
            }
            var stream = new MemoryStream();
            message.WriteTo(stream);
            stream.Position = 0;
            return stream;
        }

        private static void Add(InternetAddressList list, string[] addresses)
        {
            foreach (string address in addresses ?? new string[0])
                if (!string.IsNullOrWhiteSpace(address)) list.Add(MailboxAddress.Parse(address.Trim()));
        }

        private TextPart Text(string subtype, string text)
        {
            var part = new TextPart(subtype);
            part.SetText(CharSet, text ?? string.Empty);
            return part;
        }
    }
}
