using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using Xunit;

namespace Embedded.Tests.PLCSketch
{
    public class ProjectJobsTests
    {
        // File > New project: the dialog takes a name and a folder; the project is shown and saved.
        static Project NewProject(string name)
        {
            Sketch.Answer(f =>
            {
                Sketch.Get<TextBox>(f, "txtName").Text = name;
                Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root;
                Sketch.Ok(f);
            });
            Sketch.Click("m_mnuNewProject_Click");
            return Sketch.Form.Project;
        }

        [Fact]
        public void CreateProject()
        {
            Project p = Sketch.Run(() => NewProject("Impianto"));
            Assert.Equal("Impianto", p.Name);
            Assert.True(File.Exists(Path.Combine(Sketch.Root, "Impianto", "Impianto.prj")), string.Join(",", Directory.GetFileSystemEntries(Sketch.Root, "*", SearchOption.AllDirectories)));
        }
    }
}
