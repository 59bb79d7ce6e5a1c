using System;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    /// <summary>
    /// Edits a copy of a controller's settings, group by group (PLCSettings.GetSettingNodes).
    /// On OK the caller takes the edited copy from Settings; Cancel leaves the original alone.
    /// </summary>
    public class PLCSettingsForm : Form
    {
        private PLCSettings m_settings;
        private TreeView tvwSettings;
        private PropertyGrid grdSetting;
        private Button btnOK;
        private Button btnCancel;

        public PLCSettings Settings
        {
            get { return m_settings; }
        }

        public PLCSettingsForm(PLCSettings settings)
        {
            InitializeComponent();
            m_settings = (PLCSettings)settings.Clone();
            m_settings.Plc = settings.Plc;
            tvwSettings.Nodes.AddRange(m_settings.GetSettingNodes());
        }

        private void InitializeComponent()
        {
            this.tvwSettings = new TreeView();
            this.grdSetting = new PropertyGrid();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            this.tvwSettings.Location = new Point(8, 8);
            this.tvwSettings.Size = new Size(200, 352);
            this.tvwSettings.HideSelection = false;
            this.tvwSettings.AfterSelect += new TreeViewEventHandler(tvwSettings_AfterSelect);
            this.grdSetting.Location = new Point(216, 8);
            this.grdSetting.Size = new Size(368, 352);
            this.grdSetting.ToolbarVisible = false;
            this.btnOK.Text = "OK"; this.btnOK.Location = new Point(428, 368); this.btnOK.Size = new Size(75, 23);
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnCancel.Text = "Cancel"; this.btnCancel.Location = new Point(509, 368); this.btnCancel.Size = new Size(75, 23);
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(592, 399);
            this.Controls.AddRange(new Control[] { tvwSettings, grdSetting, btnOK, btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Name = "PLCSettingsForm";
            this.Text = "PLC Settings";
            this.ResumeLayout(false);
        }

        private void tvwSettings_AfterSelect(object sender, TreeViewEventArgs e)
        {
            // Group nodes carry a PLCSettingsGroup, which has nothing to edit.
            grdSetting.SelectedObject = e.Node.Tag is PLCSettingsGroup ? null : e.Node.Tag;
        }
    }
}
