using System;

namespace SelriVo.Historian
{
    /// <summary>
    /// Console start of the Historian: loads Historian.xml from the folder given as first argument
    /// (else the program's own folder), runs until "quit" is typed or the input ends, then stops.
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            string path = args.Length > 0 ? args[0] : AppDomain.CurrentDomain.BaseDirectory;
            if (!HistorianLibrary.Init(new string[] { path }, false, true, null))
                return 1;
            string line;
            while ((line = Console.ReadLine()) != null && line.Trim().ToLower() != "quit")
            {
            }
            HistorianLibrary.Exit();
            return 0;
        }
    }
}
