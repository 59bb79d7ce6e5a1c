/*
 * A dialog for editing a historian task's description and its read string, which holds five
 * comma-separated fields: channel, protocol, node, address and length. The constructor splits the
 * task's TaskRead string into these fields and fills the controls from them. It then runs the
 * protocol handler, which switches between decimal Modbus input with a register type and hex
 * Selrivo input without one. On OK, the fields are joined back into a string in the same order and
 * written into the same task object.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using SelriVo;
using SelriVo.Runtime;
using SelriVo.Historian;
using RalroVio;

using System.Drawing;
using System.Xml.Serialization;

using SelriVo.IO.Drivers;

#endregion

namespace PLCSketch.UI
{
    public class UITaskProperties : Form
    {
        HistorianDataTable m_dt;
        List<ChannelConfiguration> m_channels;
        /// <summary>
        /// The caller's own task object; btnOk_Click writes Description and TaskRead into it, so
        /// the caller sees the edits once the dialog returns OK.
        /// </summary>
        public HistorianTask Task = null;

        private System.ComponentModel.IContainer components = null;
        private Button btnOk;
        private Button btnCancel;
        private ImageList iml;
        private ImageList imlChannels;
        private Label label5;
        private RalroVio.Controls.SelectBox cmbProtocol;
        private Label label1;
        private RalroVio.Controls.SelectBox cmbChannel;
        private Label label12;
        internal RalroVio.Controls.ExTextBox txtAddress;
        private Label label2;
        internal RalroVio.Controls.ExTextBox txtLen;
        private Label lblRegisterType;
        private RalroVio.Controls.SelectBox cmbRegisterType;
        private Label label3;
        internal RalroVio.Controls.ExTextBox txtNode;
        internal RalroVio.Controls.ExTextBox txtDescription;
        private Label label6;

        //------------------------------------------------------------------------------------------
        //  Costruttore

        public UITaskProperties(HistorianTask task, List<ChannelConfiguration> channels)
        {
            InitializeComponent();

            Task = task;
            // A read string such as "COM1,MODBUS_RTU,1,400010,10" splits into five fields; any
            // other field count leaves the defaults set below.
            string[] ss = task.TaskRead.Split(',');

            foreach (ChannelConfiguration ch in channels)
            {
                // The channel name serves as both key and display text, so the stored first field
                // must match a channel name to be selected.
                cmbChannel.AddItem(ch.Name, ch.Name);
            }

            cmbProtocol.AddItem("MODBUS_RTU", "Modbus RTU");
            cmbProtocol.AddItem("MODBUS_TCP", "Modbus TCP");
            cmbProtocol.AddItem("SELRIVO_OVERIP", "Selrivo TCP");
            cmbProtocol.AddItem("SELRIVO_SERIAL", "Selrivo RTU");
            cmbProtocol.SelectIndexChanged += CmbProtocol_SelectIndexChanged;
            txtDescription.Text = task.Description;

            cmbRegisterType.AddItem("IR", "Input Registers (0x4)");
            cmbRegisterType.AddItem("HR", "Holding Registers (0x3)");

            // These defaults are used when the read string does not have five fields, and are
            // overwritten when it does.
            txtLen.MaxLength = 3;
            txtLen.Text = "10";
            txtAddress.Text = "1";
            txtNode.Text = "1";

            if (ss.Length == 5)
            {
                cmbChannel.SelectedItem = ss[0];
                cmbProtocol.SelectedItem = ss[1];
                if (ss[1].Contains("MODBUS"))
                {
                    txtNode.Text = ss[2];

                    int reg = int.Parse(ss[3]);
                    // Modbus registers are stored with a type offset: 400010 selects Holding
                    // Registers with address 10, and 300010 selects Input Registers with address
                    // 10.
                    if (reg >= 400001 && reg <= 465535)
                    {
                        cmbRegisterType.SelectedItem = "HR";
                        txtAddress.Text = (reg - 400000).ToString();
                    }
                    else
                    {
                        if (reg >= 300001 && reg <= 365535)
                        {
                            cmbRegisterType.SelectedItem = "IR";
                            txtAddress.Text = (reg - 300000).ToString();
                        }
                        else
                        {
                            // A stored value outside both offset ranges resets the address to 1;
                            // the register type stays on the first entry, which AddItem selected.
                            txtAddress.Text = "1";
                        }
                    }
                }
                else
                {
                    cmbRegisterType.Visible = false;
                    lblRegisterType.Visible = false;

                    txtNode.Text = ss[2];

                    // Selrivo addresses are stored with a "0x" prefix, which is removed for
                    // editing: "0x1A00" is shown as "1A00".
                    if (ss[3].Substring(0, 2).ToLower() == "0x")
                        txtAddress.Text = ss[3].Substring(2, ss[3].Length - 2);
                    else
                        txtAddress.Text = ss[3];
                }

                txtLen.Text = ss[4];
            }

            // When nothing is selected after loading, the first entry is used, so later casts of
            // SelectedItem to string have a value.
            if (cmbChannel.SelectedItem == null) cmbChannel.SelectedIndex = 0;

            if (cmbProtocol.SelectedItem == null) cmbProtocol.SelectedIndex = 0;

            // Called directly so the visibility, lengths and filters match the loaded protocol;
            // the handler ignores both arguments, so nulls are acceptable.
            CmbProtocol_SelectIndexChanged(null, null);
        }

        //------------------------------------------------------------------------------------------
        //  CmbProtocol_SelectIndexChanged

        void CmbProtocol_SelectIndexChanged(object sender, EventArgs e)
        {
            // Modbus is recognized by the substring "MODBUS" in the protocol key, the same test
            // the constructor and btnOk_Click use.
            if (((string)cmbProtocol.SelectedItem).Contains("MODBUS"))
            {
                cmbRegisterType.Visible = true;
                lblRegisterType.Visible = true;

                // Modbus node and address are decimal; five address digits fit the 1 to 65535
                // range that the stored offsets allow.
                txtAddress.MaxLength = 5;
                txtNode.MaxLength = 3;
                txtAddress.Filter = txtNode.Filter = RalroVio.Controls.ExTextBox.Filters.Numeric;
            }
            else
            {
                cmbRegisterType.Visible = false;
                lblRegisterType.Visible = false;

                // Selrivo node and address are entered as hex digits.
                txtAddress.MaxLength = 6;
                txtNode.MaxLength = 2;
                txtAddress.Filter = txtNode.Filter = RalroVio.Controls.ExTextBox.Filters.HexNumeric;
            }
        }

        //------------------------------------------------------------------------------------------
        //  btnOk_Click

        private void btnOk_Click(object sender, EventArgs e)
        {
            string protocol = (string)cmbProtocol.SelectedItem;
            int r = 0;
            int addr = 0;

            // Only Modbus addresses are parsed as integers; a Selrivo address stays as hex text
            // and is stored unchanged apart from case.
            if (protocol.Contains("MODBUS") && !int.TryParse(txtAddress.Text, out addr))
            {
                MessageBox.Show("Indirizzo non valido");
                return;
            }

            // The register type adds its offset back: HR with address 10 gives 400010. If neither
            // type is selected, r stays 0.
            if (protocol.Contains("MODBUS") && (string)cmbRegisterType.SelectedItem == "HR")
            {
                r = 400000 + addr;
            }

            if (protocol.Contains("MODBUS") && (string)cmbRegisterType.SelectedItem == "IR")
            {
                r = 300000 + addr;
            }

            Task.Description = txtDescription.Text;
            // The fields are rebuilt in the order the constructor reads them, for example
            // "COM1,SELRIVO_OVERIP,0A,0x1A00,10". Selrivo node and address are upper-cased, and
            // the address gets its "0x" prefix.
            Task.TaskRead = (string)cmbChannel.SelectedItem + "," + protocol + "," + txtNode.Text.ToUpper() + "," + (protocol.Contains("MODBUS") ? r.ToString() : "0x" + txtAddress.Text.ToUpper()) + "," + txtLen.Text;

            // Setting DialogResult closes the dialog when it is shown modally and tells the caller
            // to keep the changes.
            DialogResult = DialogResult.OK;
        }

        //------------------------------------------------------------------------------------------
        //  btnCancel_Click

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Cancel leaves Task untouched, because only btnOk_Click writes to it.
            DialogResult = DialogResult.Cancel;
        }

        private void UITaskProperties_Load(object sender, EventArgs e)
        {

        }

        //------------------------------------------------------------------------------------------
        //  Dispose

        protected override void Dispose(bool disposing)
        {
            // Disposes the container that owns both image lists.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Builds the layout and wires the OK, Cancel and Load handlers; the protocol handler is
        /// attached later, in the constructor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITaskProperties));
            this.btnOk = new System.Windows.Forms.Button();
            this.iml = new System.Windows.Forms.ImageList(this.components);
            this.imlChannels = new System.Windows.Forms.ImageList(this.components);
            this.btnCancel = new System.Windows.Forms.Button();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbProtocol = new RalroVio.Controls.SelectBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbChannel = new RalroVio.Controls.SelectBox();
            this.label12 = new System.Windows.Forms.Label();
            this.txtAddress = new RalroVio.Controls.ExTextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtLen = new RalroVio.Controls.ExTextBox();
            this.lblRegisterType = new System.Windows.Forms.Label();
            this.cmbRegisterType = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtNode = new RalroVio.Controls.ExTextBox();
            this.txtDescription = new RalroVio.Controls.ExTextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(11, 303);
            this.btnOk.Margin = new System.Windows.Forms.Padding(2);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(71, 32);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // iml
            // 
            this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
            this.iml.TransparentColor = System.Drawing.Color.Transparent;
            this.iml.Images.SetKeyName(0, "val.png");
            this.iml.Images.SetKeyName(1, "avgminmax.png");
            this.iml.Images.SetKeyName(2, "energycounter.png");
            this.iml.Images.SetKeyName(3, "task.png");
            // 
            // imlChannels
            // 
            this.imlChannels.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlChannels.ImageStream")));
            this.imlChannels.TransparentColor = System.Drawing.Color.Transparent;
            this.imlChannels.Images.SetKeyName(0, "serial.png");
            this.imlChannels.Images.SetKeyName(1, "ethernet.png");
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(100, 303);
            this.btnCancel.Margin = new System.Windows.Forms.Padding(2);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(71, 32);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Annulla";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label5
            // 
            this.label5.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label5.Location = new System.Drawing.Point(17, 95);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(152, 18);
            this.label5.TabIndex = 118;
            this.label5.Text = "Protocollo";
            // 
            // cmbProtocol
            // 
            this.cmbProtocol.BackBorderColor = System.Drawing.Color.Black;
            this.cmbProtocol.BackColor = System.Drawing.SystemColors.Window;
            this.cmbProtocol.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbProtocol.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbProtocol.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProtocol.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProtocol.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.cmbProtocol.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.cmbProtocol.DrawBorder = true;
            this.cmbProtocol.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbProtocol.Location = new System.Drawing.Point(314, 95);
            this.cmbProtocol.MaxItems = 8;
            this.cmbProtocol.Name = "cmbProtocol";
            this.cmbProtocol.Radius = 0;
            this.cmbProtocol.SelectedIndex = -1;
            this.cmbProtocol.SelectedItem = null;
            this.cmbProtocol.Size = new System.Drawing.Size(184, 24);
            this.cmbProtocol.TabIndex = 119;
            // 
            // label1
            // 
            this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label1.Location = new System.Drawing.Point(17, 55);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(152, 18);
            this.label1.TabIndex = 120;
            this.label1.Text = "Canale";
            // 
            // cmbChannel
            // 
            this.cmbChannel.BackBorderColor = System.Drawing.Color.Black;
            this.cmbChannel.BackColor = System.Drawing.SystemColors.Window;
            this.cmbChannel.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbChannel.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbChannel.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbChannel.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbChannel.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.cmbChannel.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.cmbChannel.DrawBorder = true;
            this.cmbChannel.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbChannel.Location = new System.Drawing.Point(314, 55);
            this.cmbChannel.MaxItems = 8;
            this.cmbChannel.Name = "cmbChannel";
            this.cmbChannel.Radius = 0;
            this.cmbChannel.SelectedIndex = -1;
            this.cmbChannel.SelectedItem = null;
            this.cmbChannel.Size = new System.Drawing.Size(184, 24);
            this.cmbChannel.TabIndex = 121;
            // 
            // label12
            // 
            this.label12.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label12.Location = new System.Drawing.Point(17, 224);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(170, 18);
            this.label12.TabIndex = 123;
            this.label12.Text = "Indirizzo/Registro";
            // 
            // txtAddress
            // 
            this.txtAddress.AcceptsTab = true;
            this.txtAddress.BackColor = System.Drawing.SystemColors.Window;
            this.txtAddress.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtAddress.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtAddress.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtAddress.Location = new System.Drawing.Point(389, 226);
            this.txtAddress.Name = "txtAddress";
            this.txtAddress.Size = new System.Drawing.Size(109, 20);
            this.txtAddress.TabIndex = 122;
            this.txtAddress.TabStop = false;
            this.txtAddress.Value = "";
            this.txtAddress.WordWrap = false;
            // 
            // label2
            // 
            this.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label2.Location = new System.Drawing.Point(17, 267);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(170, 18);
            this.label2.TabIndex = 125;
            this.label2.Text = "Lunghezza dati";
            // 
            // txtLen
            // 
            this.txtLen.AcceptsTab = true;
            this.txtLen.BackColor = System.Drawing.SystemColors.Window;
            this.txtLen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtLen.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtLen.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtLen.Location = new System.Drawing.Point(389, 267);
            this.txtLen.Name = "txtLen";
            this.txtLen.Size = new System.Drawing.Size(109, 20);
            this.txtLen.TabIndex = 124;
            this.txtLen.TabStop = false;
            this.txtLen.Value = "";
            this.txtLen.WordWrap = false;
            // 
            // lblRegisterType
            // 
            this.lblRegisterType.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.lblRegisterType.Location = new System.Drawing.Point(17, 136);
            this.lblRegisterType.Name = "lblRegisterType";
            this.lblRegisterType.Size = new System.Drawing.Size(152, 18);
            this.lblRegisterType.TabIndex = 126;
            this.lblRegisterType.Text = "Tipo di registro";
            // 
            // cmbRegisterType
            // 
            this.cmbRegisterType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbRegisterType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbRegisterType.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
            this.cmbRegisterType.BackStartColor = System.Drawing.SystemColors.ControlLight;
            this.cmbRegisterType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbRegisterType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbRegisterType.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
            this.cmbRegisterType.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
            this.cmbRegisterType.DrawBorder = true;
            this.cmbRegisterType.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbRegisterType.Location = new System.Drawing.Point(314, 136);
            this.cmbRegisterType.MaxItems = 8;
            this.cmbRegisterType.Name = "cmbRegisterType";
            this.cmbRegisterType.Radius = 0;
            this.cmbRegisterType.SelectedIndex = -1;
            this.cmbRegisterType.SelectedItem = null;
            this.cmbRegisterType.Size = new System.Drawing.Size(184, 24);
            this.cmbRegisterType.TabIndex = 127;
            // 
            // label3
            // 
            this.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label3.Location = new System.Drawing.Point(17, 182);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(170, 18);
            this.label3.TabIndex = 129;
            this.label3.Text = "Nodo/Slave";
            // 
            // txtNode
            // 
            this.txtNode.AcceptsTab = true;
            this.txtNode.BackColor = System.Drawing.SystemColors.Window;
            this.txtNode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtNode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtNode.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtNode.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtNode.Location = new System.Drawing.Point(389, 184);
            this.txtNode.Name = "txtNode";
            this.txtNode.Size = new System.Drawing.Size(109, 20);
            this.txtNode.TabIndex = 128;
            this.txtNode.TabStop = false;
            this.txtNode.Value = "";
            this.txtNode.WordWrap = false;
            // 
            // txtDescription
            // 
            this.txtDescription.AcceptsTab = true;
            this.txtDescription.BackColor = System.Drawing.SystemColors.Window;
            this.txtDescription.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDescription.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtDescription.Location = new System.Drawing.Point(190, 17);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(308, 20);
            this.txtDescription.TabIndex = 130;
            this.txtDescription.TabStop = false;
            this.txtDescription.Value = "";
            this.txtDescription.WordWrap = false;
            // 
            // label6
            // 
            this.label6.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.label6.Location = new System.Drawing.Point(17, 19);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(152, 18);
            this.label6.TabIndex = 132;
            this.label6.Text = "Descrizione";
            // 
            // UITaskProperties
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(515, 346);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtNode);
            this.Controls.Add(this.lblRegisterType);
            this.Controls.Add(this.cmbRegisterType);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtLen);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.txtAddress);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cmbChannel);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbProtocol);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UITaskProperties";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Task";
            this.Load += new System.EventHandler(this.UITaskProperties_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
