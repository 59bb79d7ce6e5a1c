using System.Windows.Forms;
namespace PLCSketch.UI
{
    partial class UIDashboard
    {
        /// <summary>
        /// Designer variable used to keep track of non-visual components.
        /// </summary>
        private System.ComponentModel.IContainer components;
        
        /// <summary>
        /// Disposes resources used by the control.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        // Held as object, so that the form's type loads where WPF does not (Mono: MainForm tests "is UIDashboard").
        private object m_host, m_container;
        private System.Windows.Forms.Integration.ElementHost DashboardContainerHost { get { return (System.Windows.Forms.Integration.ElementHost)m_host; } set { m_host = value; } }
        internal SelriVo.Designer.Dashboard.DashboardEditor DashboardContainer { get { return (SelriVo.Designer.Dashboard.DashboardEditor)m_container; } set { m_container = value; } }
        private HelpProvider help;
        
         const int WS_CLIPCHILDREN = 0x02000000;
         const int WS_CLIPSIBLINGS = 0x04000000;
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIDashboard));
            this.help = new System.Windows.Forms.HelpProvider();
            this.SuspendLayout();
            // 
            // help
            // 
            this.help.HelpNamespace = "help.chm";
            // 
            // UIDashboard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(619, 329);
            this.help.SetHelpKeyword(this, "tele_ide.htm");
            this.help.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "UIDashboard";
            this.help.SetShowHelp(this, true);
            this.Text = "Dashboard";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.ResumeLayout(false);

        }
    }
}
