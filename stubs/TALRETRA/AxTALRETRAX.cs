// Stand-in for AxTALRETRA.AxTALRETRAX, the Windows Forms host (AxHost wrapper) of the TALRETRA telephony ActiveX
// control, which cannot be had here. It is a plain invisible control forwarding the calls 032 makes to the
// stand-in control object (TALRETRA.TALRETRAXClass), which keeps the connection and logs what is dialled.
using System.Windows.Forms;
using TALRETRA;

namespace AxTALRETRA
{
    public class AxTALRETRAX : Control
    {
        private readonly TALRETRAXClass _ocx = new TALRETRAXClass();

        public void EC_Connect(string server) => _ocx.EC_Connect(server);

        public void EC_SoftDialOut(string extension, string number) => _ocx.EC_SoftDialOut(extension, number);

        public void EC_StopSoftDialOut(string number) => _ocx.EC_StopSoftDialOut(number);

        public void EC_DisConnect() => _ocx.EC_DisConnect();

        protected override void Dispose(bool disposing)
        {
            if (disposing) _ocx.EC_DisConnect();
            base.Dispose(disposing);
        }
    }
}
