// Stand-in for the SMS web gateway client library SmsGateway, which no registry serves and whose web service cannot
// be reached here. Only the members 032 DalnoDor calls are served: SmsOperator.getInstance, sendMulSms and the
// result object Res (result, des). Every message handed over is appended to the outbox file $PINGTAI_SMS_OUTBOX
// (default: PingTaiSmsOutbox.txt in the temp folder), one tab-separated line per number:
// time, account, send time, number, text.
using System;
using System.IO;
using System.Linq;
using System.Text;

namespace SmsGateway
{
    /// <summary>The gateway's answer: result 0 when the messages were accepted, a negative code otherwise; des says why.</summary>
    public class Res
    {
        public int result;
        public string des;

        public Res(int result, string des)
        {
            this.result = result;
            this.des = des;
        }
    }

    public class SmsOperator
    {
        private static readonly SmsOperator Instance = new SmsOperator();

        private SmsOperator()
        {
        }

        public static SmsOperator getInstance => Instance;

        private static string Outbox =>
            Environment.GetEnvironmentVariable("PINGTAI_SMS_OUTBOX") is string p && p != ""
                ? p : Path.Combine(Path.GetTempPath(), "PingTaiSmsOutbox.txt");

        /// <summary>Sends one text to every number of the list (empty entries are skipped); sendTime empty means now.</summary>
        public Res sendMulSms(string serial, string password, string sendTime, string content, string[] mobiles)
        {
            if (string.IsNullOrEmpty(serial)) return new Res(-1, "帐号为空");
            if (string.IsNullOrEmpty(content)) return new Res(-2, "短信内容为空");
            var numbers = (mobiles ?? new string[0]).Where(m => !string.IsNullOrWhiteSpace(m)).Select(m => m.Trim()).ToArray();
            if (numbers.Length == 0) return new Res(-3, "没有手机号码");
            string now = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
            string when = string.IsNullOrEmpty(sendTime) ? now : sendTime;
            string text = content.Replace("\r", " ").Replace("\n", " ").Replace("\t", " ");
            var lines = new StringBuilder();
            foreach (string n in numbers) lines.Append(string.Join("\t", now, serial, when, n, text)).Append(Environment.NewLine);
            File.AppendAllText(Outbox, lines.ToString(), new UTF8Encoding(false));
            return new Res(0, "已写入发件箱 " + numbers.Length + " 条");
        }
    }
}
