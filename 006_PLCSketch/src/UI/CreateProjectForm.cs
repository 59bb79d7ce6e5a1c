namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;

    /// <summary>
    /// New project (used by MainForm.m_mnuNewProject_Click): a name and the
    /// folder it goes in (the documents' projects folder at first). OK makes the project's own
    /// folder there (Project.CreateDirectory) with its supervision project (CreateVSProject) and gives
    /// the new Project, which the caller shows and saves.
    /// </summary>
    public class CreateProjectForm : Form
    {
        private TextBox txtName;
        private TextBox txtFolder;

        public Project Project;

        public CreateProjectForm()
        {
            txtName = new TextBox();
            txtName.Text = "Progetto";
            txtFolder = new TextBox();
            txtFolder.Text = App.GetDocumentsProjectsPath();
            Button browse = new Button();
            browse.Text = "...";
            browse.SetBounds(404, 40, 28, 20);
            browse.Click += delegate
            {
                FolderBrowserDialog dlg = new FolderBrowserDialog();
                dlg.SelectedPath = txtFolder.Text;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    txtFolder.Text = dlg.SelectedPath;
            };
            Add("Nome", txtName, 12);
            Add("Cartella", txtFolder, 40);
            Controls.Add(browse);

            Button ok = new Button();
            ok.Text = "OK";
            ok.SetBounds(276, 76, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(357, 76, 75, 25);
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            ClientSize = new Size(444, 113);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            Text = Application.ProductName;
        }

        private void Add(string caption, TextBox box, int top)
        {
            Label label = new Label();
            label.Text = caption;
            label.SetBounds(12, top + 3, 80, 20);
            box.SetBounds(100, top, 300, 20);
            Controls.Add(label);
            Controls.Add(box);
        }

        private void ok_Click(object sender, EventArgs e)
        {
            string name = txtName.Text.Trim();
            string path = txtFolder.Text.Trim() + "\\" + name;
            if (name == "" || name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 || Directory.Exists(path))
            {
                MessageBox.Show(this, App.Resources.GetString("MESSAGE_NAMEMISSING"), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            Project = new Project();
            Project.Name = name;
            Project.Path = path;
            // The project folder with its Bin, Output (the compiled HEX files) and HMI folders, and
            // its supervision project (the main window shows its alarms, channels and trends).
            Project.CreateDirectory();
            Project.CreateVSProject();
            DialogResult = DialogResult.OK;
        }
    }
}
