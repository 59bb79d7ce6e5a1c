using System;
using System.IO;

namespace SelriVo.Historian
{
    /// <summary>
    /// Console start of the historian: Init on the folders given (each holds a Historian.xml; default
    /// the program's folder, where a sample one is written when none exists), runs until "quit" or the
    /// end of the input, then Exit.
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            string[] paths = args.Length > 0 ? args : new string[] { Path.GetDirectoryName(typeof(Program).Assembly.Location) };
            if (!HistorianLibrary.Init(paths, false, true, null))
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
