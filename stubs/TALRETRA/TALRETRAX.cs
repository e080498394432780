// Stand-in for the TALRETRA telephony ActiveX control (a registered OCX talking to a voice server), which cannot be
// had here: there is no COM, no OCX and no voice server. Only the members 032 DalnoDor calls are served. The control
// keeps its connection state; every connect, dial, stop and disconnect is written as one tab-separated line
// (time, action, server, extension, number) to the log file $PINGTAI_PHONE_LOG (default: PingTaiPhone.log in the
// temp folder), where a user or a test can see what would have been dialled.
using System;
using System.IO;

namespace TALRETRA
{
    /// <summary>The control's dispatch interface as 032 uses it.</summary>
    public interface TALRETRAX
    {
        void EC_Connect(string server);
        void EC_SoftDialOut(string extension, string number);
        void EC_StopSoftDialOut(string number);
        void EC_DisConnect();
    }

    /// <summary>The creatable control object.</summary>
    public class TALRETRAXClass : TALRETRAX
    {
        private string _server;

        private static string LogFile =>
            Environment.GetEnvironmentVariable("PINGTAI_PHONE_LOG") is string p && p != ""
                ? p : Path.Combine(Path.GetTempPath(), "PingTaiPhone.log");

        public void EC_Connect(string server)
        {
            if (string.IsNullOrWhiteSpace(server)) throw new ArgumentException("no voice server address", nameof(server));
            _server = server.Trim();
            Log("connect", "", "");
        }

        public void EC_SoftDialOut(string extension, string number)
        {
            Require();
            Log("dial", extension, number);
        }

        public void EC_StopSoftDialOut(string number)
        {
            Require();
            Log("stop", "", number);
        }

        public void EC_DisConnect()
        {
            if (_server == null) return;
            Log("disconnect", "", "");
            _server = null;
        }

        private void Require()
        {
            if (_server == null) throw new InvalidOperationException("the telephony control is not connected to a voice server");
        }

        private void Log(string action, string extension, string number)
        {
            File.AppendAllText(LogFile, string.Join("\t", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), action, _server,
                extension ?? "", number ?? "") + Environment.NewLine);
        }
    }
}
