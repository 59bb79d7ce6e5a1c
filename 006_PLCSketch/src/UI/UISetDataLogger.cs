/*
 * Lets the user choose which variables a data-logger block's pointer inputs X1 to X5 point at, by
 * reading and writing pointer values stored in the PLC's memory. The three-argument constructor
 * first reads each pointer pin's stored address, plus a bit mask for BIT pins. It then fills each
 * enabled combo with type-compatible PLC-wide and program variables and preselects the one found
 * at the stored address. OK writes the chosen addresses back, Reset pulses the block's CLR pin,
 * and the graph button opens a data-logger window built from the same selections. Every channel
 * access sits between Monitor.Enter and Monitor.Exit on App.MainForm.DebugSemaphore, and each
 * catch of LorleLor.IO.IOException releases that lock again.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using RalroVio;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Index n from 1 to 5 ties together cmbXn, lblXn, pin "Xn", block.Pointern and block.XTypen. A
	/// pin whose Pointer flag is false has its combo disabled and is skipped when writing.
	/// </summary>
	public class UISetDataLogger : System.Windows.Forms.Form
	{
		/// <summary>
		/// Block being edited. Its pins give the PLC addresses where each pointer value is stored,
		/// and its TisDateTime, VarCount, AddressY and ArrayLen drive the graph window.
		/// </summary>
		private DataLoggerBlock m_block;
		/// <summary>
		/// PLC whose Code is passed with every channel read and write made by this dialog.
		/// </summary>
		private PLC m_plc;
		/// <summary>
		/// Program cycle time copied at construction; btnReset_Click waits twice this value between
		/// setting and clearing CLR.
		/// </summary>
		private int m_scheduling;
		private RalroVio.Controls.SelectBox cmbX1;
		private System.Windows.Forms.Label lblX1;
		private RalroVio.Controls.SelectBox cmbX2;
		private RalroVio.Controls.SelectBox cmbX3;
		private RalroVio.Controls.SelectBox cmbX4;
		private RalroVio.Controls.SelectBox cmbX5;
		private System.Windows.Forms.Label lblX2;
		private System.Windows.Forms.Label lblX3;
		private System.Windows.Forms.Label lblX4;
		private System.Windows.Forms.Label lblX5;
		public System.Windows.Forms.HelpProvider help;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		protected RalroVio.Controls.exButton btnReset;
		protected RalroVio.Controls.exButton btnGraph;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Builds the controls only. m_block, m_plc and m_scheduling stay unset, so the button
		/// handlers depend on the three-argument constructor.
		/// </summary>
		public UISetDataLogger()
		{
			InitializeComponent();
		}

		// Costruttore
		public UISetDataLogger (PLC plc, DataLoggerBlock block, Program program)
		{
			InitializeComponent();

			// vettore indirizzi variabili PLC
			int [] addresses = new int [5];
			// vettore bit variabili PLC (solo BIT)
			int [] bits = new int [5];
			// vettore leggi indirizzo variabile PLC
			byte [] rdata = new byte [4];
			// vettore scrivi indirizzo variabile PLC
			byte [] wdata = new byte [4];

			try
			{
				// Cambia cursore
				Cursor = Cursors.WaitCursor;
				// Lets the wait cursor appear before the blocking channel reads start.
				Application.DoEvents ();

				// Salva parametri istanza
				m_block = block;
				m_scheduling = program.CycleTime;
				m_plc = plc;

				// -------- Leggi indirizzi correnti delle variabili nel blocco ---------

				// Leggi
				System.Threading.Monitor.Enter (App.MainForm.DebugSemaphore);
				// A BIT-typed pointer is stored as four bytes: three address bytes followed by a
				// one-hot bit mask. Other types store only the three address bytes. Example: bytes
				// 0x10, 0x20, 0x00, 0x04 give address 0x002010 (8208) and, through GetBit, bit 2.
				if (block.Pointer1)
				{
					if (block.XType1 == RalroVio.Controls.Pin.Types.BIT)
					{
						// Indirizzo X1 + bit
						Array.Clear (wdata, 0, wdata.Length);
						// wdata is cleared first, so its fourth byte stays zero and ToInt32 yields
						// a 24-bit address. BitConverter follows the machine byte order, so on a
						// little-endian host byte 0 is the least significant.
						App.Channel.ReadMemory (plc.Code, block.GetPin("X1").AbsoluteAddress, 4, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [0] = BitConverter.ToInt32 (wdata, 0);
						// The fourth byte read is the mask, turned into a bit index so it can be
						// compared with Variable.Bit later.
						bits [0] = GetBit (rdata [3]);
					}
					else
					{
						// Indirizzo X1
						Array.Clear (wdata, 0, wdata.Length);
						// Only three bytes are read here, so rdata[3] plays no part for non-BIT
						// pins.
						App.Channel.ReadMemory (plc.Code, block.GetPin("X1").AbsoluteAddress, 3, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [0] = BitConverter.ToInt32 (wdata, 0);
					}
				}
				else cmbX1.Enabled = false;
				if (block.Pointer2)
				{
					if (block.XType2 == RalroVio.Controls.Pin.Types.BIT)
					{
						// Indirizzo X2 + bit
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X2").AbsoluteAddress, 4, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [1] = BitConverter.ToInt32 (wdata, 0);
						bits [1] = GetBit (rdata [3]);
					}
					else
					{
						// Indirizzo X2
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X2").AbsoluteAddress, 3, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [1] = BitConverter.ToInt32 (wdata, 0);
					}
				}
				else cmbX2.Enabled = false;
				if (block.Pointer3)
				{
					if (block.XType3 == RalroVio.Controls.Pin.Types.BIT)
					{
						// Indirizzo X3 + bit
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X3").AbsoluteAddress, 4, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [2] = BitConverter.ToInt32 (wdata, 0);
						bits [2] = GetBit (rdata [3]);
					}
					else
					{
						// Indirizzo X3
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X3").AbsoluteAddress, 3, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [2] = BitConverter.ToInt32 (wdata, 0);
					}
				}
				else cmbX3.Enabled = false;
				if (block.Pointer4)
				{
					if (block.XType4 == RalroVio.Controls.Pin.Types.BIT)
					{
						// Indirizzo X4 + bit
						Array.Clear (wdata, 0, rdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X4").AbsoluteAddress, 4, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [3] = BitConverter.ToInt32 (wdata, 0);
						bits [3] = GetBit (rdata [3]);
					}
					else
					{
						// Indirizzo X4
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X4").AbsoluteAddress, 3, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [3] = BitConverter.ToInt32 (wdata, 0);
					}
				}
				else cmbX4.Enabled = false;
				if (block.Pointer5)
				{
					if (block.XType5 == RalroVio.Controls.Pin.Types.BIT)
					{
						// Indirizzo X5 + bit
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X5").AbsoluteAddress, 4, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [4] = BitConverter.ToInt32 (wdata, 0);
						bits [4] = GetBit (rdata [3]);
					}
					else
					{
						// Indirizzo X5
						Array.Clear (wdata, 0, wdata.Length);
						App.Channel.ReadMemory (plc.Code, block.GetPin("X5").AbsoluteAddress, 3, ref rdata);
						wdata [0] = rdata [0];
						wdata [1] = rdata [1];
						wdata [2] = rdata [2];
						addresses [4] = BitConverter.ToInt32 (wdata, 0);
					}
				}
				else cmbX5.Enabled = false;
									
				// The lock is released once all reads are done; filling and selecting the combos
				// below uses only in-memory variable lists. If a read throws, this line is skipped
				// and the catch releases the lock instead.
				System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
				// --------------------------------

				// Aggiungi variabili PLC alle combo al valore corretto in base al tipo
				foreach (Variable v in plc.Variables)
				{
					// PLC (assoluto)
					if (block.Pointer1 && Pin.TypeIsEquivalent(v.Type, block.XType1))
						cmbX1.AddItem (v, "G:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					// Each variable goes into every enabled combo whose pin type
					// Pin.TypeIsEquivalent accepts. PLC-wide entries are labelled "G:" and program
					// entries "L:", with the remark in parentheses when it is not empty.
					if (block.Pointer2 && Pin.TypeIsEquivalent(v.Type, block.XType2))
						cmbX2.AddItem (v, "G:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer3 && Pin.TypeIsEquivalent(v.Type, block.XType3))
						cmbX3.AddItem (v, "G:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer4 && Pin.TypeIsEquivalent(v.Type, block.XType4))
						cmbX4.AddItem (v, "G:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer5 && Pin.TypeIsEquivalent(v.Type, block.XType5))
						cmbX5.AddItem (v, "G:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
				}
				// Aggiungi variabili programma alle combo al valore corretto in base al tipo
				foreach (Variable v in program.Variables)
				{
					// Program variables are added after PLC-wide ones. The two selection passes
					// that follow run in the same order and never stop early, so when several
					// variables match the stored address (and bit, for BIT pins), the last match
					// wins and a program variable overrides a PLC-wide one. Those passes compare
					// addresses only, not whether the variable was added to that combo.
					if (block.Pointer1 && Pin.TypeIsEquivalent(v.Type, block.XType1))
						cmbX1.AddItem (v, "L:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer2 && Pin.TypeIsEquivalent(v.Type, block.XType2))
						cmbX2.AddItem (v, "L:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer3 && Pin.TypeIsEquivalent(v.Type, block.XType3))
						cmbX3.AddItem (v, "L:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer4 && Pin.TypeIsEquivalent(v.Type, block.XType4))
						cmbX4.AddItem (v, "L:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
					if (block.Pointer5 && Pin.TypeIsEquivalent(v.Type, block.XType5))
						cmbX5.AddItem (v, "L:" + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
				}

				// Seleziona variabili PLC
				foreach (Variable v in plc.Variables)
				{
					// X1
					if (block.XType1 != Pin.Types.BIT && v.AbsoluteAddress == addresses[0])
						cmbX1.SelectedItem = v;
					else if (block.XType1 == Pin.Types.BIT && v.AbsoluteAddress == addresses[0] && v.Bit == bits[0])
						cmbX1.SelectedItem = v;

					// X2
					if (block.XType2 != Pin.Types.BIT && v.AbsoluteAddress == addresses[1])
						cmbX2.SelectedItem = v;
					else if (block.XType2 == Pin.Types.BIT && v.AbsoluteAddress == addresses[1] && v.Bit == bits[1])
						cmbX2.SelectedItem = v;

					// X3
					if (block.XType3 != Pin.Types.BIT && v.AbsoluteAddress == addresses[2])
						cmbX3.SelectedItem = v;
					else if (block.XType3 == Pin.Types.BIT && v.AbsoluteAddress == addresses[2] && v.Bit == bits[2])
						cmbX3.SelectedItem = v;

					// X4
					if (block.XType4 != Pin.Types.BIT && v.AbsoluteAddress == addresses[3])
						cmbX4.SelectedItem = v;
					else if (block.XType4 == Pin.Types.BIT && v.AbsoluteAddress == addresses[3] && v.Bit == bits[3])
						cmbX4.SelectedItem = v;

					// X5
					if (block.XType5 != Pin.Types.BIT && v.AbsoluteAddress == addresses[4])
						cmbX5.SelectedItem = v;
					else if (block.XType5 == Pin.Types.BIT && v.AbsoluteAddress == addresses[4] && v.Bit == bits[4])
						cmbX5.SelectedItem = v;
				}
				// Seleziona variabili programma
				foreach (Variable v in program.Variables)
				{
					// X1
					if (block.XType1 != Pin.Types.BIT && v.AbsoluteAddress == addresses[0])
						cmbX1.SelectedItem = v;
					else if (block.XType1 == Pin.Types.BIT && v.AbsoluteAddress == addresses[0] && v.Bit == bits[0])
						cmbX1.SelectedItem = v;

					// X2
					if (block.XType2 != Pin.Types.BIT && v.AbsoluteAddress == addresses[1])
						cmbX2.SelectedItem = v;
					else if (block.XType2 == Pin.Types.BIT && v.AbsoluteAddress == addresses[1] && v.Bit == bits[1])
						cmbX2.SelectedItem = v;

					// X3
					if (block.XType3 != Pin.Types.BIT && v.AbsoluteAddress == addresses[2])
						cmbX3.SelectedItem = v;
					else if (block.XType3 == Pin.Types.BIT && v.AbsoluteAddress == addresses[2] && v.Bit == bits[2])
						cmbX3.SelectedItem = v;
		
					// X4
					if (block.XType4 != Pin.Types.BIT && v.AbsoluteAddress == addresses[3])
						cmbX4.SelectedItem = v;
					else if (block.XType4 == Pin.Types.BIT && v.AbsoluteAddress == addresses[3] && v.Bit == bits[3])
						cmbX4.SelectedItem = v;

					// X5
					if (block.XType5 != Pin.Types.BIT && v.AbsoluteAddress == addresses[4])
						cmbX5.SelectedItem = v;
					else if (block.XType5 == Pin.Types.BIT && v.AbsoluteAddress == addresses[4] && v.Bit == bits[4])
						cmbX5.SelectedItem = v;
				}
			}
			catch (LorleLor.IO.IOException)
			{
				// Releases the lock held by the failed read and reports the failure. Filling
				// starts only after all reads, so the combos stay empty here. Execution then
				// continues to enable btnGraph only when the block's TisDateTime is set.
				System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
				Cursor = Cursors.Arrow;
				MessageBox.Show (App.Resources.GetString ("MESSAGE_READTRACKSFAILED"), App.Resources.GetString ("MESSAGE_CAPTION_GRAPH"), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

			// Abilita/Disabilita tasto grafica
			btnGraph.Enabled = m_block.TisDateTime;
			// -------------------------

			Cursor = Cursors.Arrow;
		}

		/// <summary>
		/// Disposes the designer's component container when called from Dispose(), then defers to
		/// the base form.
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
		
		/// <summary>
		/// Turns a one-hot mask into a bit index, the inverse of 0x01 &lt;&lt; br in btnOK_Click.
		/// For example, 0x20 gives 5. Zero and masks with more than one bit set also return 0, the
		/// same result as 0x01.
		/// </summary>
		int GetBit (byte mask)
		{
			if (mask == 0x01)
				return 0;
			else if (mask == 0x02)
				return 1;
			else if (mask == 0x04)
				return 2;
			else if (mask == 0x08)
				return 3;
			else if (mask == 0x10)
				return 4;
			else if (mask == 0x20)
				return 5;
			else if (mask == 0x40)
				return 6;
			else if (mask == 0x80)
				return 7;
			else return 0;
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Designer layout. Texts, positions and help settings come from the form's resources
		/// through ApplyResources, and the four buttons' Click handlers are wired here.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager (typeof (UISetDataLogger));
			this.lblX1 = new System.Windows.Forms.Label();
			this.cmbX1 = new RalroVio.Controls.SelectBox();
			this.cmbX2 = new RalroVio.Controls.SelectBox();
			this.cmbX3 = new RalroVio.Controls.SelectBox();
			this.cmbX4 = new RalroVio.Controls.SelectBox();
			this.cmbX5 = new RalroVio.Controls.SelectBox();
			this.lblX2 = new System.Windows.Forms.Label();
			this.lblX3 = new System.Windows.Forms.Label();
			this.lblX4 = new System.Windows.Forms.Label();
			this.lblX5 = new System.Windows.Forms.Label();
			this.help = new System.Windows.Forms.HelpProvider();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnGraph = new RalroVio.Controls.exButton();
			this.btnReset = new RalroVio.Controls.exButton();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblX1
			// 
			resources.ApplyResources (this.lblX1, "lblX1");
			this.lblX1.Name = "lblX1";
			this.help.SetShowHelp (this.lblX1, ((bool) (resources.GetObject ("lblX1.ShowHelp"))));
			// 
			// cmbX1
			// 
			this.cmbX1.BackBorderColor = System.Drawing.Color.Black;
			this.cmbX1.BackColor = System.Drawing.SystemColors.Window;
			this.cmbX1.BackEndColor = System.Drawing.Color.White;
			this.cmbX1.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbX1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX1.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX1.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbX1.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbX1.DrawBorder = true;
			this.cmbX1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources (this.cmbX1, "cmbX1");
			this.cmbX1.MaxItems = 8;
			this.cmbX1.Name = "cmbX1";
			this.cmbX1.Radius = 0;
			this.cmbX1.SelectedIndex = -1;
			this.cmbX1.SelectedItem = null;
			this.help.SetShowHelp(this.cmbX1, ((bool) (resources.GetObject ("cmbX1.ShowHelp"))));
			// 
			// cmbX2
			// 
			this.cmbX2.BackBorderColor = System.Drawing.Color.Black;
			this.cmbX2.BackColor = System.Drawing.SystemColors.Window;
			this.cmbX2.BackEndColor = System.Drawing.Color.White;
			this.cmbX2.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbX2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX2.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX2.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbX2.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbX2.DrawBorder = true;
			this.cmbX2.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources (this.cmbX2, "cmbX2");
			this.cmbX2.MaxItems = 8;
			this.cmbX2.Name = "cmbX2";
			this.cmbX2.Radius = 0;
			this.cmbX2.SelectedIndex = -1;
			this.cmbX2.SelectedItem = null;
			this.help.SetShowHelp(this.cmbX2, ((bool) (resources.GetObject ("cmbX2.ShowHelp"))));
			// 
			// cmbX3
			// 
			this.cmbX3.BackBorderColor = System.Drawing.Color.Black;
			this.cmbX3.BackColor = System.Drawing.SystemColors.Window;
			this.cmbX3.BackEndColor = System.Drawing.Color.White;
			this.cmbX3.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbX3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX3.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX3.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbX3.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbX3.DrawBorder = true;
			this.cmbX3.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources (this.cmbX3, "cmbX3");
			this.cmbX3.MaxItems = 8;
			this.cmbX3.Name = "cmbX3";
			this.cmbX3.Radius = 0;
			this.cmbX3.SelectedIndex = -1;
			this.cmbX3.SelectedItem = null;
			this.help.SetShowHelp(this.cmbX3, ((bool) (resources.GetObject ("cmbX3.ShowHelp"))));
			// 
			// cmbX4
			// 
			this.cmbX4.BackBorderColor = System.Drawing.Color.Black;
			this.cmbX4.BackColor = System.Drawing.SystemColors.Window;
			this.cmbX4.BackEndColor = System.Drawing.Color.White;
			this.cmbX4.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbX4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX4.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX4.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbX4.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbX4.DrawBorder = true;
			this.cmbX4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources (this.cmbX4, "cmbX4");
			this.cmbX4.MaxItems = 8;
			this.cmbX4.Name = "cmbX4";
			this.cmbX4.Radius = 0;
			this.cmbX4.SelectedIndex = -1;
			this.cmbX4.SelectedItem = null;
			this.help.SetShowHelp(this.cmbX4, ((bool) (resources.GetObject ("cmbX4.ShowHelp"))));
			// 
			// cmbX5
			// 
			this.cmbX5.BackBorderColor = System.Drawing.Color.Black;
			this.cmbX5.BackColor = System.Drawing.SystemColors.Window;
			this.cmbX5.BackEndColor = System.Drawing.Color.White;
			this.cmbX5.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbX5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX5.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbX5.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbX5.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbX5.DrawBorder = true;
			this.cmbX5.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources (this.cmbX5, "cmbX5");
			this.cmbX5.MaxItems = 8;
			this.cmbX5.Name = "cmbX5";
			this.cmbX5.Radius = 0;
			this.cmbX5.SelectedIndex = -1;
			this.cmbX5.SelectedItem = null;
			this.help.SetShowHelp(this.cmbX5, ((bool) (resources.GetObject ("cmbX5.ShowHelp"))));
			// 
			// lblX2
			// 
			resources.ApplyResources (this.lblX2, "lblX2");
			this.lblX2.Name = "lblX2";
			this.help.SetShowHelp (this.lblX2, ((bool) (resources.GetObject ("lblX2.ShowHelp"))));
			// 
			// lblX3
			// 
			resources.ApplyResources (this.lblX3, "lblX3");
			this.lblX3.Name = "lblX3";
			this.help.SetShowHelp (this.lblX3, ((bool) (resources.GetObject ("lblX3.ShowHelp"))));
			// 
			// lblX4
			// 
			resources.ApplyResources (this.lblX4, "lblX4");
			this.lblX4.Name = "lblX4";
			this.help.SetShowHelp (this.lblX4, ((bool) (resources.GetObject ("lblX4.ShowHelp"))));
			// 
			// lblX5
			// 
			resources.ApplyResources (this.lblX5, "lblX5");
			this.lblX5.Name = "lblX5";
			this.help.SetShowHelp (this.lblX5, ((bool) (resources.GetObject ("lblX5.ShowHelp"))));
			// 
			// panBottom
			// 
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add (this.btnGraph);
			this.panBottom.Controls.Add (this.btnReset);
			this.panBottom.Controls.Add (this.btnOK);
			this.panBottom.Controls.Add (this.btnCancel);
			resources.ApplyResources (this.panBottom, "panBottom");
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.help.SetShowHelp(this.panBottom, ((bool) (resources.GetObject ("panBottom.ShowHelp"))));
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
			// 
			// btnGraph
			// 
			this.btnGraph.BackColor = System.Drawing.SystemColors.Control;
			this.btnGraph.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnGraph.ButtonEndColor = System.Drawing.Color.FromArgb (192, 192, 255);
			this.btnGraph.ButtonStartColor = System.Drawing.Color.FromArgb (0, 0, 192);
			this.btnGraph.Caption = "Grafica";
			this.btnGraph.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnGraph.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnGraph.ForeColor = System.Drawing.Color.White;
			this.btnGraph.Image = PLCSketch.Properties.Resources.ChoiceGraphs;
			resources.ApplyResources (this.btnGraph, "btnGraph");
			this.btnGraph.Name = "btnGraph";
			this.btnGraph.Radius = 8;
			this.help.SetShowHelp(this.btnGraph, ((bool) (resources.GetObject ("btnGraph.ShowHelp"))));
			this.btnGraph.TrasparentColor = System.Drawing.Color.Purple;
			this.btnGraph.Click += new System.EventHandler(this.btnGraph_Click);
			// 
			// btnReset
			// 
			this.btnReset.BackColor = System.Drawing.SystemColors.Control;
			this.btnReset.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnReset.ButtonEndColor = System.Drawing.Color.FromArgb (192, 192, 255);
			this.btnReset.ButtonStartColor = System.Drawing.Color.FromArgb (0, 0, 192);
			this.btnReset.Caption = "Reset";
			this.btnReset.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnReset.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnReset.ForeColor = System.Drawing.Color.White;
			this.btnReset.Image = PLCSketch.Properties.Resources.resetgraph1;
			resources.ApplyResources (this.btnReset, "btnReset");
			this.btnReset.Name = "btnReset";
			this.btnReset.Radius = 8;
			this.help.SetShowHelp(this.btnReset, ((bool) (resources.GetObject ("btnReset.ShowHelp"))));
			this.btnReset.TrasparentColor = System.Drawing.Color.Purple;
			this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
			// 
			// btnOK
			// 
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb (192, 192, 255);
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb (0, 0, 192);
			this.btnOK.Caption = "Ok";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.btnOK.Image = PLCSketch.Properties.Resources.check;
			resources.ApplyResources (this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.help.SetShowHelp(this.btnOK, ((bool) (resources.GetObject ("btnOK.ShowHelp"))));
			this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb (192, 192, 255);
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb (0, 0, 192);
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.btnCancel.Image = PLCSketch.Properties.Resources.croce2;
			resources.ApplyResources (this.btnCancel, "btnCancel");
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.help.SetShowHelp(this.btnCancel, ((bool) (resources.GetObject ("btnCancel.ShowHelp"))));
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// UISetDataLogger
			// 
			resources.ApplyResources (this, "$this");
			this.BackColor = System.Drawing.Color.White;
			this.Controls.Add (this.panBottom);
			this.Controls.Add (this.lblX5);
			this.Controls.Add (this.lblX4);
			this.Controls.Add (this.lblX3);
			this.Controls.Add (this.lblX2);
			this.Controls.Add (this.cmbX5);
			this.Controls.Add (this.cmbX4);
			this.Controls.Add (this.cmbX3);
			this.Controls.Add (this.cmbX2);
			this.Controls.Add (this.lblX1);
			this.Controls.Add (this.cmbX1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.help.SetHelpKeyword(this, resources.GetString ("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator) (resources.GetObject ("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString ("$this.HelpString"));
			this.Name = "UISetDataLogger";
			this.help.SetShowHelp(this, ((bool) (resources.GetObject ("$this.ShowHelp"))));
			this.panBottom.ResumeLayout (false);
			this.ResumeLayout (false);

		}
		#endregion
		
		/// <summary>
		/// Writes each enabled pointer back in the layout the constructor read: the three low bytes
		/// of the selected variable's AbsoluteAddress, plus, for BIT pins, a mask byte 0x01
		/// &lt;&lt; Bit. Example: address 8208 with bit 2 becomes 0x10, 0x20, 0x00, 0x04. Only the
		/// low 24 bits of the address are kept.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Cambia cursore
				Cursor = Cursors.WaitCursor;
				Application.DoEvents ();
				// Held across all five writes so other users of the channel cannot interleave with
				// them. A failure partway through leaves the earlier pins already written.
				System.Threading.Monitor.Enter (App.MainForm.DebugSemaphore);

				// X1
				if (m_block.Pointer1)
				{
					// With nothing selected, SelectedItem is null and this cast's member access
					// throws NullReferenceException, handled at the end of the method.
					int ar = ((Variable) cmbX1.SelectedItem).AbsoluteAddress;
					int br = ((Variable) cmbX1.SelectedItem).Bit;
					if (m_block.XType1 == RalroVio.Controls.Pin.Types.BIT)
					{
						byte [] wdata = new byte [4];
						byte [] temp = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						// For Bit values 0 to 7, the shifted value fits in one byte and sets
						// exactly one bit.
						wdata [3] = (byte) (0x01 << br);
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X1").AbsoluteAddress, wdata);
					}
					else
					{
						byte [] wdata = new byte [3];
						byte [] temp  = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X1").AbsoluteAddress, wdata);
					}
				}
				// X2
				if (m_block.Pointer2)
				{
					int ar = ((Variable) cmbX2.SelectedItem).AbsoluteAddress;
					int br = ((Variable) cmbX2.SelectedItem).Bit;
					if (m_block.XType2 == RalroVio.Controls.Pin.Types.BIT)
					{
						byte [] wdata = new byte [4];
						byte []temp = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						wdata [3] = (byte) (0x01 << br);
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X2").AbsoluteAddress, wdata);
					}
					else
					{
						byte [] wdata = new byte [3];
						byte [] temp  = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X2").AbsoluteAddress, wdata);
					}
				}
				// X3
				if (m_block.Pointer3)
				{
					int ar = ((Variable) cmbX3.SelectedItem).AbsoluteAddress;
					int br = ((Variable) cmbX3.SelectedItem).Bit;
					if (m_block.XType3 == RalroVio.Controls.Pin.Types.BIT)
					{
						byte [] wdata = new byte [4];
						byte [] temp = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						wdata [3] = (byte) (0x01 << br);
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X3").AbsoluteAddress, wdata);
					}
					else
					{
						byte [] wdata = new byte [3];
						byte [] temp  = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X3").AbsoluteAddress, wdata);
					}
				}
				// X4
				if (m_block.Pointer4)
				{
					int ar = ((Variable) cmbX4.SelectedItem).AbsoluteAddress;
					int br = ((Variable) cmbX4.SelectedItem).Bit;
					if (m_block.XType4 == RalroVio.Controls.Pin.Types.BIT)
					{
						byte [] wdata = new byte [4];
						byte [] temp = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						wdata [3] = (byte) (0x01 << br);
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X4").AbsoluteAddress, wdata);
					}
					else
					{
						byte [] wdata = new byte [3];
						byte [] temp  = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X4").AbsoluteAddress, wdata);
					}
				}
				// X5
				if (m_block.Pointer5)
				{
					int ar = ((Variable) cmbX5.SelectedItem).AbsoluteAddress;
					int br = ((Variable) cmbX5.SelectedItem).Bit;
					if (m_block.XType5 == RalroVio.Controls.Pin.Types.BIT)
					{
						byte [] wdata = new byte [4];
						byte [] temp = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						wdata [3] = (byte) (0x01 << br);
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X5").AbsoluteAddress, wdata);
					}
					else
					{
						byte [] wdata = new byte [3];
						byte [] temp  = BitConverter.GetBytes (ar);
						wdata [0] = temp [0];
						wdata [1] = temp [1];
						wdata [2] = temp [2];
						App.Channel.WriteRam (m_plc.Code, m_block.GetPin("X5").AbsoluteAddress, wdata);
					}
				}
				
				// Reached only when every write succeeded, so only then does this handler set
				// DialogResult to OK.
				System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
				// Chiudi
				DialogResult = System.Windows.Forms.DialogResult.OK;
			}
			catch (LorleLor.IO.IOException)
			{
				// Releases the lock held by the failed write and shows the error. The handler does
				// not set DialogResult here, so the user can change the selection and retry.
				System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
				MessageBox.Show (App.Resources.GetString ("MESSAGE_WRITETRACKSFAILED"), App.Resources.GetString ("MESSAGE_CAPTION_GRAPH"), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			catch (NullReferenceException)
			{
				// Releases the lock and restores the cursor before rethrowing, so an empty
				// selection does not leave the semaphore held.
				System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
				Cursor = Cursors.Arrow;
				throw;
			}
			// Also reached after an IOException, restoring the cursor on that path.
			Cursor = Cursors.Arrow;
		}

		/// <summary>
		/// Only sets DialogResult to Cancel; nothing is written to the PLC.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = System.Windows.Forms.DialogResult.Cancel;
		}

		private void btnReset_Click(object sender, System.EventArgs e)
		{
			// The answer is asked first, and the wait cursor is shown whichever answer is given.
			DialogResult res = MessageBox.Show (App.Resources.GetString ("QUESTION_RESETGRAPH"), App.Resources.GetString ("MESSAGE_CAPTION_GRAPH"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			// Cambia cursore
			Cursor = Cursors.WaitCursor;
			Application.DoEvents();
			if (res == DialogResult.Yes)
			{
				try
				{
					// Reset grafica
					Pin clr = m_block.GetPin ("CLR");
					// A block without a CLR pin makes the reset do nothing.
					if (clr != null)
					{
						System.Threading.Monitor.Enter (App.MainForm.DebugSemaphore);
						// Sets the CLR bit, releases the lock while waiting, then clears the bit,
						// so the PLC keeps it set for about two program cycles while other channel
						// users can still run. Example: a CycleTime of 50 gives a 100 ms wait.
						App.Channel.SRBitMemory (m_plc.Code, clr.AbsoluteAddress, clr.Bit, true);
						System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
						System.Threading.Thread.Sleep (m_scheduling * 2);
						Application.DoEvents();
						System.Threading.Monitor.Enter (App.MainForm.DebugSemaphore);
						App.Channel.SRBitMemory (m_plc.Code, clr.AbsoluteAddress, clr.Bit, false);
						System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
					}
				}
				catch (LorleLor.IO.IOException)
				{
					// Releases the lock held by the failing SRBitMemory call and reports that the
					// reset failed.
					System.Threading.Monitor.Exit (App.MainForm.DebugSemaphore);
					MessageBox.Show (App.Resources.GetString ("MESSAGE_RESETGRAPHFAILED"), App.Resources.GetString ("MESSAGE_CAPTION_GRAPH"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			}
			Cursor = Cursors.Arrow;
		}

		/// <summary>
		/// Builds one track descriptor for each logged input, up to VarCount. Each descriptor
		/// starts from its pin's text, formula, digits, units and type; for pointer pins the
		/// selected variable's values replace these. Colours then go to the tracks in order from an
		/// eight-entry table, so tracks 1 to 5 get blue, red, orange, green and light green.
		/// </summary>
		private void btnGraph_Click (object sender, System.EventArgs e)
		{
			// Definisci i colori
			System.Drawing.Color [] colors = new Color [] { Color.Blue, Color.Red, Color.Orange, Color.Green, Color.LightGreen, Color.Yellow, Color.White, Color.Brown };
			// Elenco selezioni
			List<DataLoggers.DataLogger.TrackDescriptor> selections = new List<DataLoggers.DataLogger.TrackDescriptor>(5);

			// X1
			if (m_block.VarCount >= 1)
			{
				// Crea oggetto
				DataLoggers.DataLogger.TrackDescriptor desc = new DataLoggers.DataLogger.TrackDescriptor();
				// Valorizza con il primitivo
				RalroVio.Controls.Pin   pin = m_block.GetPin ("X1");
				desc.Name    = pin.Text;
				desc.Formula = pin.Formula;
				// The number of decimal places comes from pin.Digits. For example, Digits 2 gives
				// "{0:0.00}", and Digits 0 gives "{0:0.}".
				desc.Format  = "{0:0." + new String ('0', pin.Digits) + "}";
				desc.EU      = pin.EU;
				desc.Type    = Pin.TypeName(pin.Type);
				// Override se selezionato
				if (m_block.Pointer1)
				{
					// Remark is set only on this path; descriptors for non-pointer pins keep
					// whatever TrackDescriptor starts with.
					desc.Name    = ((Variable) cmbX1.SelectedItem).Name;
					desc.Remark  = ((Variable) cmbX1.SelectedItem).Remark;
					desc.Format  = ((Variable) cmbX1.SelectedItem).Format;
					desc.Formula = ((Variable) cmbX1.SelectedItem).Formula;
					desc.EU      = ((Variable) cmbX1.SelectedItem).EU;
					desc.Type    = Pin.TypeName(((Variable) cmbX1.SelectedItem).Type);
				}
				// Aggiungi
				selections.Add (desc);
			}
			// X2
			if (m_block.VarCount >= 2)
			{
				// Crea oggetto
				DataLoggers.DataLogger.TrackDescriptor desc = new DataLoggers.DataLogger.TrackDescriptor();
				// Valorizza con il primitivo
				RalroVio.Controls.Pin   pin = m_block.GetPin ("X2");
				desc.Name    = pin.Text;
				desc.Formula = pin.Formula;
				desc.Format  = "{0:0." + new String ('0', pin.Digits) + "}";
				desc.EU      = pin.EU;
				desc.Type    = Pin.TypeName(pin.Type);
				// Override se selezionato
				if (m_block.Pointer2)
				{
					desc.Name    = ((Variable) cmbX2.SelectedItem).Name;
					desc.Remark  = ((Variable) cmbX2.SelectedItem).Remark;
					desc.Format  = ((Variable) cmbX2.SelectedItem).Format;
					desc.Formula = ((Variable) cmbX2.SelectedItem).Formula;
					desc.EU      = ((Variable) cmbX2.SelectedItem).EU;
					desc.Type    = Pin.TypeName(((Variable) cmbX2.SelectedItem).Type);
				}
				// Aggiungi
				selections.Add (desc);
			}
			// X3
			if (m_block.VarCount >= 3)
			{
				// Crea oggetto
				DataLoggers.DataLogger.TrackDescriptor desc = new DataLoggers.DataLogger.TrackDescriptor();
				// Valorizza con il primitivo
				RalroVio.Controls.Pin   pin = m_block.GetPin ("X3");
				desc.Name    = pin.Text;
				desc.Formula = pin.Formula;
				desc.Format  = "{0:0." + new String ('0', pin.Digits) + "}";
				desc.EU      = pin.EU;
				desc.Type    = Pin.TypeName(pin.Type);
				// Override se selezionato
				if (m_block.Pointer3)
				{
					desc.Name    = ((Variable) cmbX3.SelectedItem).Name;
					desc.Remark  = ((Variable) cmbX3.SelectedItem).Remark;
					desc.Format  = ((Variable) cmbX3.SelectedItem).Format;
					desc.Formula = ((Variable) cmbX3.SelectedItem).Formula;
					desc.EU      = ((Variable) cmbX3.SelectedItem).EU;
					desc.Type    = Pin.TypeName(((Variable) cmbX3.SelectedItem).Type);
				}
				// Aggiungi
				selections.Add (desc);
			}
			// X4
			if (m_block.VarCount >= 4)
			{
				// Crea oggetto
				DataLoggers.DataLogger.TrackDescriptor desc = new DataLoggers.DataLogger.TrackDescriptor();
				// Valorizza con il primitivo
				RalroVio.Controls.Pin   pin = m_block.GetPin ("X4");
				desc.Name    = pin.Text;
				desc.Formula = pin.Formula;
				desc.Format  = "{0:0." + new String ('0', pin.Digits) + "}";
				desc.EU      = pin.EU;
				desc.Type    = Pin.TypeName(pin.Type);
				// Override se selezionato
				if (m_block.Pointer4)
				{
					desc.Name    = ((Variable) cmbX4.SelectedItem).Name;
					desc.Remark  = ((Variable) cmbX4.SelectedItem).Remark;
					desc.Format  = ((Variable) cmbX4.SelectedItem).Format;
					desc.Formula = ((Variable) cmbX4.SelectedItem).Formula;
					desc.EU      = ((Variable) cmbX4.SelectedItem).EU;
					desc.Type    = Pin.TypeName(((Variable) cmbX4.SelectedItem).Type);
				}
				// Aggiungi
				selections.Add (desc);
			}
			// X5
			if (m_block.VarCount >= 5)
			{
				// Crea oggetto
				DataLoggers.DataLogger.TrackDescriptor desc = new DataLoggers.DataLogger.TrackDescriptor();
				// Valorizza con il primitivo
				RalroVio.Controls.Pin   pin = m_block.GetPin ("X5");
				desc.Name    = pin.Text;
				desc.Formula = pin.Formula;
				desc.Format  = "{0:0." + new String ('0', pin.Digits) + "}";
				desc.EU      = pin.EU;
				desc.Type    = Pin.TypeName(pin.Type);
				// Override se selezionato
				if (m_block.Pointer5)
				{
					desc.Name    = ((Variable) cmbX5.SelectedItem).Name;
					desc.Remark  = ((Variable) cmbX5.SelectedItem).Remark;
					desc.Format  = ((Variable) cmbX5.SelectedItem).Format;
					desc.Formula = ((Variable) cmbX5.SelectedItem).Formula;
					desc.EU      = ((Variable) cmbX5.SelectedItem).EU;
					desc.Type    = Pin.TypeName(((Variable) cmbX5.SelectedItem).Type);
				}
				// Aggiungi
				selections.Add (desc);
			}
			// Colori
			for (int i = 0; i < selections.Count; i++)
				selections [i].Color = colors [i];

			// Log
			DataLoggers.DataLogger dl = new DataLoggers.DataLogger (m_block.TisDateTime, selections);
			// The logger reads its samples starting at the block's AddressY.
			dl.DataAddress = m_block.AddressY;
			// The index location is taken 4 bytes past the primitive module's
			// BackupWorkingBufferAddress.
			dl.IndexAddress = m_block.PrimitiveModule.BackupWorkingBufferAddress + 4;
			// ArrayLen gives the logger's Size.
			dl.Size = m_block.ArrayLen;
			// PLCCode is taken from the block's own PLC rather than m_plc.
			dl.PLCCode = m_block.GetPLC().Code;

			// Comunicatore COM
			SerialCom com = new SerialCom (App.Channel, App.MainForm.DebugSemaphore);
			// Form grafico
			DataLoggers.UIDataLogger form = new DataLoggers.UIDataLogger (dl, com);
			// The graph window is an MDI child of the main form. Its SerialCom wraps the same
			// App.Channel and DebugSemaphore, so the window's reads are serialized with every
			// other locked access to the channel.
			form.MdiParent = App.MainForm;

			// Mosta form
			form.Show();
			// The graph window stays open after this dialog sets DialogResult to OK and closes.
			form.Activate();

			// Chiudi
			DialogResult = System.Windows.Forms.DialogResult.OK;
		}
	}
}
