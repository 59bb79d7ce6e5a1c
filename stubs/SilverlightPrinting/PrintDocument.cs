// Stand-in for Silverlight's System.Windows.Printing.PrintDocument, which net48 WPF lacks; the
// runtime Chart prints through it. Print asks for a printer with WPF's PrintDialog and prints the
// PageVisual each PrintPage handler sets, page by page, between BeginPrint and EndPrint.
using System.Windows;
using System.Windows.Controls;

namespace System.Windows.Printing
{
    public class PrinterFallbackSettings
    {
        public bool ForceVector { get; set; }
    }

    public class BeginPrintEventArgs : EventArgs { }

    public class EndPrintEventArgs : EventArgs
    {
        public Exception Error { get; internal set; }
    }

    public class PrintPageEventArgs : EventArgs
    {
        public Size PrintableArea { get; internal set; }
        public UIElement PageVisual { get; set; }
        public bool HasMorePages { get; set; }
    }

    public class PrintDocument
    {
        public event EventHandler<BeginPrintEventArgs> BeginPrint;
        public event EventHandler<PrintPageEventArgs> PrintPage;
        public event EventHandler<EndPrintEventArgs> EndPrint;

        public void Print(string documentName, PrinterFallbackSettings printerFallbackSettings, bool useFirstPageAsDefault)
        {
            PrintDialog dialog = new PrintDialog();
            if (dialog.ShowDialog() != true) return;
            if (BeginPrint != null) BeginPrint(this, new BeginPrintEventArgs());
            EndPrintEventArgs end = new EndPrintEventArgs();
            try
            {
                PrintPageEventArgs page;
                do
                {
                    page = new PrintPageEventArgs() { PrintableArea = new Size(dialog.PrintableAreaWidth, dialog.PrintableAreaHeight) };
                    if (PrintPage != null) PrintPage(this, page);
                    if (page.PageVisual == null) break;
                    page.PageVisual.Measure(page.PrintableArea);
                    page.PageVisual.Arrange(new Rect(page.PrintableArea));
                    dialog.PrintVisual(page.PageVisual, documentName);
                }
                while (page.HasMorePages);
            }
            catch (Exception ex)
            {
                end.Error = ex;
            }
            if (EndPrint != null) EndPrint(this, end);
        }
    }
}
