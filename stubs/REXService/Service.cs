// Stand-in for the framework's service program REX.Service.exe (not to be had here). Started as a
// program it runs as the single service instance until it is ended; loaded as an assembly, its
// AREXEventLogHandler shows a log message (here on the console, with no dialog to show).
using System;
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
        public static int Main()
        {
            bool created;
            using (var mutex = new Mutex(true, "REX.Service", out created))
            {
                if (!created)
                    return 1;
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }
    }
}
