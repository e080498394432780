/*
 * Holds process-wide remoting state: InitializeRemoting registers an HTTP client channel and maps
 * RDAccess to a server URL, and InitializeHello then creates RDacc, which after that mapping is a
 * proxy to the remote object. The two calls must run in that order.
 */
using System;
using Microsoft.VisualBasic;

namespace Pelbenor.PingTai
{
    //采用新技术连远程数据库
    static class RemotingClientRoutines
    {
        internal static System.Runtime.Remoting.Channels.Http.HttpChannel channelRemote;
        internal static RemotDatabaseAccess.RDAccess RDacc;

        internal static System.Type typeHello = typeof(RemotDatabaseAccess.RDAccess);
        internal static string urlHello = "http://localhost:8000/RemotDatabaseAccess/RDAccess.soap";

        /// <summary>
        /// A non-empty Url replaces only the host part of urlHello, and an empty one keeps the
        /// default. Any exception during registration makes it return false.
        /// </summary>
        public static bool InitializeRemoting(string Url)
        {
            try
            {
                if (Strings.StrComp(Url, "", CompareMethod.Binary) != 0)
                {
                    urlHello = "http://" + Url + "/RemotDatabaseAccess/RDAccess.soap";
                }
                channelRemote = new System.Runtime.Remoting.Channels.Http.HttpChannel();
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(channelRemote);
                System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownClientType(typeHello, urlHello);
                return true;
            }
            catch (Exception)
            {

                return false;
            }
        }

        public static void InitializeHello()
        {
            RDacc = new RemotDatabaseAccess.RDAccess();
        }
    }
}
