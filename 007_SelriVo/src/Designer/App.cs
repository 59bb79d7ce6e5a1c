using System;

namespace SelriVo.Designer
{
    public class App : System.Windows.Application
    {
        public App()
        {

        }

        public static int AppInstance = new Random(Guid.NewGuid().GetHashCode()).Next(0, 65535555);
    }
}
