using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using Xunit;

namespace Embedded.Tests.PLCSketchProject
{
    // The project, controller, program and tool jobs of the main window, each picked from its menu
    // (the MainForm handler) with the explorer node selected that the menu belongs to.
    [Collection("Sketch")]
    public class ProjectJobsTests
    {
        static int count;

        // File > New project: the dialog takes a name and a folder; the project is shown and saved.
        static Project NewProject(string name = null)
        {
            name = name ?? "Impianto" + ++count;
            Sketch.Answer(f =>
            {
                Sketch.Get<TextBox>(f, "txtName").Text = name;
                Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root;
                Sketch.Ok(f);
            });
            Sketch.Click("m_mnuNewProject_Click");
            return Sketch.Form.Project;
        }

        // Project > Add PLC with the project node selected: family, model, name (the code the dialog offers).
        static PLC AddPLC(string family, string model, string name)
        {
            Sketch.Select(n => n.Parent == null);
            Sketch.Answer(f =>
            {
                Sketch.Get<ComboBox>(f, "cmbFamily").SelectedItem = family;
                Sketch.Get<ComboBox>(f, "cmbType").SelectedItem = model;
                Sketch.Get<TextBox>(f, "txtName").Text = name;
                Sketch.Ok(f);
            });
            Sketch.Click("m_mnuAddPLC_Click");
            return Sketch.Form.Project.PLCs.Cast<PLC>().Single(p => p.Name == name);
        }

        static PLCNode SelectPLC(string name)
        {
            return (PLCNode)Sketch.Select(n => n is PLCNode && ((PLCNode)n).Tag.Name == name);
        }

        [Fact]
        public void CreateProject()
        {
            Project p = Sketch.Run(() => NewProject("Impianto"));
            Assert.Equal("Impianto", p.Name);
            Assert.True(File.Exists(Path.Combine(Sketch.Root, "Impianto", "Impianto.prj")));
            Assert.True(Directory.Exists(Path.Combine(Sketch.Root, "Impianto", "Supervision")));
        }
    }
}
