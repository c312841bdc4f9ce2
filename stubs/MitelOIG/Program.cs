// Starts the stand-in OIG server (see OigServer.cs) by hand:
//   mono MitelOIG.exe [port] [session timeout in seconds]
// Each line read from the input plays a call: "<from number> <to number>".
using System;
using System.Threading;

namespace MitelOIG
{
    static class Program
    {
        static void Main(string[] args)
        {
            var server = new OigServer(args.Length > 0 ? int.Parse(args[0]) : 0, args.Length > 1 ? int.Parse(args[1]) : 120);
            Console.WriteLine("OIG stand-in at 127.0.0.1:" + server.Port);
            string line;
            while ((line = Console.ReadLine()) != null)
            {
                var numbers = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (numbers.Length == 2) server.Call(numbers[0], numbers[1]);
            }
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
