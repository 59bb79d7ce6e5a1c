using System;

namespace SelriVo.Designer
{
    public class App : System.Windows.Application
    {
        public App()
        {

        }

        /// <summary>
        /// Seeded from the current millisecond (0-999), so only 1000 distinct values are possible
        /// across runs.
        /// </summary>
        public static int AppInstance = new Random(DateTime.Now.Millisecond).Next(0, 65535555);
    }
}
