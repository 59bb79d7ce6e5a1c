/*
 * Connects the Silverlight application's lifecycle to the runtime engine. Startup hands this
 * application to UIEngine.Run, and exit calls UIEngine.Close only while a debugger is attached.
 * Outside a debugger, unhandled exceptions are marked handled and passed to the hosting page as a
 * JavaScript error.
 */
using System;
using System.Windows;
using SelriVo.Runtime;
using System.Windows.Browser;
using System.Windows.Threading;

namespace SelriVo.Runtime.Silverlight
{
    public partial class App : Application
    {

        public App()
        {
            this.Startup += this.Application_Startup;
            this.Exit += this.Application_Exit;
            this.UnhandledException += this.Application_UnhandledException;
            InitializeComponent();
        }

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            UIEngine.Run(this);
        }

        private void Application_Exit(object sender, EventArgs e)
        {
            if (System.Diagnostics.Debugger.IsAttached)
                UIEngine.Close();
        }

        private void Application_UnhandledException(object sender, ApplicationUnhandledExceptionEventArgs e)
        {
            if (!System.Diagnostics.Debugger.IsAttached)
            {
                // Marking the exception handled keeps the runtime from treating it as fatal.
                e.Handled = true;
                Deployment.Current.Dispatcher.BeginInvoke(delegate { ReportErrorToDOM(e); });
            }
        }

        private void ReportErrorToDOM(ApplicationUnhandledExceptionEventArgs e)
        {
            try
            {
                string errorMsg = e.ExceptionObject.Message + e.ExceptionObject.StackTrace;
                // Escapes the text for a double-quoted JavaScript string: backslashes doubled,
                // double quotes turned to single quotes, CRLF turned to \n.
                errorMsg = errorMsg.Replace("\\", "\\\\").Replace('"', '\'').Replace("\r\n", "\\n");
                // Any failure while reporting is swallowed by the empty catch.
                System.Windows.Browser.HtmlPage.Window.Eval("throw new Error(\"Unhandled Error in Silverlight Application " + errorMsg + "\");");
            }
            catch (Exception)
            {
            }
        }
    }
}
