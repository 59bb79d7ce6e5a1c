using System;

namespace SelriVo.Designer
{
    public class App : System.Windows.Application
    {
        public App()
        {

        }

        // Kept in EditorHelper, which WPFProject.Load reaches also where this WPF class does not load (Mono).
        public static int AppInstance { get { return EditorHelper.AppInstance; } set { EditorHelper.AppInstance = value; } }
    }
}
