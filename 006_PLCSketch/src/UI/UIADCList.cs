/*
 * Shows the ADC channels of a given PLC in a five-column list view and lets the user edit one of
 * them. The constructor loads engineering units first, builds the window, then adds one row per
 * ADC and stores the ADC object in each row's Tag. Selecting a row enables Modify; Modify or a
 * double-click opens the UIADC editor for the tagged ADC. After the editor closes, the row's last
 * three cells are refreshed and the project variable at the same address is brought in line with
 * the ADC.
 */
#region Using directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;

using RalroVio.Controls;

#endregion

namespace PLCSketch.UI
{
	/// <summary>
	/// Riepiloga gli ADC disponibili nel PLC
	/// </summary>
	public class UIADCList : System.Windows.Forms.Form
	{
		#region [ Windows Forms Designer generated code ]

		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.ColumnHeader colRemark;
		private System.Windows.Forms.ColumnHeader colSensor;
		private System.Windows.Forms.ListView lswADCs;
        private System.Windows.Forms.ColumnHeader colAverage;
        private System.ComponentModel.IContainer components;
        private TitleBar panBottom;
        private exButton btnClose;
        private exButton btnModify;
        private System.Windows.Forms.ColumnHeader colBoard;
 
        private PLC m_plc;

        private System.Windows.Forms.HelpProvider help;

        /// <summary>
		/// Inizializza l'elenco mostrando i canali ADC del PLC in input
		/// </summary>
		public UIADCList(PLC plc)
		{
            // The global units are loaded, and then the current project's units when a project is
            // open, before any row text is built.
            App.LoadEUs();
            if (App.CurrentProject != null)
            {
                App.CurrentProject.LoadEUs();
            }

			InitializeComponent();

            // With this help provider, pressing F1 on the dialog opens the plc_listIO.htm topic in
            // help.chm.
            help = new System.Windows.Forms.HelpProvider();
            help.HelpNamespace = "help.chm";
            help.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            help.SetHelpKeyword(this, "plc_listIO.htm");
            help.SetShowHelp(this, true);
            
            // The PLC is kept because btnModify_Click needs it after the constructor returns.
            m_plc = plc;
			
			ListViewItem item;
			ListViewItem.ListViewSubItem[] _items;	
			foreach (ADC adc in plc.Boards.ADCs)
			{
				// The cell order is name, board, sensor, remark, average; btnModify_Click
				// refreshes cells by index 2 to 4.
				_items            = new ListViewItem.ListViewSubItem[5];

				_items[0]		  = new ListViewItem.ListViewSubItem();
				_items[0].Text    = adc.Name;

                _items[1]         = new ListViewItem.ListViewSubItem();
                // Only an external board on a PLC that is not a StandAlonePLC shows its slot as
                // two hex digits. For example, slot 10 gives "0A:" followed by the board text, and
                // a remote board uses RemoteSlot with "R:" instead.
                if (adc.Board is ExternalBoard && !(m_plc is StandAlonePLC))
                {
                    if (!adc.Board.Remote)
                    {
                        _items[1].Text = string.Format("{0:X2}", adc.Board.Slot) + ":" + adc.Board.ToString();
                    }
                    else
                    {
                        _items[1].Text = string.Format("{0:X2}", adc.Board.RemoteSlot) + "R:" + adc.Board.ToString();
                    }
                }
                else
                {
                    _items[1].Text = "Internal";
                }

                _items[2]		      = new ListViewItem.ListViewSubItem();
                string snm = adc.SensorName();
                // A single trailing '@' is removed, so "PT100@" shows as "PT100". A name that is
                // only "@" is kept as it is.
                if (snm.Length > 1 && snm[snm.Length - 1] == '@')
                {
                    snm = snm.Substring(0,snm.Length -1);
                }
                _items[2].Text        = snm;

                _items[3]		  = new ListViewItem.ListViewSubItem();
                _items[3].Text    = adc.Remark;

                _items[4]         = new ListViewItem.ListViewSubItem();
                _items[4].Text = adc.AverageTimeDescription(plc);


				item			  = new ListViewItem(_items, 0);
				// The Tag is what lets btnModify_Click find the ADC of the selected row.
				item.Tag          = adc;
				
                lswADCs.Items.Add(item);
			}
			
			lswADCs.SelectedIndexChanged += new System.EventHandler(lswADCs_SelectedIndexChanged);
            // A double-click goes to the same handler as the Modify button.
            lswADCs.DoubleClick += new EventHandler(btnModify_Click);
		}

        
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                if (components != null) 
				{
					components.Dispose();
				}
			}
			
			base.Dispose( disposing );
		}

		
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIADCList));
            this.lswADCs = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.colBoard = new System.Windows.Forms.ColumnHeader();
            this.colSensor = new System.Windows.Forms.ColumnHeader();
            this.colRemark = new System.Windows.Forms.ColumnHeader();
            this.colAverage = new System.Windows.Forms.ColumnHeader();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnClose = new RalroVio.Controls.exButton();
            this.btnModify = new RalroVio.Controls.exButton();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lswADCs
            // 
            this.lswADCs.AccessibleDescription = resources.GetString("lswADCs.AccessibleDescription");
            this.lswADCs.AccessibleName = resources.GetString("lswADCs.AccessibleName");
            this.lswADCs.Alignment = ((System.Windows.Forms.ListViewAlignment)(resources.GetObject("lswADCs.Alignment")));
            this.lswADCs.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lswADCs.Anchor")));
            this.lswADCs.AutoArrange = false;
            this.lswADCs.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("lswADCs.BackgroundImage")));
            this.lswADCs.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lswADCs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colBoard,
            this.colSensor,
            this.colRemark,
            this.colAverage});
            this.lswADCs.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.lswADCs.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lswADCs.Dock")));
            this.lswADCs.Enabled = ((bool)(resources.GetObject("lswADCs.Enabled")));
            this.lswADCs.Font = ((System.Drawing.Font)(resources.GetObject("lswADCs.Font")));
            this.lswADCs.FullRowSelect = true;
            this.lswADCs.GridLines = true;
            this.lswADCs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lswADCs.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lswADCs.ImeMode")));
            this.lswADCs.LabelWrap = ((bool)(resources.GetObject("lswADCs.LabelWrap")));
            this.lswADCs.Location = ((System.Drawing.Point)(resources.GetObject("lswADCs.Location")));
            this.lswADCs.MultiSelect = false;
            this.lswADCs.Name = "lswADCs";
            this.lswADCs.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lswADCs.RightToLeft")));
            this.lswADCs.Size = ((System.Drawing.Size)(resources.GetObject("lswADCs.Size")));
            this.lswADCs.TabIndex = ((int)(resources.GetObject("lswADCs.TabIndex")));
            this.lswADCs.Text = resources.GetString("lswADCs.Text");
            this.lswADCs.View = System.Windows.Forms.View.Details;
            this.lswADCs.Visible = ((bool)(resources.GetObject("lswADCs.Visible")));
            // 
            // colName
            // 
            this.colName.Text = resources.GetString("colName.Text");
            this.colName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colName.TextAlign")));
            this.colName.Width = ((int)(resources.GetObject("colName.Width")));
            // 
            // colBoard
            // 
            this.colBoard.Text = resources.GetString("colBoard.Text");
            this.colBoard.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colBoard.TextAlign")));
            this.colBoard.Width = ((int)(resources.GetObject("colBoard.Width")));
            // 
            // colSensor
            // 
            this.colSensor.Text = resources.GetString("colSensor.Text");
            this.colSensor.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colSensor.TextAlign")));
            this.colSensor.Width = ((int)(resources.GetObject("colSensor.Width")));
            // 
            // colRemark
            // 
            this.colRemark.Text = resources.GetString("colRemark.Text");
            this.colRemark.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colRemark.TextAlign")));
            this.colRemark.Width = ((int)(resources.GetObject("colRemark.Width")));
            // 
            // colAverage
            // 
            this.colAverage.Text = resources.GetString("colAverage.Text");
            this.colAverage.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("colAverage.TextAlign")));
            this.colAverage.Width = ((int)(resources.GetObject("colAverage.Width")));
            // 
            // panBottom
            // 
            this.panBottom.AccessibleDescription = resources.GetString("panBottom.AccessibleDescription");
            this.panBottom.AccessibleName = resources.GetString("panBottom.AccessibleName");
            this.panBottom.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("panBottom.Anchor")));
            this.panBottom.AutoScroll = ((bool)(resources.GetObject("panBottom.AutoScroll")));
            this.panBottom.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("panBottom.AutoScrollMargin")));
            this.panBottom.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("panBottom.AutoScrollMinSize")));
            this.panBottom.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("panBottom.BackgroundImage")));
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnClose);
            this.panBottom.Controls.Add(this.btnModify);
            this.panBottom.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("panBottom.Dock")));
            this.panBottom.Enabled = ((bool)(resources.GetObject("panBottom.Enabled")));
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.Font = ((System.Drawing.Font)(resources.GetObject("panBottom.Font")));
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("panBottom.ImeMode")));
            this.panBottom.Location = ((System.Drawing.Point)(resources.GetObject("panBottom.Location")));
            this.panBottom.Name = "panBottom";
            this.panBottom.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("panBottom.RightToLeft")));
            this.panBottom.Size = ((System.Drawing.Size)(resources.GetObject("panBottom.Size")));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.TabIndex = ((int)(resources.GetObject("panBottom.TabIndex")));
            this.panBottom.Title = null;
            this.panBottom.Visible = ((bool)(resources.GetObject("panBottom.Visible")));
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
            // 
            // btnClose
            // 
            this.btnClose.AccessibleDescription = resources.GetString("btnClose.AccessibleDescription");
            this.btnClose.AccessibleName = resources.GetString("btnClose.AccessibleName");
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnClose.Anchor")));
            this.btnClose.AutoScroll = ((bool)(resources.GetObject("btnClose.AutoScroll")));
            this.btnClose.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnClose.AutoScrollMargin")));
            this.btnClose.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnClose.AutoScrollMinSize")));
            this.btnClose.BackColor = System.Drawing.SystemColors.Control;
            this.btnClose.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnClose.BackgroundImage")));
            this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnClose.Caption = "Ok";
            this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnClose.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnClose.Dock")));
            this.btnClose.Enabled = ((bool)(resources.GetObject("btnClose.Enabled")));
            this.btnClose.Font = ((System.Drawing.Font)(resources.GetObject("btnClose.Font")));
            this.btnClose.ForeColor = System.Drawing.Color.White;
            this.btnClose.Image = ((System.Drawing.Image)(resources.GetObject("btnClose.Image")));
            this.btnClose.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnClose.ImeMode")));
            this.btnClose.Location = ((System.Drawing.Point)(resources.GetObject("btnClose.Location")));
            this.btnClose.Name = "btnClose";
            this.btnClose.Radius = 9;
            this.btnClose.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnClose.RightToLeft")));
            this.btnClose.Size = ((System.Drawing.Size)(resources.GetObject("btnClose.Size")));
            this.btnClose.TabIndex = ((int)(resources.GetObject("btnClose.TabIndex")));
            this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
            this.btnClose.Visible = ((bool)(resources.GetObject("btnClose.Visible")));
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnModify
            // 
            this.btnModify.AccessibleDescription = resources.GetString("btnModify.AccessibleDescription");
            this.btnModify.AccessibleName = resources.GetString("btnModify.AccessibleName");
            this.btnModify.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnModify.Anchor")));
            this.btnModify.AutoScroll = ((bool)(resources.GetObject("btnModify.AutoScroll")));
            this.btnModify.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnModify.AutoScrollMargin")));
            this.btnModify.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnModify.AutoScrollMinSize")));
            this.btnModify.BackColor = System.Drawing.SystemColors.Control;
            this.btnModify.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnModify.BackgroundImage")));
            this.btnModify.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnModify.Caption = "Modifica";
            this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnModify.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnModify.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnModify.Dock")));
            this.btnModify.Enabled = ((bool)(resources.GetObject("btnModify.Enabled")));
            this.btnModify.Font = ((System.Drawing.Font)(resources.GetObject("btnModify.Font")));
            this.btnModify.ForeColor = System.Drawing.Color.White;
            this.btnModify.Image = ((System.Drawing.Image)(resources.GetObject("btnModify.Image")));
            this.btnModify.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnModify.ImeMode")));
            this.btnModify.Location = ((System.Drawing.Point)(resources.GetObject("btnModify.Location")));
            this.btnModify.Name = "btnModify";
            this.btnModify.Radius = 8;
            this.btnModify.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnModify.RightToLeft")));
            this.btnModify.Size = ((System.Drawing.Size)(resources.GetObject("btnModify.Size")));
            this.btnModify.TabIndex = ((int)(resources.GetObject("btnModify.TabIndex")));
            this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
            this.btnModify.Visible = ((bool)(resources.GetObject("btnModify.Visible")));
            this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
            // 
            // UIADCList
            // 
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackColor = System.Drawing.SystemColors.Window;
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
            this.ControlBox = false;
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lswADCs);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.MaximizeBox = false;
            this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
            this.MinimizeBox = false;
            this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
            this.Name = "UIADCList";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            this.Text = resources.GetString("$this.Text");
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }

		#endregion


		//      ###########################################################################################

		/// <summary>
		/// Abilitazione del pulsante Modifica
		/// </summary>
		private void lswADCs_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            // MultiSelect is off, so at most one row can be selected.
            btnModify.Enabled = lswADCs.SelectedItems.Count > 0;
		}
		
		//      ###########################################################################################

		/// <summary>
		/// Modifica dell'adc corrente selezionato
		/// </summary>
		private void btnModify_Click(object sender, System.EventArgs e)
		{
			// This guard is needed because a double-click can call this handler even when no row
			// is selected.
			if (lswADCs.SelectedItems.Count > 0)
			{
				ADC adc = (ADC)lswADCs.SelectedItems[0].Tag;
				
				UIADC uiapp = new UIADC(adc, m_plc);
                uiapp.ShowDialog(this);

                // Only the sensor, remark and average cells are refreshed. The name and board
                // cells keep their old text.
                lswADCs.SelectedItems[0].SubItems[2].Text = adc.SensorName();
                lswADCs.SelectedItems[0].SubItems[3].Text = adc.Remark;
                lswADCs.SelectedItems[0].SubItems[4].Text = adc.AverageTimeDescription(m_plc);
                lswADCs.Update();

                m_plc.Boards.AdjustName();
        
                Variable v = null;
                // sincronizzazione della variabile di progetto corrispondente all'adc
                foreach (Variable variable in m_plc.Variables)
                {
                    // Only the first variable whose Address equals the ADC's is updated.
                    if (variable.Address == adc.Address)
                    {
                        // A SensorID of exactly 32768 makes the variable Digital; any other value
                        // makes it Integer.
                        if (adc.SensorID == 32768)
                        {
                            variable.Type = Pin.Types.Digital;
                        }
                        else
                        {
                            variable.Type = Pin.Types.Integer;
                        }
                         
                        v = variable;
                        variable.Remark = adc.Remark;

                        adc.FillVariableByEU(m_plc);

                        break;
                    }
                }

                // AdjustChanges is called even when no variable matched, and then v is still null.
                m_plc.AdjustChanges(v, true);

			}
			
		}

		//      ###########################################################################################

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the form when it was shown as a modal dialog.
			this.DialogResult = DialogResult.OK;
		}

	}

}
