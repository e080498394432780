// Replacement for Kingthy.Mail.Mime.MimeParser (the Kingthy mail library cannot be had here): reads a mail from
// its MIME text through MimeKit.
using System;
using System.IO;
using System.Text;
using MimeKit;

namespace Kingthy.Mail.Mime
{
    public static class MimeParser
    {
        /// <summary>The mail in data; charset decodes header and body text that declares no charset. Null when data is no mail.</summary>
        public static MailMessage Parse(byte[] data, Encoding charset)
        {
            using (var stream = new MemoryStream(data, false)) return Parse(stream, charset);
        }

        public static MailMessage Parse(Stream stream, Encoding charset)
        {
            try
            {
                return new MailMessage(MimeMessage.Load(new ParserOptions { CharsetEncoding = charset }, stream));
            }
            catch (FormatException)
            {
                return null;
            }
        }
    }
}
