namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Project properties (used by MainForm.SupervisionMenu, which opens it on a chosen page and
    /// refills the areas' trees when AreaModified): general data (maker, client, job, designer,
    /// version), the plant areas (UIAreaProperties edits one) and the supervision's own settings.
    /// </summary>
    public class UIProject : Form
    {
        public enum FirstWindow { GENERAL, AREAS, TELE }

        public bool AreaModified;

        private Project m_project;
        private TextBox[] m_texts;
        private NumericUpDown numMajor, numMinor;
        private ListBox lstAreas;
        private SelriVo.Serialization.OPCConfiguration m_opc;
        private TextBox[] m_teleTexts;
        private CheckBox chkAlarmPolling, chkWindowsPhone;

        private static readonly string[] Captions = { "Costruttore", "Indirizzo", "", "Cliente", "Indirizzo", "", "Impianto", "Progettista" };
        private static readonly string[] TeleCaptions = { "Nome impianto", "Descrizione", "Server", "Utente", "Password", "ID impianto", "Telefono" };

        public UIProject(Project project, FirstWindow firstwindow)
        {
            m_project = project;
            TabControl tabs = new TabControl();
            tabs.SetBounds(0, 0, 460, 330);
            tabs.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            TabPage general = new TabPage("Generale");
            string[] values = { project.Maker, project.MakerAddress1, project.MakerAddress2, project.Client,
                project.ClientAddress1, project.ClientAddress2, project.Job, project.Designer };
            m_texts = new TextBox[values.Length];
            for (int i = 0; i < values.Length; i++)
            {
                m_texts[i] = new TextBox();
                m_texts[i].Text = values[i];
                AddRow(general, Captions[i], m_texts[i], 12 + i * 28);
            }
            numMajor = new NumericUpDown();
            numMajor.Maximum = 999;
            numMajor.Value = project.MajorVersion;
            numMinor = new NumericUpDown();
            numMinor.Maximum = 999;
            numMinor.Value = project.MinorVersion;
            AddRow(general, "Versione", numMajor, 12 + values.Length * 28);
            numMinor.SetBounds(230, 12 + values.Length * 28, 100, 20);
            general.Controls.Add(numMinor);
            numMajor.Width = 100;

            TabPage areas = new TabPage("Aree");
            lstAreas = new ListBox();
            lstAreas.SetBounds(12, 12, 300, 270);
            foreach (Area a in project.AreasConfiguration.Areas) lstAreas.Items.Add(a);
            areas.Controls.Add(lstAreas);
            AddButton(areas, "Aggiungi", 12, delegate
            {
                Area area = new Area("Area " + (project.AreasConfiguration.Areas.Count + 1));
                if (new UIAreaProperties(area).ShowDialog(this) == DialogResult.OK)
                {
                    project.AreasConfiguration.Areas.Add(area);
                    lstAreas.Items.Add(area);
                    AreaModified = true;
                }
            });
            AddButton(areas, "Modifica", 44, delegate
            {
                Area area = lstAreas.SelectedItem as Area;
                if (area != null && new UIAreaProperties(area).ShowDialog(this) == DialogResult.OK)
                {
                    lstAreas.Items[lstAreas.SelectedIndex] = area;
                    AreaModified = true;
                }
            });
            AddButton(areas, "Rimuovi", 76, delegate
            {
                Area area = lstAreas.SelectedItem as Area;
                if (area != null)
                {
                    project.AreasConfiguration.Areas.Remove(area);
                    lstAreas.Items.Remove(area);
                    AreaModified = true;
                }
            });

            // The plant settings the upload to SelriVo Server and the server read (Exe\opc.xml); the
            // telephone is the project's, copied into them when the project is saved.
            TabPage tele = new TabPage("Supervisione");
            m_opc = project.WPFProject == null ? new SelriVo.Serialization.OPCConfiguration() : project.WPFProject.OPCConfiguration;
            string[] teleValues = { m_opc.PlantName, m_opc.PlantDescription, m_opc.SelriVoServerIP, m_opc.SelriVoServerUsername,
                m_opc.SelriVoServerPassword, m_opc.PlantID, project.TelephoneNumber };
            m_teleTexts = new TextBox[teleValues.Length];
            for (int i = 0; i < teleValues.Length; i++)
            {
                m_teleTexts[i] = new TextBox();
                m_teleTexts[i].Text = teleValues[i];
                AddRow(tele, TeleCaptions[i], m_teleTexts[i], 12 + i * 28);
            }
            m_teleTexts[4].PasswordChar = '*';
            chkAlarmPolling = new CheckBox();
            chkAlarmPolling.Checked = m_opc.AlarmPolling;
            AddRow(tele, "Polling allarmi", chkAlarmPolling, 12 + teleValues.Length * 28);
            chkWindowsPhone = new CheckBox();
            chkWindowsPhone.Checked = m_opc.DownloadWindowsPhone;
            AddRow(tele, "Windows Phone", chkWindowsPhone, 40 + teleValues.Length * 28);

            tabs.TabPages.AddRange(new TabPage[] { general, areas, tele });
            tabs.SelectedIndex = (int)firstwindow;

            Button ok = new Button();
            ok.Text = "OK";
            ok.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            ok.SetBounds(292, 340, 75, 25);
            ok.Click += new EventHandler(ok_Click);
            Button cancel = new Button();
            cancel.Text = "Annulla";
            cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(373, 340, 75, 25);
            ClientSize = new Size(460, 375);
            Controls.AddRange(new Control[] { tabs, ok, cancel });
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            AcceptButton = ok;
            CancelButton = cancel;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            Text = project.Name;
        }

        private static void AddRow(TabPage page, string caption, Control box, int top)
        {
            Label label = new Label();
            label.Text = caption;
            label.SetBounds(12, top + 3, 100, 20);
            box.SetBounds(120, top, 320, 20);
            page.Controls.Add(label);
            page.Controls.Add(box);
        }

        private static void AddButton(TabPage page, string caption, int top, EventHandler click)
        {
            Button b = new Button();
            b.Text = caption;
            b.SetBounds(324, top, 110, 25);
            b.Click += click;
            page.Controls.Add(b);
        }

        private void ok_Click(object sender, EventArgs e)
        {
            m_project.Maker = m_texts[0].Text;
            m_project.MakerAddress1 = m_texts[1].Text;
            m_project.MakerAddress2 = m_texts[2].Text;
            m_project.Client = m_texts[3].Text;
            m_project.ClientAddress1 = m_texts[4].Text;
            m_project.ClientAddress2 = m_texts[5].Text;
            m_project.Job = m_texts[6].Text;
            m_project.Designer = m_texts[7].Text;
            m_project.MajorVersion = (uint)numMajor.Value;
            m_project.MinorVersion = (uint)numMinor.Value;
            m_opc.PlantName = m_teleTexts[0].Text;
            m_opc.PlantDescription = m_teleTexts[1].Text;
            m_opc.SelriVoServerIP = m_teleTexts[2].Text;
            m_opc.SelriVoServerUsername = m_teleTexts[3].Text;
            m_opc.SelriVoServerPassword = m_teleTexts[4].Text;
            m_opc.PlantID = m_teleTexts[5].Text;
            m_project.TelephoneNumber = m_opc.TelephoneNumber = m_teleTexts[6].Text;
            m_opc.AlarmPolling = chkAlarmPolling.Checked;
            m_opc.DownloadWindowsPhone = chkWindowsPhone.Checked;
            m_project.Changed = true;
            DialogResult = DialogResult.OK;
        }
    }
}
