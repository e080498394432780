// Replacement for Kingthy.Mail.POP3.POP3Client (the Kingthy mail library cannot be had here): a plain POP3 session
// (USER/PASS, no TLS) through MailKit's Pop3Client.
using System.Collections.Generic;
using System.IO;
using System.Text;
using MailKit.Net.Pop3;
using MailKit.Security;

namespace Kingthy.Mail.POP3
{
    public class POP3Client
    {
        private readonly string m_server, m_userName, m_password;
        private readonly int m_port;
        private readonly Pop3Client m_client = new Pop3Client();

        public POP3Client(string server, int port, string userName, string password)
        {
            m_server = server;
            m_port = port;
            m_userName = userName;
            m_password = password;
        }

        /// <summary>Encoding for mail text that declares no charset.</summary>
        public Encoding Charset { get; set; } = Encoding.UTF8;

        /// <summary>Connects and logs in; the server's refusal comes back as an exception.</summary>
        public void Connect()
        {
            m_client.Connect(m_server, m_port, SecureSocketOptions.None);
            m_client.Authenticate(m_userName, m_password);
        }

        /// <summary>The mails in the box; their unique ids (UIDL) only when getUid.</summary>
        public List<MailInfo> GetMailList(bool getUid)
        {
            var sizes = m_client.GetMessageSizes();
            var uids = getUid ? m_client.GetMessageUids() : null;
            var list = new List<MailInfo>();
            for (int i = 0; i < sizes.Count; i++)
                list.Add(new MailInfo { Id = i, Size = sizes[i], UID = uids?[i] });
            return list;
        }

        /// <summary>The raw MIME text of the mail with that Id.</summary>
        public byte[] GetMailData(int id)
        {
            using (var stream = m_client.GetStream(id))
            using (var copy = new MemoryStream())
            {
                stream.CopyTo(copy);
                return copy.ToArray();
            }
        }

        public void Disconnect()
        {
            if (m_client.IsConnected) m_client.Disconnect(true);
        }
    }
}
