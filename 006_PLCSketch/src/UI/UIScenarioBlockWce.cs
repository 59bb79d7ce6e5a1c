/*
 * Edits a scenario block with eight scenarios. Each scenario is shown as a row of eight checkboxes
 * plus two numeric boxes for the outputs Y1 and Y2, whose type is chosen as INT or WORD in two
 * selectors. The constructor builds the rows at run time below lblScenario, loads each row from
 * the block, and disables a type selector whose output pin is connected. On OK, the checkbox flag
 * and both types are saved first. Then the 64 checkbox states and the 16 numbers are saved, and
 * each number is stored as 0 when it falls outside the range for its type.
 */
using System;
using System.Text;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIScenarioBlockWce : UICodeBlockBase
	{
		/// <summary>
		/// Row-major grid: scenario i, bit j sits at index i*8+j, so scenario 2 occupies indexes 16
		/// to 23.
		/// </summary>
		Checker[]		chk		= new Checker[64];
		/// <summary>
		/// One value box per scenario, indexed by scenario number like txtY2.
		/// </summary>
		ExTextBox[]		txtY1	= new ExTextBox[8];
		ExTextBox[]		txtY2	= new ExTextBox[8];

		ScenarioBlockWce m_block;

		#region MMI

        private System.Windows.Forms.Label label2;
        private Checker chk2;
        private System.Windows.Forms.Label label1;
        private SelectBox cmbTypeY1;
        private System.Windows.Forms.Label lblScenario;
        private SelectBox cmbTypeY2;
        private System.Windows.Forms.Label label3;

		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIScenarioBlockWce));
            this.label2 = new System.Windows.Forms.Label();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbTypeY1 = new RalroVio.Controls.SelectBox();
            this.lblScenario = new System.Windows.Forms.Label();
            this.cmbTypeY2 = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            resources.ApplyResources(this.panBottom, "panBottom");
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Azzera altri ingressi all\'attivazione scenario";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            this.cmbTypeY1.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTypeY1.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTypeY1.BackEndColor = System.Drawing.Color.White;
            this.cmbTypeY1.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTypeY1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeY1.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeY1.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTypeY1.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTypeY1.DrawBorder = true;
            this.cmbTypeY1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTypeY1, "cmbTypeY1");
            this.cmbTypeY1.MaxItems = 8;
            this.cmbTypeY1.Name = "cmbTypeY1";
            this.cmbTypeY1.Radius = 0;
            this.cmbTypeY1.SelectedIndex = -1;
            this.cmbTypeY1.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTypeY1, ((bool)(resources.GetObject("cmbTypeY1.ShowHelp"))));
            resources.ApplyResources(this.lblScenario, "lblScenario");
            this.lblScenario.Name = "lblScenario";
            this.help.SetShowHelp(this.lblScenario, ((bool)(resources.GetObject("lblScenario.ShowHelp"))));
            this.cmbTypeY2.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTypeY2.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTypeY2.BackEndColor = System.Drawing.Color.White;
            this.cmbTypeY2.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTypeY2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeY2.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeY2.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTypeY2.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTypeY2.DrawBorder = true;
            this.cmbTypeY2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTypeY2, "cmbTypeY2");
            this.cmbTypeY2.MaxItems = 8;
            this.cmbTypeY2.Name = "cmbTypeY2";
            this.cmbTypeY2.Radius = 0;
            this.cmbTypeY2.SelectedIndex = -1;
            this.cmbTypeY2.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTypeY2, ((bool)(resources.GetObject("cmbTypeY2.ShowHelp"))));
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbTypeY2);
            this.Controls.Add(this.lblScenario);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cmbTypeY1);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIScenarioBlockWce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbTypeY1, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.lblScenario, 0);
            this.Controls.SetChildIndex(this.cmbTypeY2, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		#endregion

		public UIScenarioBlockWce() : base()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Both selectors are filled and set before the row loop, because each row reads the
		/// selected types to decide which overload loads its values.
		/// </summary>
		public UIScenarioBlockWce( ScenarioBlockWce block, FBDProgram program )
			: base(block, program)
		{
			m_block = block;
			InitializeComponent();

            cmbTypeY1.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbTypeY1.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbTypeY1.SelectedItem = m_block.Y1Type;

            cmbTypeY2.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbTypeY2.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbTypeY2.SelectedItem = m_block.Y2Type;

            this.Paint += new PaintEventHandler(UILogicGate_Paint);
            chk2.Checked = m_block.ResetX;
			
			Label lbl;
			int top;
			// Every row restarts at x 175 and each checkbox moves it 21 pixels, so after eight
			// boxes left is 343. Y1's box then sits at 344 and Y2's at 396. Rows are 25 pixels
			// apart, starting 4 pixels below lblScenario.
			int left	= 175;

            top = lblScenario.Bottom + 4;
			for (int i = 0; i < 8; i++)
			{
				// Element j of the returned flags sets checkbox j of this row.
				bool[] b = m_block.GetScenarioDataYb(i);
				int pow = 0x01;

				lbl = new Label();
				lbl.Text = "S" + (i+1).ToString();
				lbl.AutoSize = true;
				lbl.Top = top;
				lbl.Left = 147;
				this.Controls.Add(lbl);

				for (int j = 0; j < 8; j++)
				{
					chk[i*8 + j] = new Checker();
					chk[i*8 + j].Caption = "";
					chk[i*8 + j].Size = new Size(14, 14);
					chk[i*8 + j].Top = top;
					chk[i*8 + j].Left = left;
					chk[i*8 + j].Checked = b[j];
					this.Controls.Add(chk[i*8 + j]);
					left += 21;
					pow <<= 1;
				}

				// Both boxes use the Int16 filter and accept at most five characters.
				txtY1[i] = new ExTextBox();
				txtY1[i].Filter = ExTextBox.Filters.Int16;
				txtY1[i].MaxLength = 5;
				txtY1[i].Left = left + 1;
				txtY1[i].Top = top - 3;
				txtY1[i].Size = new Size(45, 20);
				this.Controls.Add(txtY1[i]);

				txtY2[i] = new ExTextBox();
				txtY2[i].Filter = ExTextBox.Filters.Int16;
				txtY2[i].MaxLength = 5;
				txtY2[i].Left = left + 45+4+4;
				txtY2[i].Size = new Size(45, 20);
				txtY2[i].Top = top - 3;
				this.Controls.Add(txtY2[i]);

				// Each output is read with the overload matching its selected type: short for INT,
				// UInt16 for WORD. A type other than these two loads no value.
				if ((Pin.Types)cmbTypeY1.SelectedItem == Pin.Types.INT)
				{
					short data = 0;
					m_block.GetScenarioDataY1(i, out data);
					txtY1[i].Value = data;
				}

				if ((Pin.Types)cmbTypeY2.SelectedItem == Pin.Types.INT)
				{
					short data = 0;
					m_block.GetScenarioDataY2(i, out data);
					txtY2[i].Value = data;
				}

                if ((Pin.Types)cmbTypeY1.SelectedItem == Pin.Types.WORD)
                {
                    UInt16 data = 0;
                    m_block.GetScenarioDataY1(i, out data);
                    txtY1[i].Value = data;
                }

                if ((Pin.Types)cmbTypeY2.SelectedItem == Pin.Types.WORD)
                {
                    UInt16 data = 0;
                    m_block.GetScenarioDataY2(i, out data);
                    txtY2[i].Value = data;
                }

                top += 25; left = 175;
			}

            // An output's type can only be changed while the pin of the same name is unconnected.
            cmbTypeY1.Enabled = !m_block.GetPin("Y1").Connected;
            cmbTypeY2.Enabled = !m_block.GetPin("Y2").Connected;
        }

		#region Private Methods

		/// <summary>
		/// Draws the same kind of frame as the comparer editor, here aligned to cmbTypeY1's left
		/// edge and width.
		/// </summary>
		private void UILogicGate_Paint( object sender, PaintEventArgs e )
		{
			Rectangle rc = new Rectangle(cmbTypeY1.Left, chk2.Top - 2, cmbTypeY1.Width, chk2.Bottom-chk2.Top + 5);
			using (Pen p = new Pen(cmbTypeY1.BorderColor))
			{
				e.Graphics.DrawRectangle(p, rc);
			}
		}
		
		#endregion

		#region Protected overrides

		#endregion

		#region Event Handlers

		/// <summary>
		/// The types are saved first, and each value below is then converted according to the type
		/// currently selected.
		/// </summary>
		private void btnOK_Click( object sender, EventArgs e )
		{
			// One buffer is refilled from the checkboxes for each of the eight rows before
			// SetScenarioDataYb is called.
			bool[]		data = new bool[8];

			m_block.ResetX = chk2.Checked;
            m_block.Y1Type = (Pin.Types)cmbTypeY1.SelectedItem;
            m_block.Y2Type = (Pin.Types)cmbTypeY2.SelectedItem;

			for (int i = 0; i < 8; i++)
			{
				int pow = 0x01;
				for (int j = 0; j < 8; j++)
				{
					data[j] = chk[i*8 + j].Checked;
					pow <<= 1;
				}

				m_block.SetScenarioDataYb(i, data);
			}

			for (int i = 0; i < 8; i++)
			{
                // INT values outside -32767 to 32768 are replaced by 0 before the cast to short;
                // for example, 40000 is stored as 0.
                if ((Pin.Types)cmbTypeY1.SelectedItem == Pin.Types.INT)
				{
					int val = (int)txtY1[i].Value;

					if (val < -32767 || val > 32768)
						val = 0;

					m_block.SetScenarioDataY1(i, (short)val);
				}

                if ((Pin.Types)cmbTypeY2.SelectedItem == Pin.Types.INT)
				{
					int val = (int)txtY2[i].Value;

					if (val < -32767 || val > 32768)
						val = 0;

					m_block.SetScenarioDataY2(i, (short)val);
				}

                // WORD values outside 0 to 65535 are replaced by 0; for example, 70000 becomes 0
                // while 65535 is kept.
                if ((Pin.Types)cmbTypeY1.SelectedItem == Pin.Types.WORD)
                {
                    int val = (int)txtY1[i].Value;

                    if (val < 0 || val > 65535)
                        val = 0;

                    m_block.SetScenarioDataY1(i, (UInt16)val);
                }

                if ((Pin.Types)cmbTypeY2.SelectedItem == Pin.Types.WORD)
                {
                    int val = (int)txtY2[i].Value;

                    if (val < 0 || val > 65535)
                        val = 0;

                    m_block.SetScenarioDataY2(i, (UInt16)val);
                }
			}
		}



		#endregion
	}
}
