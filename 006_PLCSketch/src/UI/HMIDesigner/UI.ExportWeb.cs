/*
 * Exports the open project to a remote configuration server from a dialog, and reports each step
 * as a row in lstDownloadOperations. The upload button starts Upload on a worker thread. Upload
 * chains ConnectToService, Login, GetSlots, a confirmation box, Download, Logout and
 * RestartServer, and stops at the first step that returns false. Every step marshals its UI work
 * through Invoke: it adds a busy row and later switches that row to an info, warning or error
 * icon. Download sends the chosen slot, rewrites the cloud XAML and code files for the slot's
 * channels and plant ID, uploads the OPC namespace, alarms, users and the optional extras, and
 * then asks the server to reload the plant. The steps share m_serviceclient, m_slot, m_namespace
 * and m_servername, so they only work in this order.
 */
using System;
using System.Collections.Generic;
using PLCSketch.Resources;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Xml.Serialization;
using System.Xml;
using SelriVo.Historian;
using SelriVo.DataLogger;
using PLCSketch;
using SelriVo.IO.OPCNet;
using Scada.Server.Security;
using SelriVo.IO.OPCNet.Namespace;
using PLCSketch.Properties;
using System.ServiceModel;
using PLCSketch.ConfigurationService;
using PLCSketch.AgentService;
using Microsoft.Win32;

namespace PLCSketch.UI.HMIDesigner
{
    /// <summary>
    /// Modal export dialog. All network work runs off the UI thread, and every control change goes
    /// back through this.Invoke.
    /// </summary>
    public class UIExportWeb : Form
    {
        //<summary> 
        //Required designer variable.
        //</summary>
        private System.ComponentModel.IContainer components = null;
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnUpload;
        protected RalroVio.Controls.exButton btnCancel;
        private System.Windows.Forms.ImageList iml;
        private System.Windows.Forms.ListView lstDownloadOperations;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        /// <summary>
        /// Service proxy created by ConnectToService and used by every later step. It stays null
        /// until an upload starts, which is why FormClosing checks it before closing.
        /// </summary>
        ConfigurationServicesClient m_serviceclient;
        /// <summary>
        /// Slot list the server returned in GetSlots; it is handed to the selection dialog.
        /// </summary>
        List<PlantSlotDescriptor> m_slots;
        /// <summary>
        /// Slot picked in GetSlots. Download reads its Channels and PlantID, and the confirmation
        /// box shows its Description and PlantID.
        /// </summary>
        PlantSlotDescriptor m_slot;
        /// <summary>
        /// Namespace built at the start of Download's main try block. DownloadTrends searches its
        /// Items, so DownloadTrends must not run before Download has set it.
        /// </summary>
        OPCNetNamespace m_namespace;
        /// <summary>
        /// Server name used in the RestartServer rows. Login stores an empty string here, and
        /// RestartServer overwrites it with the name the server reports before using it.
        /// </summary>
        string m_servername;
        private Label label1;
        private PictureBox pictureBox1;
        /// <summary>
        /// Shows the configured server address under a fixed caption, set once in the constructor.
        /// </summary>
        private Label txtIP;
        // Indexes of the images in iml (refresh, check2, error, warning).
        enum Icons { ANIM_SAVING, ICO_INFO, ICO_ERROR, ICO_WARNING }

        /// <summary>
        /// Builds the controls, hooks Load and FormClosing, and sets up the button and address
        /// label from the project's OPC configuration.
        /// </summary>
        public UIExportWeb()
        {
            InitializeComponent();
            this.Load += new EventHandler(UIExportWeb_Load);
            this.FormClosing += new FormClosingEventHandler(UIExportWeb_FormClosing);
            // Export can only start when a server IP is configured; a null or empty address leaves
            // the upload button disabled.
            btnUpload.Enabled = (App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerIP != null) && (App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerIP!="");
            // The address is read once here, so a later change to the configuration does not
            // update the label while the dialog is open.
            txtIP.Text = "Indirizzo Server:" + App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerIP;
        }

        /// <summary>
        /// Closes the service proxy if an upload created one; without an upload m_serviceclient is
        /// still null.
        /// </summary>
        void UIExportWeb_FormClosing(object sender, FormClosingEventArgs e)
        {
            if( m_serviceclient!=null )
            {
                m_serviceclient.Close();
            }
        }

        void UIExportWeb_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Adds a busy row, builds a streamed HTTP binding to the configuration service and makes
        /// one Logout call as a round-trip. The Logout result is not examined: any answer counts as
        /// connected, and only an exception reports failure and returns false.
        /// </summary>
        bool ConnectToService()
        {
            ListViewItem itm = null;
 
            try
            {

                // Invoke runs the lambda on the UI thread and waits for it, so itm is assigned
                // before the success or error lambdas below use it.
                this.Invoke(new MethodInvoker(() =>
                {
                    itm = new ListViewItem();
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                    itm.Text = ResStrings.STRING_EXPORTWEB_CONNECTTOSERVICE;
                    this.lstDownloadOperations.Items.Add(itm);
                    Application.DoEvents();
                }));
                var bind = new BasicHttpBinding();
                // Messages up to 10,000,000 bytes are accepted, and streamed transfer lets the
                // upload calls send their MemoryStream bodies as streams. Send and receive time
                // out after 120 seconds.
                bind.MaxReceivedMessageSize = 10000000;
                bind.MaxBufferSize = 10000000;
                bind.TransferMode = TransferMode.Streamed;
                bind.SendTimeout = TimeSpan.FromSeconds(120);
                bind.ReceiveTimeout = TimeSpan.FromSeconds(120);
                string serverip = App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerIP;
                // An empty address falls back to the local machine.
                if (serverip == "") serverip = "localhost";
                string endpoint = "";
                // An address that already has a colon, such as "host:8080", is used as given; a
                // bare "host" gets port 9005. The service path is appended in both cases.
                if( serverip.Contains(":"))
                    endpoint ="http://" + serverip + "/SelriVo.ConfigurationServer";
                else
                    endpoint ="http://" + serverip + ":9005/SelriVo.ConfigurationServer";
                m_serviceclient = new ConfigurationServicesClient(bind,
                   new EndpointAddress(endpoint));
                // This first call opens the channel. If the server cannot be reached it throws
                // here, and the catch below marks the row as failed.
                m_serviceclient.Logout();

                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm.Text = ResStrings.STRING_EXPORTWEB_CONNECTTOSERVICE_SUCCESS;
                }));

                return true;

            }

            catch
            {
                // Reuses the busy row added above and turns it into the connection-failed row.
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = ResStrings.STRING_EXPORTWEB_CONNECTTOSERVICE_FAILED;
                    Application.DoEvents();
                }));

                return false;
            }
        }

        /// <summary>
        /// Logs in with the username and password stored in the project's OPC configuration.
        /// Success and refusal each update the busy row. An exception returns false and leaves the
        /// row as it was.
        /// </summary>
        bool Login()
        {
            ListViewItem itm;

            try
            {
                itm = null;
                this.Invoke(new MethodInvoker(() =>
                {
                    itm = new ListViewItem();
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                    itm.Text = ResStrings.STRING_EXPORTWEB_LOGIN;
                    this.lstDownloadOperations.Items.Add(itm);
                }));
                string servername = "";
                // Only ServiceResult.Success counts as logged in; any other result marks the row
                // as an error.
                if (m_serviceclient.Login(
                    App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerUsername,
                    App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerPassword
                    )== ServiceResult.Success)
                {
                    this.m_servername = servername;
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                        itm.Text = ResStrings.STRING_EXPORTWEB_LOGIN_SUCCESS;
                    }));
                    return true;
                }
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = ResStrings.STRING_EXPORTWEB_LOGIN_FAILED;
                }));
                return false;
            }
            catch
            {
                return false;
            }

        }

        /// <summary>
        /// Asks the configuration service for its server name, then connects to an agent service on
        /// the same host and asks it to stop and restart the HMI service under that name. Every
        /// outcome is reported only as a row, and the method returns true on every path.
        /// </summary>
        bool RestartServer()
        {
            ListViewItem itm = null;
            AgentWebServiceClient agent = null;
            try
            {
                // This call is made before the try's first row is added, so a failure here also
                // ends in the catch and shows the warning row.
                this.m_serviceclient.GetServerName(out m_servername);
                this.Invoke(new MethodInvoker(() =>
                {
                    itm = new ListViewItem();
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_RESTARTSERVER, this.m_servername);
                    this.lstDownloadOperations.Items.Add(itm);
                }));
                var bind = new BasicHttpBinding();
                bind.MaxReceivedMessageSize = 10000000;
                bind.MaxBufferSize = 10000000;
                bind.TransferMode = TransferMode.Streamed;
                bind.SendTimeout = TimeSpan.FromSeconds(120);
                bind.ReceiveTimeout = TimeSpan.FromSeconds(120);
                string serverip = App.CurrentProject.WPFProject.OPCConfiguration.SelriVoServerIP;
                if (serverip == "") serverip = "localhost";
                string endpoint = "";
                // Any port in the configured address is dropped and replaced with 9999. For
                // example, "host:8080" gives "host:9999", and a bare "host" gets the same port.
                if (serverip.Contains(":"))
                    endpoint = "http://" + serverip.Split(':')[0] + ":9999/SelriVo.Agent";
                else
                    endpoint = "http://" + serverip + ":9999/SelriVo.Agent";
                agent = new AgentWebServiceClient(bind, new EndpointAddress(endpoint));
                // The channel is opened explicitly before the call, so an unreachable agent fails
                // here and falls to the catch.
                agent.Open();

                if (agent.StopAndRestartHMIService(m_servername) == AgentServiceResult.Success)
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm = new ListViewItem();
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                        itm.Text = ResStrings.STRING_EXPORTWEB_RESTARTSERVERSUCCEDED;
                        this.lstDownloadOperations.Items.Add(itm);
                    }));
                }
                else
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm = new ListViewItem();
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                        itm.Text = ResStrings.STRING_EXPORTWEB_RESTARTSERVERFAILED;
                        this.lstDownloadOperations.Items.Add(itm);
                    }));
                }
            }
            catch
            {
                // Any exception, whether from the name lookup, the agent connection or the restart
                // call, adds a warning row instead of an error row.
                ListViewItem itm1 = null;
                this.Invoke(new MethodInvoker(() =>
                {
                    itm1 = new ListViewItem();
                    itm1.ImageIndex = itm1.StateImageIndex = (int)Icons.ICO_WARNING;
                    itm1.Text = ResStrings.STRING_EXPORTWEB_RESTARTSERVERFAILEDNOAGENT;
                    this.lstDownloadOperations.Items.Add(itm1);
                }));
            }
            finally
            {
                // The agent proxy is closed on every path once it has been created.
                if (agent != null) agent.Close();
            }

            return true;
        }
        
        /// <summary>
        /// Logs out of the configuration service after a successful Download. There is no try here:
        /// an exception from Logout goes up to Upload's catch, which reports its message.
        /// </summary>
        bool Logout()
        {
            ListViewItem itm = null;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_LOGOUT;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            // Success turns the busy row into the logged-out row; any other result marks it as an
            // error and returns false.
            if (m_serviceclient.Logout() == ServiceResult.Success)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm.Text = ResStrings.STRING_EXPORTWEB_LOGOUT_SUCCESS;
                }));

                return true;
            }

            this.Invoke(new MethodInvoker(() =>
            {
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                itm.Text = ResStrings.STRING_EXPORTWEB_LOGOUT_FAILED;
            }));

            return false;
        }

        /// <summary>
        /// Asks the server to disconnect its clients. Download calls this after the slot is set and
        /// before any content is uploaded. Like Logout, it lets exceptions pass to the caller.
        /// </summary>
        bool DisconnectClients()
        {
            ListViewItem itm = null;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_DISCONNECTCLIENTS;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            if (m_serviceclient.DisconnectClients() == ServiceResult.Success)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm.Text = ResStrings.STRING_EXPORTWEB_DISCONNECTCLIENTS_SUCCESS;
                }));

                return true;
            }

            this.Invoke(new MethodInvoker(() =>
            {
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                itm.Text = ResStrings.STRING_EXPORTWEB_DISCONNECTCLIENTS_FAILED;
            }));

            return false;
        }

        /// <summary>
        /// Gets the plant slots and lets the user pick one. Everything after the service call runs
        /// inside one Invoke, including the modal dialog. The inner returns only leave the lambda,
        /// so the outcome travels back through the captured ret.
        /// </summary>
        bool GetSlots()
        {
            ListViewItem itm = null;
            bool ret = false;
            // Asked here, off the window's thread: under Mono a service call made on that thread waits for the thread itself.
            PlantSlotDescriptor[] slots;
            ServiceResult result = m_serviceclient.GetPlantSlots(out slots);

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_GETSLOTS;
                this.lstDownloadOperations.Items.Add(itm);

                // A failed call leaves m_slots and m_slot unchanged and reports GETSLOTS_FAILED.
                if (result == ServiceResult.Success)
                {
                    m_slots = new List<PlantSlotDescriptor>(slots);
                    // An empty slot list reports that no plants exist and returns false without
                    // showing the dialog.
                    if (m_slots.Count > 0)
                    {
                        UISelectSlot frm;
                        frm = new UISelectSlot(m_slots);
                        // The dialog is owned by this form and runs on the UI thread, while the
                        // worker thread waits inside Invoke until it closes.
                        if (frm.ShowDialog(this) == DialogResult.OK)
                        {
                            // Only an OK result stores the selection. Cancelling reports an abort
                            // and leaves any earlier m_slot in place.
                            m_slot = frm.Selected;

                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                            itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_GETSLOTS_SUCCESS, this.m_slot.Description, this.m_slot.PlantID);
                            Application.DoEvents();

                            ret = true;

                            return;
                        }
                        else
                        {
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                            itm.Text = ResStrings.STRING_EXPORTWEB_GETSLOTS_ABORT;
                            Application.DoEvents();

                            ret = false;

                            return;
                        }
                    }
                    else
                    {
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                        itm.Text = ResStrings.STRING_EXPORTWEB_GETSLOTS_NOPLANTS;
                        Application.DoEvents();

                        ret = false;

                        return;
                    }
                }
                else
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = ResStrings.STRING_EXPORTWEB_GETSLOTS_FAILED;
                    Application.DoEvents();

                    ret = false;

                    return;
                }
            }));

            return ret;
        }

        /// <summary>
        /// Hides the button so an export cannot be started twice, then runs Upload on a thread-pool
        /// thread through the delegate's BeginInvoke.
        /// </summary>
        private void btnUpload_Click(object sender, EventArgs e)
        {
            this.btnUpload.Visible = false;
            Action act = new Action(Upload);
            act.BeginInvoke(null, null);
        }

        /// <summary>
        /// Runs the whole export on the worker thread. Each step writes its own rows and returns
        /// false on failure. A failure before the confirmation box adds nothing more. After a Yes,
        /// a false from Download, Logout or RestartServer adds a final STRING_EXPORTWEB_FAILED row.
        /// </summary>
        private void Upload()
        {
            try
            {
                if (ConnectToService())
                {
                    if (Login())
                    {
                        if (GetSlots())
                        {
                            {
                                // Set inside the Invoke below. It starts as Cancel, so if the box
                                // never sets it the export is treated as aborted.
                                DialogResult res = DialogResult.Cancel;

                                this.Invoke(new MethodInvoker(() =>
                                {
                                    // The question is filled with the chosen slot's Description
                                    // and PlantID so the user confirms which plant will be
                                    // overwritten.
                                    res = MessageBox.Show(string.Format(ResStrings.QUESTION_EXPORTWEB,
                                    this.m_slot.Description, this.m_slot.PlantID),
                                    ResStrings.CAPTION_EXPORTWEB, MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Question);
                                }));

                                // Answering No adds an abort row, and nothing on the server
                                // changes beyond the login.
                                if (res == DialogResult.Yes)
                                {

                                    if (Download())
                                    {
                                        if (Logout())
                                        {
                                            if(RestartServer())
                                            {
                                                this.Invoke(new MethodInvoker(() =>
                                                {
                                                    ListViewItem itm = new ListViewItem();

                                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                                    itm.Text = ResStrings.STRING_EXPORTWEB_SUCCESS;
                                                    this.lstDownloadOperations.Items.Add(itm);
                                                }));
                                            }
                                            else
                                            {
                                                this.Invoke(new MethodInvoker(() =>
                                                {
                                                    ListViewItem itm = new ListViewItem();

                                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                                    itm.Text = ResStrings.STRING_EXPORTWEB_FAILED;
                                                    this.lstDownloadOperations.Items.Add(itm);
                                                }));
                                            }
                                        }
                                        else
                                        {
                                            this.Invoke(new MethodInvoker(() =>
                                            {
                                                ListViewItem itm = new ListViewItem();

                                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                                itm.Text = ResStrings.STRING_EXPORTWEB_FAILED;
                                                this.lstDownloadOperations.Items.Add(itm);
                                            }));
                                        }
                                    }
                                    else
                                    {
                                        this.Invoke(new MethodInvoker(() =>
                                        {
                                            ListViewItem itm = new ListViewItem();

                                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                            itm.Text = ResStrings.STRING_EXPORTWEB_FAILED;
                                            this.lstDownloadOperations.Items.Add(itm);
                                        }));
                                    }
                                }
                                else
                                {
                                    this.Invoke(new MethodInvoker(() =>
                                    {
                                        ListViewItem itm = new ListViewItem();

                                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                        itm.Text = ResStrings.STRING_EXPORTWEB_GETSLOTS_ABORT;
                                        this.lstDownloadOperations.Items.Add(itm);
                                    }));
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Upload runs through BeginInvoke with no EndInvoke: a failed service call is shown here, or it is lost.
                this.Invoke(new MethodInvoker(() =>
                {
                    ListViewItem itm = new ListViewItem();

                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                    this.lstDownloadOperations.Items.Add(itm);
                }));
            }
        }

        /// <summary>
        /// Sends &lt;project&gt;\Supervision\exe\Configuration.xml to the server. A missing or
        /// empty file is not an error: it returns true and adds no row.
        /// </summary>
        bool DownloadPlantConfiguration()
        {
            FileInfo fi = new FileInfo(new DirectoryInfo(App.CurrentProject.Path).FullName + "\\Supervision\\exe\\Configuration.xml");

            if (!fi.Exists || fi.Length == 0)
            {
                return true;
            }
            ListViewItem itm = null;
            FileStream stream = null;
            MemoryStream ms = null;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADCONFIGURATIONPLANT;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            try
            {
                // The whole file is read into one buffer and copied into a MemoryStream, so the
                // service call gets a stream it can read from the start.
                stream = new FileStream(fi.FullName, FileMode.Open);

                byte[] buffer = new byte[stream.Length];
                stream.Read(buffer, 0, (int)stream.Length);

                ms = new MemoryStream();
                ms.Write(buffer, 0, (int)stream.Length);
                ms.Flush();
                // Write leaves Position at the end of the data; without rewinding, the service
                // would read an empty body.
                ms.Position = 0;

                var rs = m_serviceclient.UploadConfigurationPlant(ms);
                if ( rs == ServiceResult.Success)
                {
                    ms.Close();
                    stream.Close();
                }
                else
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                        itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADCONFIGURATIONPLANTERROR;
                    }));
                    // A non-success result marks the row as an error. The finally block still
                    // closes both streams.
                    return false;
                }


                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADCONFIGURATIONPLANTSUCCESS;
                }));

                return true;
            }
            catch (Exception e)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                }));
                return false;
            }
            finally
            {
                // Runs on every exit, including after the explicit closes on success; closing an
                // already closed stream is harmless.
                if (stream != null) stream.Close();
                if (ms != null) ms.Close();
            }
        }
        
        /// <summary>
        /// Sends &lt;project&gt;\script.cs in the same way as the plant configuration. A missing or
        /// empty file returns true and adds no row.
        /// </summary>
        bool DownloadScripts()
        {
            FileInfo fi = new FileInfo(new DirectoryInfo(App.CurrentProject.Path).FullName + "\\script.cs");

            if (!fi.Exists || fi.Length == 0)
            {
                return true;
            }
            ListViewItem itm = null;
            FileStream stream = null;
            MemoryStream ms = null;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADSCRIPT;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            try
            {
                stream = new FileStream(fi.FullName, FileMode.Open);

                byte[] buffer = new byte[stream.Length];
                stream.Read(buffer, 0, (int)stream.Length);

                ms = new MemoryStream();
                ms.Write(buffer, 0, (int)stream.Length);
                ms.Flush();
                ms.Position = 0;

                // The result decides between the success and error text on the busy row; an
                // exception shows its message on that same row instead.
                var rs = m_serviceclient.UploadScript(ms);
                if (rs == ServiceResult.Success)
                {
                    ms.Close();
                    stream.Close();
                }
                else
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                        itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADSCRIPTERROR;
                    }));
                    return false;
                }


                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADSCRIPTSUCCESS;
                }));

                return true;
            }
            catch (Exception e)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                }));
                return false;
            }
            finally
            {
                if (stream != null) stream.Close();
                if (ms != null) ms.Close();
            }
        }

        /// <summary>
        /// Uploads the dashboard XML files. It returns true without a row when the project has no
        /// dashboards or the Dashboards folder holds at most one XML file.
        /// </summary>
        bool DownloadDashboards()
        {
            if (App.CurrentProject.WPFProject.Dashboards.Count == 0)
                return true;

            FileStream stream = null;
            MemoryStream ms = null;
            ListViewItem itm = null;

            var dirInfo = new DirectoryInfo(App.CurrentProject.Path + "\\Supervision\\Dashboards");
            // GetFiles runs outside the try below, so a missing Dashboards folder throws to
            // Download's handler, which returns false.
            FileInfo[] files = dirInfo.GetFiles("*.xml");

            if (files.Length <= 1) return true;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                // The count shown is one less than the number of XML files found; for example, 4
                // files give 3.
                itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_DOWNLOADDASHBOARDS, files.Length - 1);
                this.lstDownloadOperations.Items.Add(itm);
            }));

            try
            {
                foreach (FileInfo fi in files)
                {
                    // Closes the previous file's streams before reusing the variables, in case the
                    // previous pass did not close them.
                    if (ms != null) ms.Close();
                    if (stream != null) stream.Close();

                    stream = new FileStream(fi.FullName, FileMode.Open);

                    byte[] buffer = new byte[stream.Length];

                    stream.Read(buffer, 0, (int)stream.Length);

                    ms = new MemoryStream();
                    ms.Write(buffer, 0, (int)stream.Length);
                    ms.Flush();
                    ms.Position = 0;

                    // The file name is set first, and the content upload runs only if that call
                    // succeeded, because && short-circuits.
                    if (m_serviceclient.SetDashboardFileName(fi.Name) == ServiceResult.Success &&
                        m_serviceclient.UploadDashboard(ms) == ServiceResult.Success)
                    {
                        ms.Close();
                        stream.Close();
                    }
                    else
                    {
                        this.Invoke(new MethodInvoker(() =>
                        {
                            // The lambda marks the progress row as info, then assigns a new error
                            // row naming the failing file to the captured itm.
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                            itm = new ListViewItem();
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                            itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, fi.Name);
                            this.lstDownloadOperations.Items.Add(itm);
                        }));

                        return false;
                    }
                }
            }
            catch (Exception e)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm = new ListViewItem();
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                    this.lstDownloadOperations.Items.Add(itm);
                }));
                
                return false;
            }
            finally
            {
                if( stream != null ) stream.Close();
                if (ms != null) ms.Close();
            }


            // Reached only after every file was sent. It marks the progress row as info and adds a
            // separate success row.
            this.Invoke(new MethodInvoker(() =>
            {
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADDASHBOARDSSUCCESS;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            return true;
        }

        /// <summary>
        /// Sends the historian configuration. It is skipped with true when the project has no
        /// historian tables. Historian.xml is loaded from the project folder and serialized again
        /// with XmlSerializer into memory before upload.
        /// </summary>
        bool DownloadHistorian()
        {
            if (App.CurrentProject.Historians.HistorianDataTables.Count == 0)
                return true;

            ListViewItem itm = null;
            MemoryStream ms = null;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADHISTORIAN;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            try
            {
                // The file is read from disk, so anything not yet saved to Historian.xml is not
                // part of what gets sent.
                HistorianConfiguration hist = HistorianConfiguration.Load(App.CurrentProject.Path + "\\Historian.xml");

                ms = new MemoryStream();
                System.Xml.Serialization.XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(
                    hist.GetType());

                xs.Serialize(ms, hist);
                // Rewinds after serialization so the service reads the XML from its first byte.
                ms.Position = 0;

                if (m_serviceclient.UploadHistorian(ms) == ServiceResult.Success)
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                        itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADHISTORIANSUCCESS;
                    }));
                    return true;
                }
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADHISTORIANERROR;
                }));

                return false;
            }
            catch (Exception e)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                }));
                return false;
            }
            finally
            {
                if (ms != null) ms.Close();
            }
        }


        /// <summary>
        /// Sends the data logger trends after pointing their item IDs at the new OPC namespace. It
        /// is skipped with true when there are no trends.
        /// </summary>
        bool DownloadTrends()
        {
            if (App.CurrentProject.DataLogger.Trends.Count == 0)
                return true;

            ListViewItem itm = null;
            MemoryStream ms = null;

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADTRENDS;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            try
            {
                // Saving and reloading gives a separate object gl, so the ItemID rewrites below
                // change only what is uploaded, not the project's own data logger.
                SelriVo.DataLogger.TrendsNamespace.Save(App.CurrentProject.Path + "\\Datalogger.xml",
                    App.CurrentProject.DataLogger);
                SelriVo.DataLogger.TrendsNamespace gl = 
                    SelriVo.DataLogger.TrendsNamespace.Load(App.CurrentProject.Path + "\\Datalogger.xml");

                // For each column and each telemetry HMI whose "Name:" appears in the ItemID, the
                // text after it is lowercased and matched by substring against m_namespace items.
                // Example: HMI "Line1" with ItemID "Line1:Motor.Speed" gives the key
                // "motor.speed", and an item "CH2:Motor.Speed" matches, so the ItemID becomes
                // "CH2:Motor.Speed".
                foreach (Trend trend in gl.Trends)
                {
                    foreach (TrendColumnBase dif in trend.Columns)
                    {
                        foreach (HMI hmi in App.CurrentProject.HMIs)
                        {
                            // Reset for each HMI. After a match, the break below stops searching
                            // further HMIs for this column, and the first namespace item that
                            // contains the key wins.
                            bool found = false;

                            if (hmi.UseTele)
                            {
                                string str = hmi.Name + ":";
                                if (dif.ItemID.Contains(str))
                                {
                                    int t = dif.ItemID.IndexOf(str) + str.Length;
                                    string itemName = dif.ItemID.Substring(t, dif.ItemID.Length - t).ToLower();
                                    foreach (OPCNetElement element in m_namespace.Items)
                                    {
                                        if (element.ItemID.ToLower().Contains(itemName))
                                        {
                                            dif.ItemID = element.ItemID;
                                            found = true;
                                            break;
                                        }
                                    }
                                    if (found) break;
                                }
                            }
                        }
                    }
                }

                ms = new MemoryStream();

                System.Xml.Serialization.XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(
                    gl.GetType());
                // Serializes the rewritten namespace object, not the file on disk, then rewinds
                // the stream for the upload.
                xs.Serialize(ms, gl);
                ms.Position = 0;

                if (m_serviceclient.UploadTrends(ms) == ServiceResult.Success)
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                        itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADTRENDSSUCCESS;
                    }));
                    return true;
                }
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADTRENDSERROR;
                }));
                return false;
            }
            catch (Exception exr)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, exr.Message);
                }));
                return false;
            }
            finally
            {
                if (ms != null) ms.Close();
            }
        }


        /// <summary>
        /// Sends the phone XAML pages and their images, only when the project's
        /// DownloadWindowsPhone flag is set. The XAML files are sent first, each as a name call
        /// followed by a content call, and then the images are gathered and sent in the same way.
        /// </summary>
        bool DownloadWindowsPhone()
        {
            if (!SelriVo.Designer.EditorHelper.CurrentProject.OPCConfiguration.DownloadWindowsPhone)
                return true;

            FileStream stream = null;
            MemoryStream ms = null;
            ListViewItem itm = null;

            var dirInfoCloud = new DirectoryInfo(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\CloudXaml");
            // As in DownloadDashboards, GetFiles runs before the try, so a missing CloudXaml
            // folder throws to Download's handler.
            FileInfo[] filesCloud = dirInfoCloud.GetFiles("*.xaml");

            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                // The count shown is one less than the number of .xaml files found, matching the
                // single name excluded in the loop below.
                itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_DOWNLOADXAML, filesCloud.Length - 1);
                this.lstDownloadOperations.Items.Add(itm);
            }));

            try
            {
                foreach (FileInfo fi in filesCloud)
                {
                    // "app.xaml" is never uploaded; the name is compared in lower case, so
                    // "App.xaml" is skipped as well.
                    if (fi.Name.ToLower() != "app.xaml")
                    {
                        if (ms != null) ms.Close();
                        if (stream != null) stream.Close();

                        stream = new FileStream(fi.FullName, FileMode.Open);

                        byte[] buffer = new byte[stream.Length];

                        stream.Read(buffer, 0, (int)stream.Length);

                        ms = new MemoryStream();
                        ms.Write(buffer, 0, (int)stream.Length);
                        ms.Flush();
                        ms.Position = 0;

                        if (m_serviceclient.WPSetXamlFileName(fi.Name) == ServiceResult.Success &&
                           m_serviceclient.WPUploadXamlFile(ms) == ServiceResult.Success)
                        {
                            ms.Close();
                            stream.Close();
                        }
                        else
                        {
                            this.Invoke(new MethodInvoker(() =>
                            {
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                itm = new ListViewItem();
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, fi.Name);
                                this.lstDownloadOperations.Items.Add(itm);
                            }));

                            return false;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm = new ListViewItem();
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                    this.lstDownloadOperations.Items.Add(itm);
                }));

                return false;
            }
            finally
            {
                if (stream != null) stream.Close();
                if (ms != null) ms.Close();
            }


            this.Invoke(new MethodInvoker(() =>
            {
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADXAMLSUCCESS;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            // Phase two starts here, outside any try, so a file error while clearing or copying
            // images throws to Download's handler.
            DirectoryInfo dirInfo = new DirectoryInfo(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\Images\\");
            DirectoryInfo diro = new DirectoryInfo(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\CloudXaml\\Images\\");

            if( !diro.Exists )
            {
                diro.Create();
            }
            // Empties the target folder first, so only images copied on this run get uploaded.
            foreach (FileInfo fi in diro.GetFiles())
            {
                fi.Delete();
            }
            foreach (var file in dirInfo.GetFiles())
            {
                if (file.Extension.ToLower() == ".png" ||
                    file.Extension.ToLower() == ".jpg" ||
                    file.Extension.ToLower() == ".bmp" ||
                    file.Extension.ToLower() == ".gif")
                {
                    // The path given to diro ends in a separator, which this concatenation depends
                    // on; true overwrites any file of the same name.
                    file.CopyTo(diro.FullName + file.Name, true);
                }
            }

            FileInfo[] filesIma = diro.GetFiles();
            this.Invoke(new MethodInvoker(() =>
            {
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                // The count is every file now in the folder, which after the clean-up is just the
                // copied images.
                itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_DOWNLOADRESOURCES, filesIma.Length);
                this.lstDownloadOperations.Items.Add(itm);
            }));

            stream = null;
            ms = null;
            try
            {
                foreach (FileInfo fi in filesIma)
                {
                    var ctrl = fi.Extension.ToLower();
                    if (ctrl == ".bmp" || ctrl == ".jpg" || ctrl == ".png" || ctrl == ".gif")
                    {
                        if (ms != null) ms.Close();
                        if (stream != null) stream.Close();

                        stream = new FileStream(fi.FullName, FileMode.Open);

                        byte[] buffer = new byte[stream.Length];

                        stream.Read(buffer, 0, (int)stream.Length);

                        ms = new MemoryStream();
                        ms.Write(buffer, 0, (int)stream.Length);
                        ms.Flush();
                        ms.Position = 0;

                        if (m_serviceclient.WPSetResourceFileName(fi.Name) == ServiceResult.Success &&
                           m_serviceclient.WPUploadResourceFile(ms) == ServiceResult.Success)
                        {
                            ms.Close();
                            stream.Close();
                        }
                        else
                        {
                            this.Invoke(new MethodInvoker(() =>
                            {
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                itm = new ListViewItem();
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, fi.Name);
                                this.lstDownloadOperations.Items.Add(itm);
                            }));

                            return false;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                    itm = new ListViewItem();
                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, e.Message);
                    this.lstDownloadOperations.Items.Add(itm);
                }));

                return false;
            }
            finally
            {
                if (stream != null) stream.Close();
                if (ms != null) ms.Close();
            }


            this.Invoke(new MethodInvoker(() =>
            {
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                itm = new ListViewItem();
                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                itm.Text = ResStrings.STRING_EXPORTWEB_DOWNLOADRESOURCESSUCCESS;
                this.lstDownloadOperations.Items.Add(itm);
            }));

            return true;
        }

        /// <summary>
        /// Writes the export to the server. It sets the slot, disconnects clients, saves and syncs
        /// the designer project, and rewrites the cloud XAML and .cs files for the slot. It then
        /// uploads the OPC namespace, thumbnail, alarms, users and the optional extras, and reloads
        /// the plant. It returns true only when the final reload succeeds.
        /// </summary>
        bool Download()
        {
            ListViewItem itm = null;
            
            var slot = m_slot;
            // The slot is sent with the project's plant name and description in place of the ones
            // the server listed.
            slot.Name = App.CurrentProject.WPFProject.OPCConfiguration.PlantName;
            slot.Description = App.CurrentProject.WPFProject.OPCConfiguration.PlantDescription;

            if (m_serviceclient.SetPlantSlot(slot) == ServiceResult.Success)
            {
                // Clients are disconnected before anything is replaced on the server; if that
                // fails, the method skips to the final return false.
                if (DisconnectClients())
                {
                    if (SelriVo.Designer.EditorHelper.CurrentProject != null)
                    {
                        SelriVo.Designer.EditorHelper.CurrentProject.Save();
                    }

                    if (SelriVo.Designer.EditorHelper.CurrentProject != null && SelriVo.Designer.EditorHelper.CurrentSLProject != null)
                    {
                        SelriVo.Designer.EditorHelper.CurrentSLProject.Save(SelriVo.Designer.EditorHelper.CurrentProject);
                    }

                    // A failed sync returns false without adding a row; Upload then adds its
                    // generic failure row.
                    if (SelriVo.Designer.EditorHelper.SyncroSLProject())
                    {
                        SelriVo.Designer.EditorHelper.SaveSLProject();

                        var dirInfo = new DirectoryInfo(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\CloudXaml");
                        FileInfo[] files = dirInfo.GetFiles("*.xaml");

                        // Each XAML file is read completely, has its HMI references rewritten, and
                        // is written back inside the HMI loop. The file is therefore rewritten
                        // once per HMI with all replacements made so far. With no HMIs, a file is
                        // left untouched.
                        foreach (FileInfo f in files)
                        {
                            StreamReader reader = new StreamReader(f.FullName);
                            var input = reader.ReadToEnd();
                            reader.Close();

                            foreach (HMI hmi in App.CurrentProject.HMIs)
                            {
                                if (hmi.UseTele)
                                {
                                    bool canChange = false;

                                    // canChange becomes true only for an OPC_DATABASETELE HMI when
                                    // at least one PLC uses a different channel from the HMI. For
                                    // every other type it stays false.
                                    if (hmi.ExportType == HMI.ExportTypes.OPC_DATABASETELE)
                                    {
                                        foreach (PLC plc in App.CurrentProject.PLCs)
                                        {
                                            if (plc.ScadaChannel != hmi.OPCNetChannel)
                                            {
                                                canChange = true;
                                                break;
                                            }
                                        }
                                    }
                                    // This branch replaces the whole "HMIName:" prefix with the
                                    // name of the HMI's slot channel. For example, HMI "Line1" on
                                    // channel 2 whose slot name is "CH2" turns "Line1:" into
                                    // "CH2:".
                                    if (hmi.ExportType == HMI.ExportTypes.THIRD_PART || !canChange)
                                    {
                                        // A channel index beyond the slot's channel list reports
                                        // NOCHANNELS and stops the export. Files already rewritten
                                        // for earlier HMIs stay changed on disk.
                                        if (hmi.OPCNetChannel < slot.Channels.Length)
                                        {
                                            input = input.Replace(hmi.Name + ":", slot.Channels[hmi.OPCNetChannel] + ":");
                                        }
                                        else
                                        {
                                            this.Invoke(new MethodInvoker(() =>
                                            {
                                                itm = new ListViewItem();
                                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                                itm.Text = ResStrings.STRING_EXPORTWEB_NOCHANNELS;
                                                this.lstDownloadOperations.Items.Add(itm);
                                            }));
                                            return false;
                                        }
                                    }
                                    else if (hmi.ExportType == HMI.ExportTypes.OPC_DATABASETELE)
                                    {
                                        // With PLCs spread over several channels, each PLC's
                                        // references are redirected to that PLC's own channel. The
                                        // PLC code is written as two uppercase hex digits, so code
                                        // 10 gives "PLC_0AH" and "Line1:PLC_0AH" becomes
                                        // "CH2:PLC_0AH".
                                        foreach (PLC plc in App.CurrentProject.PLCs)
                                        {
                                            if (plc.ScadaChannel < slot.Channels.Length)
                                            {
                                                string okey = slot.Channels[plc.ScadaChannel];
                                                string plcidtext = string.Format("PLC_{0:X2}H", plc.Code);
                                                input = input.Replace(hmi.Name + ":" + plcidtext, okey + ":" + plcidtext);
                                            }
                                            else
                                            {
                                                this.Invoke(new MethodInvoker(() =>
                                                {
                                                    itm = new ListViewItem();
                                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                                    itm.Text = ResStrings.STRING_EXPORTWEB_NOCHANNELS;
                                                    this.lstDownloadOperations.Items.Add(itm);
                                                }));
                                                return false;
                                            }
                                        }
                                    }
                                }

                                // Replaces the fixed code namespace prefix and the component path
                                // segment with ones built from slot.PlantID, so the pages refer to
                                // the plant's own names.
                                input = input.Replace("SelriVo.Scada.", "SelriVo." + slot.PlantID + ".");
                                input = input.Replace("/SelriVo;component", "/" + slot.PlantID + ";component");

                                StreamWriter writer = new StreamWriter(f.FullName);
                                writer.Write(input);
                                writer.Flush();
                                writer.Close();
                            }
                        }

                        // The .cs files in the same folder get the namespace rewrite only, without
                        // the trailing dot used for XAML.
                        FileInfo[] files1 = dirInfo.GetFiles("*.cs");

                        foreach (FileInfo fs in files1)
                        {
                            StreamReader reader = new StreamReader(fs.FullName);
                            var input = reader.ReadToEnd();
                            reader.Close();

                            input = input.Replace("SelriVo.Scada", "SelriVo." + slot.PlantID);

                            StreamWriter writer = new StreamWriter(fs.FullName);
                            writer.Write(input);
                            writer.Flush();
                            writer.Close();
                        }

                        this.Invoke(new MethodInvoker(() =>
                        {
                            itm = new ListViewItem();
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                            itm.Text = ResStrings.STRING_EXPORTWEB_COMPILING;
                            this.lstDownloadOperations.Items.Add(itm);
                        }));

                        this.Invoke(new MethodInvoker(() =>
                        {
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                            itm.Text = ResStrings.STRING_EXPORTWEB_COMPILING_SUCCESS;
                        }));
                    }
                    else
                    {
                        return false;
                    }

                    // Any exception in the uploads below ends in the bare catch at the bottom,
                    // which returns false with no row of its own.
                    try
                    {
                        MemoryStream ms = null;
                        FileStream stream = null;
                        byte[] buffer;

                        OPCNetNamespace newnamespace = new OPCNetNamespace();
                        // Stored before it is filled, so DownloadTrends, called further down, sees
                        // this namespace.
                        this.m_namespace = newnamespace;

                        this.Invoke(new MethodInvoker(() =>
                        {
                            itm = new ListViewItem();
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                            this.lstDownloadOperations.Items.Add(itm);

                            // ConvertToNetOPC touches project objects, so it runs inside Invoke on
                            // the UI thread. The row's text names each telemetry HMI as it is
                            // converted.
                            foreach (HMI hmi in App.CurrentProject.HMIs)
                            {
                                if (hmi.UseTele)
                                {
                                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_WRITINGOPC, hmi.Name);
                                    // Each telemetry HMI adds its items under the name of its own
                                    // slot channel and also receives the full channel list.
                                    hmi.ConvertToNetOPC(this.m_slot.Channels[hmi.OPCNetChannel], ref newnamespace,
                                        slot.Channels);
                                }
                            }
                        }));

                        try
                        {
                            ms = new MemoryStream();
                            // The namespace is saved into memory and rewound, then sent with
                            // UploadOPC; a non-success result stops the export.
                            OPCNetNamespace.Save(ms, newnamespace);
                            ms.Position = 0;
                            var rs = m_serviceclient.UploadOPC(ms);
                            if (rs == ServiceResult.Success)
                            {
                                this.Invoke(new MethodInvoker(() =>
                                {
                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                    itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGOPC_SUCCESS;
                                }));
                            }
                            else
                            {
                                this.Invoke(new MethodInvoker(() =>
                                {
                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                    itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGOPC_FAILED;
                                }));
                                return false;
                            }
                        }
                        catch (Exception i)
                        {
                            this.Invoke(new MethodInvoker(() =>
                            {
                                itm = new ListViewItem();
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_ERROR, i.Message);
                                this.lstDownloadOperations.Items.Add(itm);
                            }));
                            return false;
                        }
                        finally
                        {
                            if (ms != null) ms.Close();
                        }

                        this.Invoke(new MethodInvoker(() =>
                        {
                            itm = new ListViewItem();
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                            itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGPLANT;
                            this.lstDownloadOperations.Items.Add(itm);
                        }));

                        this.Invoke(new MethodInvoker(() =>
                        {
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                            itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGPLANT_SUCCESS;
                        }));

                        ms.Close();

                        // The thumbnail is optional and is sent only when
                        // Supervision\Thumbnail.png exists in the project folder.
                        FileInfo fi = new FileInfo(App.CurrentProject.Path + "\\Supervision\\Thumbnail.png");
                        if (fi.Exists)
                        {
                            stream = new FileStream(fi.FullName, FileMode.Open);

                            buffer = new byte[stream.Length];
                            stream.Read(buffer, 0, (int)stream.Length);

                            ms = new MemoryStream();
                            ms.Write(buffer, 0, (int)stream.Length);
                            ms.Flush();
                            ms.Position = 0;

                            m_serviceclient.UploadIcon(ms);

                            ms.Close();
                            stream.Close();
                        }

                        this.Invoke(new MethodInvoker(() =>
                        {
                            itm = new ListViewItem();
                            itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                            itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGALARMS;
                            this.lstDownloadOperations.Items.Add(itm);
                        }));

                        // Tags are rewritten on the object returned by Clone, and the rewritten
                        // configuration is what gets saved and uploaded below.
                        Scada.Server.Alarms.AlarmDispatcher ald =
                            App.CurrentProject.WPFProject.AlarmConfiguration.Clone() as
                            Scada.Server.Alarms.AlarmDispatcher;

                        // Applies the same channel rules as the XAML rewrite to each alarm Tag. In
                        // the per-PLC branch, PLCs whose channel is beyond slot.Channels are
                        // passed over with no error row.
                        foreach (Scada.Server.Alarms.Alarm alarm in ald.Alarms)
                        {
                            foreach (HMI hmi in App.CurrentProject.HMIs)
                            {
                                if (hmi.UseTele)
                                {
                                    bool canChange = false;

                                    if (hmi.ExportType == HMI.ExportTypes.OPC_DATABASETELE)
                                    {
                                        foreach (PLC plc in App.CurrentProject.PLCs)
                                        {
                                            if (plc.ScadaChannel != hmi.OPCNetChannel)
                                            {
                                                canChange = true;
                                                break;
                                            }
                                        }
                                    }
                                    if (hmi.ExportType == HMI.ExportTypes.THIRD_PART || !canChange)
                                    {
                                        alarm.Tag = alarm.Tag.Replace(hmi.Name + ":", slot.Channels[hmi.OPCNetChannel] + ":");
                                    }
                                    else if (hmi.ExportType == HMI.ExportTypes.OPC_DATABASETELE)
                                    {
                                        foreach (PLC plc in App.CurrentProject.PLCs)
                                        {
                                            if (plc.ScadaChannel < slot.Channels.Length)
                                            {
                                                string okey = slot.Channels[plc.ScadaChannel];
                                                string plcidtext = string.Format("PLC_{0:X2}H", plc.Code);
                                                alarm.Tag = alarm.Tag.Replace(hmi.Name + ":" + plcidtext, okey + ":" + plcidtext);
                                            }
                                        }
                                    }
                                }
                            }
                        }

                        // The rewritten alarms go to CloudAlarms.xml in the project path, which is
                        // then read back into memory for the upload.
                        Scada.Server.Alarms.AlarmDispatcher.Save(App.CurrentProject.WPFProject.ProjectPath + "\\CloudAlarms.xml", ald);
                        stream = new FileStream(App.CurrentProject.WPFProject.ProjectPath + "\\CloudAlarms.xml", FileMode.Open);

                        buffer = new byte[stream.Length];
                        stream.Read(buffer, 0, (int)stream.Length);

                        ms = new MemoryStream();
                        ms.Write(buffer, 0, (int)stream.Length);
                        ms.Flush();
                        ms.Position = 0;
                        stream.Close();

                        // Users are uploaded only after the alarms succeed. A failed alarm upload
                        // shows an error row, but the export still goes on to the trends step.
                        if (m_serviceclient.UploadAlarms(ms) == ServiceResult.Success)
                        {
                            this.Invoke(new MethodInvoker(() =>
                            {
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGALARMS_SUCCESS;
                            }));
                            ms.Close();

                            // Each user gets its own row. UnknownUser and Duplicated give
                            // warnings, any other non-success gives an error, and none of these
                            // stops the export.
                            foreach (User file in App.CurrentProject.WPFProject.UserConfiguration.Users)
                            {
                                this.Invoke(new MethodInvoker(() =>
                                {
                                    itm = new ListViewItem();
                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ANIM_SAVING;
                                    itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_WRITINGUSER, file.Name);
                                    this.lstDownloadOperations.Items.Add(itm);
                                }));
                                var efile = new PLCSketch.ConfigurationService.UserDescriptor();
                                efile.Name = file.Name;
                                efile.Password = file.Password;
                                efile.UserName = file.UserName;
                                // The category is cast by its numeric value, so the two enums must
                                // keep the same numbering.
                                efile.Level = (UserSecurityCategories)file.Category;
                                efile.ForceExpired = file.ForceExpired;
                                efile.ExpiredDays = file.ExpiredDays;
                                efile.ClientTimeout = file.ClientTimeout;
                                efile.CanExpired = file.CanExpired;
                                var result = m_serviceclient.UploadUser(efile);
                                if (result == ServiceResult.Success)
                                {
                                    this.Invoke(new MethodInvoker(() =>
                                    {
                                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                        itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_WRITINGUSER_SUCCESS, file.Name);
                                    }));
                                }
                                else if (result == ServiceResult.UnknownUser)
                                {
                                    this.Invoke(new MethodInvoker(() =>
                                    {
                                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_WARNING;
                                        itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_WRITINGUSER_NOTSECURE, file.Name);
                                    }));
                                }
                                else if (result == ServiceResult.Duplicated)
                                {
                                    this.Invoke(new MethodInvoker(() =>
                                    {
                                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_WARNING;
                                        itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_WRITINGUSER_DUPLICATED, file.Name);
                                    }));
                                }
                                else
                                {
                                    this.Invoke(new MethodInvoker(() =>
                                    {
                                        itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                        itm.Text = string.Format(ResStrings.STRING_EXPORTWEB_WRITINGUSER_FAILED, file.Name);
                                    }));
                                }
                            }
                        }
                        else
                        {
                            this.Invoke(new MethodInvoker(() =>
                            {
                                itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                itm.Text = ResStrings.STRING_EXPORTWEB_WRITINGALARMS_FAILED;
                            }));
                        }
                        // The optional steps run in this order, and && stops at the first one that
                        // returns false, so later steps are not attempted. Each step returns true
                        // when it has nothing to send.
                        if (DownloadTrends() && DownloadHistorian() && DownloadDashboards() && DownloadScripts() && DownloadPlantConfiguration() && DownloadWindowsPhone())
                        {
                            // The plant is reloaded only after every step above returned true; its
                            // result is the method's result.
                            if (m_serviceclient.ReloadPlant() == ServiceResult.Success)
                            {
                                this.Invoke(new MethodInvoker(() =>
                                {
                                    itm = new ListViewItem();
                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_INFO;
                                    itm.Text = ResStrings.STRING_EXPORTWEB_RELOADPLANT;
                                    this.lstDownloadOperations.Items.Add(itm);
                                }));
                                return true;
                            }
                            else
                            {
                                this.Invoke(new MethodInvoker(() =>
                                {
                                    itm = new ListViewItem();
                                    itm.ImageIndex = itm.StateImageIndex = (int)Icons.ICO_ERROR;
                                    itm.Text = ResStrings.STRING_EXPORTWEB_CANNOTRELOADPLANT;
                                    this.lstDownloadOperations.Items.Add(itm);
                                }));
                                return false;
                            }
                        }
                    }
                    catch
                    {
                        return false;
                    }
                }
            }

            // Reached when SetPlantSlot or DisconnectClients fails, or when one of the chained
            // steps returns false.
            return false;

        }



        /// <summary>
        /// Setting DialogResult closes the modal dialog; an Upload already running on the worker
        /// thread is not stopped by this.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The four iml images are keyed in the order the Icons enum indexes them,
        /// and lstDownloadOperations uses iml as its small image list, so reordering either changes
        /// the icons the rows show.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIExportWeb));
            this.iml = new System.Windows.Forms.ImageList(this.components);
            this.lstDownloadOperations = new System.Windows.Forms.ListView();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnUpload = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.label1 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.txtIP = new System.Windows.Forms.Label();
            this.panBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // iml
            // 
            this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
            this.iml.TransparentColor = System.Drawing.Color.Purple;
            this.iml.Images.SetKeyName(0, "refresh.png");
            this.iml.Images.SetKeyName(1, "check2.png");
            this.iml.Images.SetKeyName(2, "error.png");
            this.iml.Images.SetKeyName(3, "warning.png");
            // 
            // lstDownloadOperations
            // 
            this.lstDownloadOperations.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader4});
            this.lstDownloadOperations.FullRowSelect = true;
            this.lstDownloadOperations.GridLines = true;
            this.lstDownloadOperations.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstDownloadOperations.HideSelection = false;
            resources.ApplyResources(this.lstDownloadOperations, "lstDownloadOperations");
            this.lstDownloadOperations.MultiSelect = false;
            this.lstDownloadOperations.Name = "lstDownloadOperations";
            this.lstDownloadOperations.SmallImageList = this.iml;
            this.lstDownloadOperations.UseCompatibleStateImageBehavior = false;
            this.lstDownloadOperations.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnUpload);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // btnUpload
            // 
            resources.ApplyResources(this.btnUpload, "btnUpload");
            this.btnUpload.BackColor = System.Drawing.SystemColors.Control;
            this.btnUpload.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnUpload.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnUpload.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnUpload.Caption = "Esporta";
            this.btnUpload.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnUpload.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnUpload.ForeColor = System.Drawing.Color.White;
            this.btnUpload.Image = global::PLCSketch.Properties.Resources.check2;
            this.btnUpload.Name = "btnUpload";
            this.btnUpload.Radius = 8;
            this.btnUpload.TrasparentColor = System.Drawing.Color.Purple;
            this.btnUpload.Click += new System.EventHandler(this.btnUpload_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Esci";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // pictureBox1
            // 
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // txtIP
            // 
            this.txtIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.txtIP, "txtIP");
            this.txtIP.Name = "txtIP";
            // 
            // UIExportWeb
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(250)))), ((int)(((byte)(250)))), ((int)(((byte)(250)))));
            this.ControlBox = false;
            this.Controls.Add(this.txtIP);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstDownloadOperations);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIExportWeb";
            this.panBottom.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
