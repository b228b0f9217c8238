// Stand-in for the framework's service program REX.Service.exe (not to be had here). Started as a
// program it runs until it is ended; loaded as an assembly, its
// AREXEventLogHandler shows a log message (here on the console, with no dialog to show).
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace REX.Service
{
    public class AREXEventLogHandler
    {
        public void ShowDialog(string message)
        {
            Console.WriteLine("REX.Service log: " + message);
        }
    }

    public static class Program
    {
        [DllImport("libc")]
        private static extern int readlink(string path, byte[] buf, int size);

        [DllImport("libc")]
        private static extern int link(string oldpath, string newpath);

        public static int Main()
        {
            // Under Mono a program is named after the runtime's binary. To be found by its own
            // name, as on Windows, the service runs on as a new process of a link to the runtime
            // named REX.Service (a new one: Mono keeps the first name of a child it started).
            if (Environment.OSVersion.Platform == PlatformID.Unix && Environment.GetEnvironmentVariable("REX_SERVICE_NAMED") == null)
            {
                byte[] buf = new byte[4096];
                string runtime = System.Text.Encoding.UTF8.GetString(buf, 0, readlink("/proc/self/exe", buf, buf.Length));
                string named = Path.Combine(Path.GetTempPath(), "rex-service", "REX.Service");
                Directory.CreateDirectory(Path.GetDirectoryName(named));
                if (!File.Exists(named) && link(runtime, named) != 0)
                    File.Copy(runtime, named, true);
                ProcessStartInfo start = new ProcessStartInfo(named, "\"" + typeof(Program).Assembly.Location + "\"");
                start.UseShellExecute = false;
                start.EnvironmentVariables["REX_SERVICE_NAMED"] = "1";
                Process.Start(start);
                return 0;
            }

            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
