using System;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using global::PLCSketch;
using Xunit;

namespace Embedded.Tests.PLCSketchProject
{
    [Collection("Sketch")]
    public class PrintTests
    {
        // File > Print with every entry picked, the print dialog's OK and the preview built. Mono's
        // preview can't print, so its document is printed as .NET's preview Print button does, on the
        // default CUPS queue (cups-pdf, a file printer writing into ~/PDF): the PDF holds every page.
        [Fact]
        public void PrintProjectDocumentation()
        {
            string pdfs = Environment.GetEnvironmentVariable("PDF_FOLDER") ?? Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF");
            DateTime start = DateTime.Now.AddSeconds(-1);
            int pages = 0, expected = 0;
            Sketch.Run(() =>
            {
                ProjectJobsTests.NewProject();
                Sketch.Form.CurrentPLC = ProjectJobsTests.AddPLC("PLC", "PLC", "Stampa");
                Sketch.Select(n => n is PLCNode && ((PLCNode)n).Tag == Sketch.Form.CurrentPLC);
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Luci"; Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCAddProgram_Click");
                Sketch.Answer(f =>
                {
                    TreeView trw = Sketch.Get<TreeView>(f, "trw");
                    foreach (TreeNode n in trw.Nodes) n.Checked = true;
                    // The project's cover and index; each controller's cover and 5 I/O pages; a page per diagram.
                    expected = 2 + 6 * (trw.Nodes.Count - 2) + Sketch.All(trw.Nodes).Count(n => n.Level == 2);
                    Sketch.Click(Sketch.Get<Control>(f, "btnOk"));
                }, Sketch.Ok, f =>
                {
                    try
                    {
                        f.Refresh();
                        PrintDocument doc = ((PrintPreviewDialog)f).Document;
                        doc.PrintPage += (o, e) => pages++;
                        doc.PrintController = new StandardPrintController();
                        doc.Print();
                    }
                    finally { f.Close(); }
                });
                Sketch.Click("m_mnuPrintProject_Click");
            });
            Assert.DoesNotContain(Sketch.Seen, s => s.EndsWith(": Error"));
            Assert.Equal(expected, pages);
            string text = "";
            for (int i = 0; i < 120 && !text.TrimEnd().EndsWith("%%EOF"); i++)
            {
                Thread.Sleep(500);
                string pdf = Directory.Exists(pdfs) ? Directory.GetFiles(pdfs, "*.pdf").FirstOrDefault(p => File.GetLastWriteTime(p) > start) : null;
                if (pdf != null) text = Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(pdf));
            }
            Assert.Equal(pages, Regex.Matches(text, @"/Type\s*/Page\b").Count);
        }
    }
}
