/*
 * Runs a wizard that waits for an operator panel to answer a ping, then compiles and downloads the
 * panel configuration on a background worker. Every transition goes through the private Step
 * property: each assignment shows one panel, sets the buttons and, for ConfigMode and Download,
 * starts the matching worker. In ConfigMode a polling worker opens App.Channel, pings m_panel.Code
 * every 500 ms and enables Next once the panel answers. Next moves to Download, which stops the
 * poller and starts the download worker. That worker's completion handler and ErrorStepHandle end
 * the wizard in EndDownload or ErrorMode, and m_endworkercheck and m_errormode are the flags
 * shared between the UI thread and the workers.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using System.Runtime.ExceptionServices;
using LorleLor;
using RalroVio;
using PLCSketch;
using PLCSketch.UI;

namespace PLCSketch.UI
{
    public partial class UIDownloadDisplayWizard : Form
    {
        /// <summary>
        /// Stop flag for the polling loop, read only at the top of each pass. It is cleared on
        /// entering ConfigMode and set on Download, EndDownload and form closing.
        /// </summary>
        bool m_endworkercheck;
        public enum Steps { ConfigMode = 0, Download = 1, EndDownload = 2, ErrorMode = 9 };
        /// <summary>
        /// Set only by the constructor that takes an OperatorPanel, where it wraps
        /// ProgressStepHandle; ErrorStep likewise wraps ErrorStepHandle.
        /// </summary>
        public ProgressStepDelegate ProgressStep;
        public ErrorStepDelegate ErrorStep;
        private bool m_errormode;
        private Steps m_step;
        /// <summary>
        /// The setter does the whole transition, so assigning even the current value runs it again,
        /// including any worker start.
        /// </summary>
        private Steps Step
        {
            get { return m_step; }
            set
            {
                m_step = value;
                switch (m_step)
                {
                    case Steps.ConfigMode:
                        {
                            btnDownloadCancel.Visible = false;

                            m_endworkercheck = false;
                            // RunWorkerAsync throws InvalidOperationException if this worker is
                            // still busy, so entering ConfigMode again needs the previous polling
                            // loop to have ended.
                            backgroundWorkerCheckButtons.RunWorkerAsync();
                            
                            lblPressButtons.Visible = true;
                            lblPressOK.Visible = false;

                            btnNext.Visible = true;

                            m_errormode = false;
                            btnNext.Enabled = false;
                            panOperation1.Visible = true;
                            panError.Visible = false;
                            panSuccess.Visible = false;
                            panDownload.Visible = false;
                            break;

                        }
                    case Steps.Download:
                        {
                            btnDownloadCancel.Visible = true;

                            // The poller sees this at its next loop test and exits.
                            m_endworkercheck = true;

                            btnClose.Visible = false;
                            prgDownload.Value = 0;
                            m_errormode = false;
                            btnNext.Enabled = false;
                            panOperation1.Visible = false;
                            panDownload.Visible = true;
                            panError.Visible = false;
                            // The download worker runs Compile2, CreateFixedMenu and Download2 in
                            // that order; its completion handler then picks EndDownload or
                            // ErrorMode.
                            backgroundDownload.RunWorkerAsync();
                            backgroundDownload.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(backgroundDownload_RunWorkerCompleted);
                            break;
                        }
                    case Steps.EndDownload:
                        {
                            btnDownloadCancel.Visible = false;

                            m_endworkercheck = true;

                            btnNext.Visible = false;
                            btnClose.Visible = true;
                            panOperation1.Visible = false;
                            panDownload.Visible = false;
                            panOperation1.Visible = false;
                            panSuccess.Visible = true;
                            panError.Visible = false;
                        }
                        break;
                    case Steps.ErrorMode:
                        // The channel is closed before the error panel is shown; the polling
                        // worker also closes it in its own finally block.
                        App.Channel.Close();

                        btnClose.Visible = true;
                        btnDownloadCancel.Visible = false;
                        btnNext.Visible = false;
                        panOperation1.Visible = false;
                        panDownload.Visible = false;
                        panSuccess.Visible = false;
                        panError.Visible = true;
                        break;
                }
            }
        }

        void backgroundDownload_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // m_errormode is set only by ErrorStepHandle and cleared on entering ConfigMode or
            // Download; it picks the error panel, as does an exception thrown by the worker.
            if (m_errormode || e.Error != null)
            {
                Step = Steps.ErrorMode;
            }
            else
            {
                Step = Steps.EndDownload;
            }
        }

        public UIDownloadDisplayWizard()
        {
            InitializeComponent();
            // Unlike the OperatorPanel constructor, this one sets no panel, no delegates and no
            // FormClosing handler before entering ConfigMode.
            Step = Steps.ConfigMode;
        }

        public UIDownloadDisplayWizard(OperatorPanel panel)
        {
            InitializeComponent();
            ProgressStep = new ProgressStepDelegate(ProgressStepHandle);
            ErrorStep = new ErrorStepDelegate(ErrorStepHandle);
            // m_panel must be set before Step = ConfigMode below, because that starts the polling
            // worker, which reads m_panel.Code.
            m_panel = panel;
            this.FormClosing += new FormClosingEventHandler(UIDownloadDisplayWizard_FormClosing);
            Step = Steps.ConfigMode;
        }

        void UIDownloadDisplayWizard_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The poller only checks this flag after its 500 ms sleep, so the 100 ms wait does not
            // guarantee it has stopped.
            m_endworkercheck = true;
            Thread.Sleep(100);
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            // On a form shown with ShowDialog, setting DialogResult closes it.
            this.DialogResult = DialogResult.Cancel;
        }

        private void btnNext_Click(object sender, EventArgs e)
        {
            // Next acts only in ConfigMode; in any other step the click does nothing.
            if (Step == Steps.ConfigMode)
            {
                Step = Steps.Download;
                return;
            }
        }

        private void btnPrevious_Click(object sender, EventArgs e)
        {
            if (Step > Steps.ConfigMode)
            {
                Step = Step - 1;
            }

        }

        private OperatorPanel m_panel;

        public delegate void ProgressStepDelegate(string message, int progress);
        public delegate void ErrorStepDelegate(string message);

        public void ProgressStepHandle(string message, int progress)
        {
            // Writes controls directly, so it must run on the UI thread. The designer leaves the
            // bar at its default 0..100 range, and a progress value outside it makes
            // ProgressBar.Value throw ArgumentOutOfRangeException.
            prgDownload.Value = progress;
            lblProgressMessage.Text = message;
        }

        public void ErrorStepHandle(string message)
        {
            // The flag is set before the step change so that, if the download worker is running,
            // its completion handler also lands in ErrorMode rather than EndDownload.
            m_errormode = true;
            lblErrorMessage.Text = message;
            Step = Steps.ErrorMode;
            prgDownload.Value = 0;
        }

        /// <summary>
        /// Sostituisce i menu fissati ai valori attuali
        /// </summary>
        public void CreateFixedMenu(BaseNode root)
        {
            // Depth-first walk over the whole tree. A node whose ID matches one of the three
            // constants gets its String replaced by the String of a node freshly built by m_panel.
            // Matching nodes are still recursed into.
            foreach (BaseNode de in root.Nodes)
            {
                if (de.ID == 1095501873152L)
                {
                     BaseNode desketch = m_panel.CreateModuloSketchVersionMenu();
                     de.String = desketch.String;
                }
                if (de.ID == 1095501873153L)
                {
                    BaseNode derebuild = m_panel.CreateRebuildVersionMenu();
                    de.String = derebuild.String;
                }
                if (de.ID == 1095501873154L)
                {
                    BaseNode dedownload = m_panel.CreateDownloadDateMenu();
                    de.String = dedownload.String;
                }
                CreateFixedMenu(de);
            }
        }

        private void backgroundDownload_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // The three calls run in a fixed order: compile, then refresh the fixed menus in
            // m_panel.RootToDownload, then Download2. Any exception they throw reaches
            // RunWorkerCompleted as e.Error, which selects ErrorMode.
            PanelCompiler compiler = new PanelCompiler();
            compiler.Compile2(m_panel, this);
            CreateFixedMenu(m_panel.RootToDownload);
            compiler.Download2(m_panel, this);
        }

        private void backgroundWorkerCheckButtons_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // Each pass opens the channel, pings, and closes it again in finally.
            while (!m_endworkercheck)
            {
                try
                {
                    // btnNext stays disabled from ConfigMode until a ping succeeds; this worker
                    // touches controls only through Invoke.
                    App.Channel.Open(App.ConnectionType);
                    // A false ping shows the instructions again and retries after 500 ms.
                    bool ping = App.Channel.Ping(m_panel.Code);
                    if (ping)
                    {
                        this.Invoke((MethodInvoker)(() =>
                        {
                            lblPressButtons.Visible = false;
                            lblPressOK.Visible = true;
                            btnNext.Enabled = true;
                        }));
                        // break still runs the finally block, so the channel is closed on this
                        // exit too.
                        break;
                    }
                    this.Invoke((MethodInvoker)(() =>
                    {
                        lblPressButtons.Visible = true;
                        lblPressOK.Visible = false;
                    }));
                }
                catch (Exception ex)
                {
                    // Any exception from Open or Ping ends polling and shows the error panel
                    // through ErrorStepHandle on the UI thread.
                    this.Invoke((MethodInvoker)(() =>
                    {
                        ErrorStepHandle(ex.Message);
                    }));
                    break;
                }
                finally
                {
                    App.Channel.Close();
                }
                Thread.Sleep(500);
            }
        }

        private void btnDownloadCancel_Click(object sender, EventArgs e)
        {
            // Only sets App.Abort; nothing in this form reads the flag or calls CancelAsync on
            // backgroundDownload.
            App.Abort = true;
        }
    }
}
