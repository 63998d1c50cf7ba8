// Starts the stand-in for the LAN I/O unit: LanUnit.exe PORT PRODUCTCODE, e.g. 56346 0001.
// It runs until it is stopped (Ctrl+C).
using System;
using System.Threading;

namespace LanUnit
{
    static class Program
    {
        static void Main(string[] args)
        {
            var server = new LanUnitServer(int.Parse(args[0]), args[1]);
            server.Start();
            Console.WriteLine("LAN unit stand-in on 127.0.0.1:" + server.Port + ", product code " + args[1]);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
