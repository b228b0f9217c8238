using System;
using System.Diagnostics;
using System.Runtime.Remoting.Channels;
using Autodesk.REX.Framework;

namespace AutodeskExample
{
    /// <summary>
    /// The second process of the async command: a client that the server's command tells of each
    /// step, printing what it is told.
    /// </summary>
    public class AsyncClient : REXAsyncCommandClient
    {
        public override void Run(REXAsyncCommandEventArgs eventArgs)
        {
            Console.WriteLine("client told: " + eventArgs.Result);
        }

        /// <summary>Client mode: joins the server, says "ready", and stays until its input ends.</summary>
        public static int RunClient()
        {
            IChannel channel = REXAsyncCommandClientServer.RegisterClient();
            REXAsyncCommandClientServer.ServerObject().AddClient(new AsyncClient());
            Console.WriteLine("ready");
            Console.In.ReadLine();
            REXAsyncCommandClientServer.UnregisterChannel(channel);
            return 0;
        }

        /// <summary>Starts this program in client mode, its output and input redirected.</summary>
        public static Process Start()
        {
            ProcessStartInfo start = new ProcessStartInfo(typeof(AsyncClient).Assembly.Location, "client");
            start.UseShellExecute = false;
            start.RedirectStandardInput = true;
            start.RedirectStandardOutput = true;
            return Process.Start(start);
        }
    }
}
