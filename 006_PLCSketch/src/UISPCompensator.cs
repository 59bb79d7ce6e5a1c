/*
 * Edits the seven X/Y point pairs of a CompensatorBlock in units picked per axis, with one
 * pin-type decision for both axes. The constructor tests only the X pin for INTERNAL_ANALOG, gives
 * both combos the same unit list, then attaches cmbEU_SelectIndexChanged and calls it once to
 * resolve m_euX and m_euY and run FillData. FillData shows raw values through FormulaY;
 * btnOK_Click converts typed values back through FormulaYInv, checks them against one raw range
 * taken from XYType, and on a rejection puts back the block's ranges and setpoint buffer.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using LorleLor.Math;
using RalroVio.Controls;

namespace PLCSketch {
	/// <summary>
	/// Dialog for editing the points of a compensator block.
	/// </summary>
	public class UISPCompensator : Form {
		#region Form Controls 

		#region CONSTRUCTORS


		/// <summary>
		/// Builds only the controls; m_block stays null and no combo handler is attached.
		/// </summary>
		public UISPCompensator() {
			InitializeComponent();
		}

		/// <summary>
		/// The combos are filled and their selection set before the change handler is attached, so
		/// the setters' events never reach it; the explicit call at the end fills the fields.
		/// </summary>
		public UISPCompensator(CompensatorBlock block) {
			InitializeComponent();
			
			// Every handler reads this block, so it is stored before any of them can run.
			m_block = block;

			// Set help topic for this dialog...
			help.SetHelpKeyword(this, block.Help3);

			// Ranges already added; one set serves both combos because they receive identical
			// items.
			ListDictionary write = new ListDictionary();
			
			// Add from golbal EUs
			cmbEUX.Clear();
			// Both combos are cleared before the shared list is rebuilt.
			cmbEUY.Clear();
			// Only the X pin type is tested, and the result decides the lists of both axes.
			if (m_block.GetPin("X").Type == Pin.Types.INTERNAL_ANALOG) {
				// For Analogs
				foreach (EU eu in App.EUs) {
					// Get current EU
					if (eu.Range == m_block.EURangeX)
						m_euX = eu;
					// No null check, so for each axis the last EU with the block's range wins
					// here, while the handler later takes the first.
					if (eu.Range == m_block.EURangeY)
						m_euY = eu;
						
					// Add if not alredy added
					if (!write.Contains(eu.Range)) {
						// The same item goes into both combos, so X and Y always offer the same
						// ranges.
						cmbEUX.AddItem(eu.Range, eu.GetRangeDescription());
						cmbEUY.AddItem(eu.Range, eu.GetRangeDescription());
						// Keyed by range, so a second EU with the same range is skipped.
						write.Add(eu.Range, eu);
					}
				}
				// Select Current EU
				try {
					// An exception from the setter is swallowed and both units fall back to the
					// first EU in App.EUs; the handler call at the end replaces both.
					cmbEUX.SelectedItem = m_block.EURangeX;
				} catch {
					m_euX = (EU)App.EUs[0];
					m_euY = (EU)App.EUs[0];
				}

				try {
					// The Y selection is tried even when the X one failed.
					cmbEUY.SelectedItem = m_block.EURangeY;
				} catch {
					m_euX = (EU)App.EUs[0];
					m_euY = (EU)App.EUs[0];
				}
			}
			else {
				// For Numbers

				// Create Number...
				m_euNumber = new EU();
				// FormulaY and FormulaYInv both return Me, so the number unit shows the raw value
				// as it is.
				m_euNumber.Range = EU.Ranges.VNUMBER;
				m_euNumber.ID = 10002;
				m_euNumber.FormulaY = "Me";
				m_euNumber.FormulaYInv = "Me";
				m_euNumber.Name = "";
				m_euNumber.UnitX = "V";
				m_euNumber.UnitY = "";
				m_euNumber.FormatX = "{0:0.000}";
				m_euNumber.FormatY = "{0:0.00}";
				m_euNumber.MinXValue = 0;
				m_euNumber.MaxXValue = 10;

				// Add to Combos
				cmbEUX.AddItem(m_euNumber.Range, m_euNumber.GetRangeDescription());
				// Both combos offer the number unit first.
				cmbEUY.AddItem(m_euNumber.Range, m_euNumber.GetRangeDescription());

				// Current
				if (m_euNumber.Range == m_block.EURangeX) 
					m_euX = m_euNumber;
				// This early pick is replaced when the handler runs at the end of the constructor.
				if (m_euNumber.Range == m_block.EURangeY)
					m_euY = m_euNumber;


				// Create Number...
				m_euPercentual = new EU();
				// Percent unit: raw 65535 shows as 65535/655.35 = 100, and a typed 50 becomes 50 ×
				// 655.35 = 32767.5 raw.
				m_euPercentual.Range = EU.Ranges.VPERCENTUAL;
				m_euPercentual.ID = 10003;
				m_euPercentual.FormulaY = "Me/655.35";
				m_euPercentual.FormulaYInv = "Me*655.35";
				m_euPercentual.Name = "";
				m_euPercentual.UnitX = "V";
				m_euPercentual.UnitY = "%";
				m_euPercentual.FormatX = "{0:0.000}";
				m_euPercentual.FormatY = "{0:0.00}";
				m_euPercentual.MinXValue = 0;
				m_euPercentual.MaxXValue = 10;


				// Add to Combos
				cmbEUX.AddItem(m_euPercentual.Range, m_euPercentual.GetRangeDescription());
				// Both combos end with the same two items.
				cmbEUY.AddItem(m_euPercentual.Range, m_euPercentual.GetRangeDescription());

				// Select Current EU
				try {
					cmbEUX.SelectedItem = m_block.EURangeX;
				} catch {
					// A failed X selection sets both units to the number unit.
					m_euX = m_euNumber;
					m_euY = m_euNumber;
				}

				try {
					cmbEUY.SelectedItem = m_block.EURangeY;
				} catch {
					// A failed Y selection does the same.
					m_euX = m_euNumber;
					m_euY = m_euNumber;
				}
				// Fix Current EUs
				if ((EU.Ranges)cmbEUX.SelectedItem == EU.Ranges.VPERCENTUAL)
					m_euX = m_euPercentual;
				// Each axis is resolved from its own combo after the setters, so the units match
				// what the combos actually show.
				if ((EU.Ranges)cmbEUY.SelectedItem == EU.Ranges.VPERCENTUAL)
					m_euY = m_euPercentual;
				if ((EU.Ranges)cmbEUX.SelectedItem == EU.Ranges.VNUMBER)
					m_euX = m_euNumber;
				if ((EU.Ranges)cmbEUY.SelectedItem == EU.Ranges.VNUMBER)
					m_euY = m_euNumber;
			}

			// The set is a local and is unused after this point.
			write.Clear();
			
			// One handler on both combos; a change on either re-resolves both units and refreshes
			// all fields.
			cmbEUX.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbEU_SelectIndexChanged);
			cmbEUY.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbEU_SelectIndexChanged);
			// The handler reads neither argument; this call does the first fill from the block.
			cmbEU_SelectIndexChanged(null, null);
		}
		#endregion

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			// components holds the tooltip; the child controls are disposed by base.Dispose
			// through the Controls collection.
			if (disposing ) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region CONTROLS DEFINITION

		#region VARIABLES
		#region Component Designer generated code
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Block being edited; btnOK_Click writes ranges and raw points into it and restores them
		/// on a rejection.
		/// </summary>
		protected CompensatorBlock m_block;

		// Rappresenta l'EU numerica.... (Analogica...)
		protected EU m_euX;
		/// <summary>
		/// Unit for the Y fields; cmbEU_SelectIndexChanged sets it last, replacing the
		/// constructor's choice.
		/// </summary>
		protected EU m_euY;
		/// <summary>
		/// Built only for a non-analog X pin, and read only on non-analog branches.
		/// </summary>
		protected EU m_euPercentual;
		/// <summary>
		/// Pass-through unit whose formulas both return Me, built under the same condition as
		/// m_euPercentual.
		/// </summary>
		protected EU m_euNumber;

		protected System.Windows.Forms.ToolTip tlt;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		private System.Windows.Forms.Label label2;
		/// <summary>
		/// Public, and given the block's Help3 keyword by the block constructor.
		/// </summary>
		public System.Windows.Forms.HelpProvider help;
		protected RalroVio.Controls.ExTextBox txtXp1;
		private RalroVio.Controls.SelectBox cmbEUX;
		protected RalroVio.Controls.ExTextBox txtYp1;
		private RalroVio.Controls.SelectBox cmbEUY;
		private System.Windows.Forms.Label label1;
		protected RalroVio.Controls.ExTextBox txtYp2;
		protected RalroVio.Controls.ExTextBox txtXp2;
		protected RalroVio.Controls.ExTextBox txtYp3;
		protected RalroVio.Controls.ExTextBox txtXp3;
		protected RalroVio.Controls.ExTextBox txtYp4;
		protected RalroVio.Controls.ExTextBox txtXp4;
		protected RalroVio.Controls.ExTextBox txtYp5;
		protected RalroVio.Controls.ExTextBox txtXp5;
		private System.Windows.Forms.Label lblXp1;
		private System.Windows.Forms.Label lblYp1;
		private System.Windows.Forms.Label lblYp2;
		private System.Windows.Forms.Label lblXp2;
		private System.Windows.Forms.Label lblYp3;
		private System.Windows.Forms.Label lblXp3;
		private System.Windows.Forms.Label lblYp4;
		private System.Windows.Forms.Label lblXp4;
		private System.Windows.Forms.Label lblYp5;
		private System.Windows.Forms.Label lblXp5;
		protected RalroVio.Controls.ExTextBox txtYp7;
		protected RalroVio.Controls.ExTextBox txtXp7;
		protected RalroVio.Controls.ExTextBox txtYp6;
		protected RalroVio.Controls.ExTextBox txtXp6;
		private System.Windows.Forms.Label lblYp7;
		private System.Windows.Forms.Label lblXp7;
		private System.Windows.Forms.Label lblYp6;
		private System.Windows.Forms.Label lblXp6;

		#endregion
		#endregion
		#endregion

		#endregion

		#region PRIVATE METHODS

		#region EVENT HANDLERS
		#region MAIN BUTTONS
		/// <summary>
		/// Writes the fourteen entered values back to the block, converting each from the chosen
		/// unit to a raw value with the unit's inverse formula. Values are written one at a time, X
		/// before Y, for points 1 to 7. The first value out of range stops the method and takes the
		/// focus. The unit ranges and the values the block had before are then put back.
		/// DialogResult is set only after all fourteen values pass.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
			// Update Block
			double n;
			// maxValue and minValue are the one raw range for both axes; minY and maxY hold only
			// the message limits in a failing branch.
			double maxValue;
			double minValue;
			double maxY;
			double minY;

			string valueDescription;
			// One flag for both axes, so X and Y are both written as signed or both as unsigned.
			bool analog;

			// Get EUs selected
			EU eux = null;
			EU euy = null;

			EU.Ranges euXr = (EU.Ranges)cmbEUX.SelectedItem;
			EU.Ranges euYr = (EU.Ranges)cmbEUY.SelectedItem;

			// Get Max-Min Y rages
			if (m_block.XYType == Pin.Types.INTERNAL_ANALOG) {
				// Y is analog
				maxValue = 32767;
				// Analog range is symmetric, -32767 to 32767, so a raw -32768 is rejected;
				// otherwise 0 to 65535.
				minValue = -32767;
				analog = true;
			} else {
				// Y is number
				maxValue = 65535;
				minValue = 0;
				analog = false;
			}


			if (analog) {
				foreach (EU tEU in App.EUs) {
					// The null guards make this first-wins for each axis; the loop runs over all
					// of App.EUs.
					if (eux == null && euXr == tEU.Range)
						eux = tEU;
					if (euy == null && euYr == tEU.Range)
						euy = tEU;
				}
			} else {
				// Non-analog: only the two local units can match, and any other range leaves the
				// unit null.
				if (euXr == m_euNumber.Range)
					eux = m_euNumber;
				if (euYr == m_euNumber.Range)
					euy = m_euNumber;
				if (euXr == m_euPercentual.Range)
					eux = m_euPercentual;
				if (euYr == m_euPercentual.Range)
					euy = m_euPercentual;
			}

			// Returns without a message and without touching the block when either axis has no
			// unit.
			if (eux == null || euy == null)
				return;

			// Set EUs
			byte[] setpoints = (byte[])m_block.PrimitiveModule.DefaultSetpointBuffer.Clone();
			// A byte copy of the setpoint buffer and the old ranges are kept before anything is
			// written.
			EU.Ranges oldX = m_block.EURangeX, oldY = m_block.EURangeY;
			m_block.EURangeX = eux.Range;
			m_block.EURangeY = euy.Range;

			// One parser for all fourteen fields; only Me changes.
			DoubleParser parser = new DoubleParser();
			parser.AddVariable("Me", 0);

			// Xp1:
			valueDescription = "Xp1";
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp1.Value));
			// For percent, a typed 12.3 becomes 12.3 × 655.35 = 8060.805 raw.
			n = parser.Evaluate(eux.FormulaYInv);
			// A NaN from the formula fails both comparisons and takes the rejection branch.
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp1 = Convert.ToInt16(n);
				else
					m_block.UXp1 = Convert.ToUInt16(n);
			} else {
				// The raw limits go through FormulaY for the message: for percent on a non-analog
				// block, 0 and 100.
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp1.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				// CopyTo writes the saved bytes back into the existing buffer array from index 0.
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp1:
			valueDescription = "Yp1";
			// Y uses the same limits and the same analog flag as X.
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp1.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp1 = Convert.ToInt16(n);
				else
					m_block.UYp1 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp1.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Xp2:
			valueDescription = "Xp2";
			// Points 2 to 7 repeat the same check; minValue and maxValue are never overwritten, so
			// every field sees the same range.
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp2.Value));
			n = parser.Evaluate(eux.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp2 = Convert.ToInt16(n);
				else
					m_block.UXp2 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp2.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp2:
			valueDescription = "Yp2";
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp2.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp2 = Convert.ToInt16(n);
				else
					m_block.UYp2 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp2.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Xp3:
			valueDescription = "Xp3";
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp3.Value));
			n = parser.Evaluate(eux.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp3 = Convert.ToInt16(n);
				else
					m_block.UXp3 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp3.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp3:
			valueDescription = "Yp3";
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp3.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp3 = Convert.ToInt16(n);
				else
					m_block.UYp3 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp3.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Xp4:
			valueDescription = "Xp4";
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp4.Value));
			n = parser.Evaluate(eux.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp4 = Convert.ToInt16(n);
				else
					m_block.UXp4 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp4.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp4:
			valueDescription = "Yp4";
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp4.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp4 = Convert.ToInt16(n);
				else
					m_block.UYp4 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp4.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Xp5:
			valueDescription = "Xp5";
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp5.Value));
			n = parser.Evaluate(eux.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp5 = Convert.ToInt16(n);
				else
					m_block.UXp5 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp5.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp5:
			valueDescription = "Yp5";
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp5.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp5= Convert.ToInt16(n);
				else
					m_block.UYp5 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp5.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Xp6:
			valueDescription = "Xp6";
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp6.Value));
			n = parser.Evaluate(eux.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp6 = Convert.ToInt16(n);
				else
					m_block.UXp6 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp6.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp6:
			valueDescription = "Yp6";
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp6.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp6 = Convert.ToInt16(n);
				else
					m_block.UYp6 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp6.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}


			// Xp7:
			valueDescription = "Xp7";
			parser.SetVariableValue("Me", Convert.ToDouble(txtXp7.Value));
			n = parser.Evaluate(eux.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Xp7 = Convert.ToInt16(n);
				else
					m_block.UXp7 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(eux.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(eux.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + eux.UnitY, maxY.ToString() + " " + eux.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtXp7.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Yp7:
			valueDescription = "Yp7";
			parser.SetVariableValue("Me", Convert.ToDouble(txtYp7.Value));
			n = parser.Evaluate(euy.FormulaYInv);
			if (n >= minValue && n <= maxValue) {
				// Ok...
				if (analog)
					m_block.Yp7 = Convert.ToInt16(n);
				else
					m_block.UYp7 = Convert.ToUInt16(n);
			} else {
				parser.SetVariableValue("Me", minValue);
				minY = parser.Evaluate(euy.FormulaY);
				parser.SetVariableValue("Me", maxValue);
				maxY = parser.Evaluate(euy.FormulaY);
				MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_DEFAULTSETPOINT_SP_OUTOFRANGE"), valueDescription, minY.ToString() + " " + euy.UnitY, maxY.ToString() + " " + euy.UnitY), App.Resources.GetString("MESSAGE_CAPTION_DEFAULTSETPOINT"), MessageBoxButtons.OK, MessageBoxIcon.Error); 
				txtYp7.Focus();
				m_block.EURangeX = oldX;
				m_block.EURangeY = oldY;
				setpoints.CopyTo(m_block.PrimitiveModule.DefaultSetpointBuffer, 0);
				return;
			}

			// Reached only when all fourteen values passed; DialogResult closes a form shown with
			// ShowDialog.
			DialogResult = DialogResult.OK;

		}
		private void btnCancel_Click(object sender, System.EventArgs e) {
			// Nothing is written to the block on cancel.
			DialogResult = DialogResult.Cancel;
		}
		#endregion

		#endregion

		#region FILL DATA GRID
		/// <summary>
		/// Refreshes all fields and labels from the block's raw values, replacing any unsaved text
		/// whenever either combo changes.
		/// </summary>
		private void FillData() {
			bool analog;
						

			// Set Filters
			if (m_block.GetPin("X").Type == Pin.Types.INTERNAL_ANALOG) {
				// The X pin type decides the filter and the raw properties for both axes.
				analog = true;
				// Analog boxes get the NEGATIVE flag and the others FLOAT; all fourteen boxes
				// share one filter.
				txtXp1.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtXp2.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtXp3.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtXp4.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtXp5.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtXp6.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtXp7.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp1.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp2.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp3.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp4.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp5.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp6.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
				txtYp7.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.NEGATIVE | ExTextBox.Filters.DISALLOWED;
			} else {
				analog = false;
				txtXp1.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtXp2.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtXp3.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtXp4.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtXp5.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtXp6.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtXp7.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp1.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp2.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp3.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp4.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp5.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp6.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
				txtYp7.Filter = ExTextBox.Filters.INTEGER | ExTextBox.Filters.FLOAT | ExTextBox.Filters.DISALLOWED;
			}

			// One parser for all fourteen conversions.
			DoubleParser parser = new DoubleParser();
			parser.AddVariable("Me", 0);

			// An analog block reads the signed property and any other the unsigned one, the same
			// split btnOK_Click uses when writing.
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp1));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp1));
			// Cast to float, then formatted with FormatY; raw 32768 in percent gives 50.0008 and
			// shows as 50.00.
			txtXp1.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			// The label carries the unit, for example "Xp1 (%)"; the number unit has an empty
			// UnitY, giving "Xp1 ()".
			lblXp1.Text = "Xp1 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp1));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp1));
			// Y values use m_euY but the same analog flag as X.
			txtYp1.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp1.Text = "Yp1 (" + m_euY.UnitY + ")";

			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp2));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp2));
			txtXp2.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			lblXp2.Text = "Xp2 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp2));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp2));
			txtYp2.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp2.Text = "Yp2 (" + m_euY.UnitY + ")";

			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp3));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp3));
			txtXp3.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			lblXp3.Text = "Xp3 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp3));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp3));
			txtYp3.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp3.Text = "Yp3 (" + m_euY.UnitY + ")";

			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp4));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp4));
			txtXp4.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			lblXp4.Text = "Xp4 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp4));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp4));
			txtYp4.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp4.Text = "Yp4 (" + m_euY.UnitY + ")";

			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp5));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp5));
			txtXp5.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			lblXp5.Text = "Xp5 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp5));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp5));
			txtYp5.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp5.Text = "Yp5 (" + m_euY.UnitY + ")";


			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp6));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp6));
			txtXp6.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			lblXp6.Text = "Xp6 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp6));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp6));
			txtYp6.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp6.Text = "Yp6 (" + m_euY.UnitY + ")";

			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Xp7));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UXp7));
			txtXp7.Text = string.Format(m_euX.FormatY, (float)(parser.Evaluate(m_euX.FormulaY)));
			lblXp7.Text = "Xp7 (" + m_euX.UnitY + ")";
			if (analog)
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.Yp7));
			else
				parser.SetVariableValue("Me", Convert.ToDouble(m_block.UYp7));
			txtYp7.Text = string.Format(m_euY.FormatY, (float)(parser.Evaluate(m_euY.FormulaY)));
			lblYp7.Text = "Yp7 (" + m_euY.UnitY + ")";
		}

		/// <summary>
		/// Resolves both units from the current selections, then calls FillData.
		/// </summary>
		private void cmbEU_SelectIndexChanged(object sender, System.EventArgs e) {
			EU.Ranges euXr = (EU.Ranges)cmbEUX.SelectedItem;
			EU.Ranges euYr = (EU.Ranges)cmbEUY.SelectedItem;

			// Cleared first, so a unit from the previous selection is never kept when nothing
			// matches.
			m_euX = null;
			m_euY = null;

			// The null guards keep the first EU with each range, and the loop stops once both axes
			// have one.
			if (m_block.XYType == Pin.Types.INTERNAL_ANALOG) {
				foreach (EU tEU in App.EUs) {
					if (m_euX == null && tEU.Range == euXr)
						m_euX = tEU;
					if (m_euY == null && tEU.Range == euYr)
						m_euY = tEU;
					if (m_euX != null && m_euY != null)
						break;
				}
			} else {
				// Non-analog: only the two local units can match.
				if (euXr == m_euPercentual.Range)
					m_euX = m_euPercentual;
				if (euYr == m_euPercentual.Range)
					m_euY = m_euPercentual;

				if (euXr == m_euNumber.Range)
					m_euX = m_euNumber;
				if (euYr == m_euNumber.Range)
					m_euY = m_euNumber;
			}
			// Runs on every change of either combo, so the shown values always follow the current
			// units.
			FillData();
		}

		#endregion

		#endregion

		/// <summary>
		/// Every localizable property, including position, size, text, tab order and ShowHelp, is
		/// read from resources; the OK and Cancel Click handlers are attached here.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UISPCompensator));
			this.txtXp1 = new RalroVio.Controls.ExTextBox();
			this.lblXp1 = new System.Windows.Forms.Label();
			this.tlt = new System.Windows.Forms.ToolTip(this.components);
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.label2 = new System.Windows.Forms.Label();
			this.cmbEUX = new RalroVio.Controls.SelectBox();
			this.txtYp1 = new RalroVio.Controls.ExTextBox();
			this.lblYp1 = new System.Windows.Forms.Label();
			this.cmbEUY = new RalroVio.Controls.SelectBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtYp2 = new RalroVio.Controls.ExTextBox();
			this.txtXp2 = new RalroVio.Controls.ExTextBox();
			this.lblYp2 = new System.Windows.Forms.Label();
			this.lblXp2 = new System.Windows.Forms.Label();
			this.txtYp3 = new RalroVio.Controls.ExTextBox();
			this.txtXp3 = new RalroVio.Controls.ExTextBox();
			this.lblYp3 = new System.Windows.Forms.Label();
			this.lblXp3 = new System.Windows.Forms.Label();
			this.txtYp4 = new RalroVio.Controls.ExTextBox();
			this.txtXp4 = new RalroVio.Controls.ExTextBox();
			this.lblYp4 = new System.Windows.Forms.Label();
			this.lblXp4 = new System.Windows.Forms.Label();
			this.txtYp5 = new RalroVio.Controls.ExTextBox();
			this.txtXp5 = new RalroVio.Controls.ExTextBox();
			this.lblYp5 = new System.Windows.Forms.Label();
			this.lblXp5 = new System.Windows.Forms.Label();
			this.help = new System.Windows.Forms.HelpProvider();
			this.txtYp7 = new RalroVio.Controls.ExTextBox();
			this.txtXp7 = new RalroVio.Controls.ExTextBox();
			this.txtYp6 = new RalroVio.Controls.ExTextBox();
			this.txtXp6 = new RalroVio.Controls.ExTextBox();
			this.lblYp7 = new System.Windows.Forms.Label();
			this.lblXp7 = new System.Windows.Forms.Label();
			this.lblYp6 = new System.Windows.Forms.Label();
			this.lblXp6 = new System.Windows.Forms.Label();
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtXp1
			// 
			this.txtXp1.AcceptsTab = true;
			this.txtXp1.AccessibleDescription = resources.GetString("txtXp1.AccessibleDescription");
			this.txtXp1.AccessibleName = resources.GetString("txtXp1.AccessibleName");
			this.txtXp1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp1.Anchor")));
			this.txtXp1.AutoSize = ((bool)(resources.GetObject("txtXp1.AutoSize")));
			this.txtXp1.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp1.BackgroundImage")));
			this.txtXp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp1.Dock")));
			this.txtXp1.Enabled = ((bool)(resources.GetObject("txtXp1.Enabled")));
			this.txtXp1.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp1.Font = ((System.Drawing.Font)(resources.GetObject("txtXp1.Font")));
			this.txtXp1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp1, resources.GetString("txtXp1.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp1.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp1, resources.GetString("txtXp1.HelpString"));
			this.txtXp1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp1.ImeMode")));
			this.txtXp1.Location = ((System.Drawing.Point)(resources.GetObject("txtXp1.Location")));
			this.txtXp1.MaxLength = ((int)(resources.GetObject("txtXp1.MaxLength")));
			this.txtXp1.Multiline = ((bool)(resources.GetObject("txtXp1.Multiline")));
			this.txtXp1.Name = "txtXp1";
			this.txtXp1.PasswordChar = ((char)(resources.GetObject("txtXp1.PasswordChar")));
			this.txtXp1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp1.RightToLeft")));
			this.txtXp1.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp1.ScrollBars")));
			this.help.SetShowHelp(this.txtXp1, ((bool)(resources.GetObject("txtXp1.ShowHelp"))));
			this.txtXp1.Size = ((System.Drawing.Size)(resources.GetObject("txtXp1.Size")));
			this.txtXp1.TabIndex = ((int)(resources.GetObject("txtXp1.TabIndex")));
			this.txtXp1.Text = resources.GetString("txtXp1.Text");
			this.txtXp1.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp1.TextAlign")));
			this.tlt.SetToolTip(this.txtXp1, resources.GetString("txtXp1.ToolTip"));
			this.txtXp1.Value = "";
			this.txtXp1.Visible = ((bool)(resources.GetObject("txtXp1.Visible")));
			this.txtXp1.WordWrap = ((bool)(resources.GetObject("txtXp1.WordWrap")));
			// 
			// lblXp1
			// 
			this.lblXp1.AccessibleDescription = resources.GetString("lblXp1.AccessibleDescription");
			this.lblXp1.AccessibleName = resources.GetString("lblXp1.AccessibleName");
			this.lblXp1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp1.Anchor")));
			this.lblXp1.AutoSize = ((bool)(resources.GetObject("lblXp1.AutoSize")));
			this.lblXp1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp1.Dock")));
			this.lblXp1.Enabled = ((bool)(resources.GetObject("lblXp1.Enabled")));
			this.lblXp1.Font = ((System.Drawing.Font)(resources.GetObject("lblXp1.Font")));
			this.help.SetHelpKeyword(this.lblXp1, resources.GetString("lblXp1.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp1.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp1, resources.GetString("lblXp1.HelpString"));
			this.lblXp1.Image = ((System.Drawing.Image)(resources.GetObject("lblXp1.Image")));
			this.lblXp1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp1.ImageAlign")));
			this.lblXp1.ImageIndex = ((int)(resources.GetObject("lblXp1.ImageIndex")));
			this.lblXp1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp1.ImeMode")));
			this.lblXp1.Location = ((System.Drawing.Point)(resources.GetObject("lblXp1.Location")));
			this.lblXp1.Name = "lblXp1";
			this.lblXp1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp1.RightToLeft")));
			this.help.SetShowHelp(this.lblXp1, ((bool)(resources.GetObject("lblXp1.ShowHelp"))));
			this.lblXp1.Size = ((System.Drawing.Size)(resources.GetObject("lblXp1.Size")));
			this.lblXp1.TabIndex = ((int)(resources.GetObject("lblXp1.TabIndex")));
			this.lblXp1.Text = resources.GetString("lblXp1.Text");
			this.lblXp1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp1.TextAlign")));
			this.tlt.SetToolTip(this.lblXp1, resources.GetString("lblXp1.ToolTip"));
			this.lblXp1.Visible = ((bool)(resources.GetObject("lblXp1.Visible")));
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
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			this.panBottom.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("panBottom.Dock")));
			this.panBottom.Enabled = ((bool)(resources.GetObject("panBottom.Enabled")));
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.Font = ((System.Drawing.Font)(resources.GetObject("panBottom.Font")));
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.help.SetHelpKeyword(this.panBottom, resources.GetString("panBottom.HelpKeyword"));
			this.help.SetHelpNavigator(this.panBottom, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("panBottom.HelpNavigator"))));
			this.help.SetHelpString(this.panBottom, resources.GetString("panBottom.HelpString"));
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("panBottom.ImeMode")));
			this.panBottom.Location = ((System.Drawing.Point)(resources.GetObject("panBottom.Location")));
			this.panBottom.Name = "panBottom";
			this.panBottom.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("panBottom.RightToLeft")));
			this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
			this.panBottom.Size = ((System.Drawing.Size)(resources.GetObject("panBottom.Size")));
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.TabIndex = ((int)(resources.GetObject("panBottom.TabIndex")));
			this.panBottom.Title = null;
			this.tlt.SetToolTip(this.panBottom, resources.GetString("panBottom.ToolTip"));
			this.panBottom.Visible = ((bool)(resources.GetObject("panBottom.Visible")));
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Bottom;
			// 
			// btnOK
			// 
			this.btnOK.AccessibleDescription = resources.GetString("btnOK.AccessibleDescription");
			this.btnOK.AccessibleName = resources.GetString("btnOK.AccessibleName");
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnOK.Anchor")));
			this.btnOK.AutoScroll = ((bool)(resources.GetObject("btnOK.AutoScroll")));
			this.btnOK.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnOK.AutoScrollMargin")));
			this.btnOK.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnOK.AutoScrollMinSize")));
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnOK.BackgroundImage")));
			this.btnOK.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnOK.Caption = "OK";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnOK.Dock")));
			this.btnOK.Enabled = ((bool)(resources.GetObject("btnOK.Enabled")));
			this.btnOK.Font = ((System.Drawing.Font)(resources.GetObject("btnOK.Font")));
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.help.SetHelpKeyword(this.btnOK, resources.GetString("btnOK.HelpKeyword"));
			this.help.SetHelpNavigator(this.btnOK, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("btnOK.HelpNavigator"))));
			this.help.SetHelpString(this.btnOK, resources.GetString("btnOK.HelpString"));
			this.btnOK.Image = ((System.Drawing.Image)(resources.GetObject("btnOK.Image")));
			this.btnOK.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnOK.ImeMode")));
			this.btnOK.Location = ((System.Drawing.Point)(resources.GetObject("btnOK.Location")));
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.btnOK.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnOK.RightToLeft")));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			this.btnOK.Size = ((System.Drawing.Size)(resources.GetObject("btnOK.Size")));
			this.btnOK.TabIndex = ((int)(resources.GetObject("btnOK.TabIndex")));
			this.tlt.SetToolTip(this.btnOK, resources.GetString("btnOK.ToolTip"));
			this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOK.Visible = ((bool)(resources.GetObject("btnOK.Visible")));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription");
			this.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName");
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("btnCancel.Anchor")));
			this.btnCancel.AutoScroll = ((bool)(resources.GetObject("btnCancel.AutoScroll")));
			this.btnCancel.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("btnCancel.AutoScrollMargin")));
			this.btnCancel.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("btnCancel.AutoScrollMinSize")));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("btnCancel.BackgroundImage")));
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("btnCancel.Dock")));
			this.btnCancel.Enabled = ((bool)(resources.GetObject("btnCancel.Enabled")));
			this.btnCancel.Font = ((System.Drawing.Font)(resources.GetObject("btnCancel.Font")));
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.help.SetHelpKeyword(this.btnCancel, resources.GetString("btnCancel.HelpKeyword"));
			this.help.SetHelpNavigator(this.btnCancel, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("btnCancel.HelpNavigator"))));
			this.help.SetHelpString(this.btnCancel, resources.GetString("btnCancel.HelpString"));
			this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
			this.btnCancel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("btnCancel.ImeMode")));
			this.btnCancel.Location = ((System.Drawing.Point)(resources.GetObject("btnCancel.Location")));
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("btnCancel.RightToLeft")));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			this.btnCancel.Size = ((System.Drawing.Size)(resources.GetObject("btnCancel.Size")));
			this.btnCancel.TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			this.tlt.SetToolTip(this.btnCancel, resources.GetString("btnCancel.ToolTip"));
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Visible = ((bool)(resources.GetObject("btnCancel.Visible")));
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// label2
			// 
			this.label2.AccessibleDescription = resources.GetString("label2.AccessibleDescription");
			this.label2.AccessibleName = resources.GetString("label2.AccessibleName");
			this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label2.Anchor")));
			this.label2.AutoSize = ((bool)(resources.GetObject("label2.AutoSize")));
			this.label2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label2.Dock")));
			this.label2.Enabled = ((bool)(resources.GetObject("label2.Enabled")));
			this.label2.Font = ((System.Drawing.Font)(resources.GetObject("label2.Font")));
			this.help.SetHelpKeyword(this.label2, resources.GetString("label2.HelpKeyword"));
			this.help.SetHelpNavigator(this.label2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label2.HelpNavigator"))));
			this.help.SetHelpString(this.label2, resources.GetString("label2.HelpString"));
			this.label2.Image = ((System.Drawing.Image)(resources.GetObject("label2.Image")));
			this.label2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.ImageAlign")));
			this.label2.ImageIndex = ((int)(resources.GetObject("label2.ImageIndex")));
			this.label2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label2.ImeMode")));
			this.label2.Location = ((System.Drawing.Point)(resources.GetObject("label2.Location")));
			this.label2.Name = "label2";
			this.label2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label2.RightToLeft")));
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			this.label2.Size = ((System.Drawing.Size)(resources.GetObject("label2.Size")));
			this.label2.TabIndex = ((int)(resources.GetObject("label2.TabIndex")));
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.TextAlign")));
			this.tlt.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
			this.label2.Visible = ((bool)(resources.GetObject("label2.Visible")));
			// 
			// cmbEUX
			// 
			this.cmbEUX.AccessibleDescription = resources.GetString("cmbEUX.AccessibleDescription");
			this.cmbEUX.AccessibleName = resources.GetString("cmbEUX.AccessibleName");
			this.cmbEUX.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbEUX.Anchor")));
			this.cmbEUX.AutoScroll = ((bool)(resources.GetObject("cmbEUX.AutoScroll")));
			this.cmbEUX.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbEUX.AutoScrollMargin")));
			this.cmbEUX.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbEUX.AutoScrollMinSize")));
			this.cmbEUX.BackBorderColor = System.Drawing.Color.Black;
			this.cmbEUX.BackColor = System.Drawing.SystemColors.Window;
			this.cmbEUX.BackEndColor = System.Drawing.Color.White;
			this.cmbEUX.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbEUX.BackgroundImage")));
			this.cmbEUX.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbEUX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEUX.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEUX.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbEUX.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbEUX.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbEUX.Dock")));
			this.cmbEUX.DrawBorder = true;
			this.cmbEUX.Enabled = ((bool)(resources.GetObject("cmbEUX.Enabled")));
			this.cmbEUX.Font = ((System.Drawing.Font)(resources.GetObject("cmbEUX.Font")));
			this.cmbEUX.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbEUX, resources.GetString("cmbEUX.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbEUX, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbEUX.HelpNavigator"))));
			this.help.SetHelpString(this.cmbEUX, resources.GetString("cmbEUX.HelpString"));
			this.cmbEUX.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbEUX.ImeMode")));
			this.cmbEUX.Location = ((System.Drawing.Point)(resources.GetObject("cmbEUX.Location")));
			this.cmbEUX.MaxItems = 8;
			this.cmbEUX.Name = "cmbEUX";
			this.cmbEUX.Radius = 0;
			this.cmbEUX.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbEUX.RightToLeft")));
			this.cmbEUX.SelectedIndex = -1;
			this.cmbEUX.SelectedItem = null;
			this.help.SetShowHelp(this.cmbEUX, ((bool)(resources.GetObject("cmbEUX.ShowHelp"))));
			this.cmbEUX.Size = ((System.Drawing.Size)(resources.GetObject("cmbEUX.Size")));
			this.cmbEUX.TabIndex = ((int)(resources.GetObject("cmbEUX.TabIndex")));
			this.tlt.SetToolTip(this.cmbEUX, resources.GetString("cmbEUX.ToolTip"));
			this.cmbEUX.Visible = ((bool)(resources.GetObject("cmbEUX.Visible")));
			// 
			// txtYp1
			// 
			this.txtYp1.AcceptsTab = true;
			this.txtYp1.AccessibleDescription = resources.GetString("txtYp1.AccessibleDescription");
			this.txtYp1.AccessibleName = resources.GetString("txtYp1.AccessibleName");
			this.txtYp1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp1.Anchor")));
			this.txtYp1.AutoSize = ((bool)(resources.GetObject("txtYp1.AutoSize")));
			this.txtYp1.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp1.BackgroundImage")));
			this.txtYp1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp1.Dock")));
			this.txtYp1.Enabled = ((bool)(resources.GetObject("txtYp1.Enabled")));
			this.txtYp1.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp1.Font = ((System.Drawing.Font)(resources.GetObject("txtYp1.Font")));
			this.txtYp1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp1, resources.GetString("txtYp1.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp1.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp1, resources.GetString("txtYp1.HelpString"));
			this.txtYp1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp1.ImeMode")));
			this.txtYp1.Location = ((System.Drawing.Point)(resources.GetObject("txtYp1.Location")));
			this.txtYp1.MaxLength = ((int)(resources.GetObject("txtYp1.MaxLength")));
			this.txtYp1.Multiline = ((bool)(resources.GetObject("txtYp1.Multiline")));
			this.txtYp1.Name = "txtYp1";
			this.txtYp1.PasswordChar = ((char)(resources.GetObject("txtYp1.PasswordChar")));
			this.txtYp1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp1.RightToLeft")));
			this.txtYp1.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp1.ScrollBars")));
			this.help.SetShowHelp(this.txtYp1, ((bool)(resources.GetObject("txtYp1.ShowHelp"))));
			this.txtYp1.Size = ((System.Drawing.Size)(resources.GetObject("txtYp1.Size")));
			this.txtYp1.TabIndex = ((int)(resources.GetObject("txtYp1.TabIndex")));
			this.txtYp1.Text = resources.GetString("txtYp1.Text");
			this.txtYp1.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp1.TextAlign")));
			this.tlt.SetToolTip(this.txtYp1, resources.GetString("txtYp1.ToolTip"));
			this.txtYp1.Value = "";
			this.txtYp1.Visible = ((bool)(resources.GetObject("txtYp1.Visible")));
			this.txtYp1.WordWrap = ((bool)(resources.GetObject("txtYp1.WordWrap")));
			// 
			// lblYp1
			// 
			this.lblYp1.AccessibleDescription = resources.GetString("lblYp1.AccessibleDescription");
			this.lblYp1.AccessibleName = resources.GetString("lblYp1.AccessibleName");
			this.lblYp1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp1.Anchor")));
			this.lblYp1.AutoSize = ((bool)(resources.GetObject("lblYp1.AutoSize")));
			this.lblYp1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp1.Dock")));
			this.lblYp1.Enabled = ((bool)(resources.GetObject("lblYp1.Enabled")));
			this.lblYp1.Font = ((System.Drawing.Font)(resources.GetObject("lblYp1.Font")));
			this.help.SetHelpKeyword(this.lblYp1, resources.GetString("lblYp1.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp1.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp1, resources.GetString("lblYp1.HelpString"));
			this.lblYp1.Image = ((System.Drawing.Image)(resources.GetObject("lblYp1.Image")));
			this.lblYp1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp1.ImageAlign")));
			this.lblYp1.ImageIndex = ((int)(resources.GetObject("lblYp1.ImageIndex")));
			this.lblYp1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp1.ImeMode")));
			this.lblYp1.Location = ((System.Drawing.Point)(resources.GetObject("lblYp1.Location")));
			this.lblYp1.Name = "lblYp1";
			this.lblYp1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp1.RightToLeft")));
			this.help.SetShowHelp(this.lblYp1, ((bool)(resources.GetObject("lblYp1.ShowHelp"))));
			this.lblYp1.Size = ((System.Drawing.Size)(resources.GetObject("lblYp1.Size")));
			this.lblYp1.TabIndex = ((int)(resources.GetObject("lblYp1.TabIndex")));
			this.lblYp1.Text = resources.GetString("lblYp1.Text");
			this.lblYp1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp1.TextAlign")));
			this.tlt.SetToolTip(this.lblYp1, resources.GetString("lblYp1.ToolTip"));
			this.lblYp1.Visible = ((bool)(resources.GetObject("lblYp1.Visible")));
			// 
			// cmbEUY
			// 
			this.cmbEUY.AccessibleDescription = resources.GetString("cmbEUY.AccessibleDescription");
			this.cmbEUY.AccessibleName = resources.GetString("cmbEUY.AccessibleName");
			this.cmbEUY.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbEUY.Anchor")));
			this.cmbEUY.AutoScroll = ((bool)(resources.GetObject("cmbEUY.AutoScroll")));
			this.cmbEUY.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbEUY.AutoScrollMargin")));
			this.cmbEUY.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbEUY.AutoScrollMinSize")));
			this.cmbEUY.BackBorderColor = System.Drawing.Color.Black;
			this.cmbEUY.BackColor = System.Drawing.SystemColors.Window;
			this.cmbEUY.BackEndColor = System.Drawing.Color.White;
			this.cmbEUY.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbEUY.BackgroundImage")));
			this.cmbEUY.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbEUY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEUY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEUY.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbEUY.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbEUY.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbEUY.Dock")));
			this.cmbEUY.DrawBorder = true;
			this.cmbEUY.Enabled = ((bool)(resources.GetObject("cmbEUY.Enabled")));
			this.cmbEUY.Font = ((System.Drawing.Font)(resources.GetObject("cmbEUY.Font")));
			this.cmbEUY.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbEUY, resources.GetString("cmbEUY.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbEUY, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbEUY.HelpNavigator"))));
			this.help.SetHelpString(this.cmbEUY, resources.GetString("cmbEUY.HelpString"));
			this.cmbEUY.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbEUY.ImeMode")));
			this.cmbEUY.Location = ((System.Drawing.Point)(resources.GetObject("cmbEUY.Location")));
			this.cmbEUY.MaxItems = 8;
			this.cmbEUY.Name = "cmbEUY";
			this.cmbEUY.Radius = 0;
			this.cmbEUY.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbEUY.RightToLeft")));
			this.cmbEUY.SelectedIndex = -1;
			this.cmbEUY.SelectedItem = null;
			this.help.SetShowHelp(this.cmbEUY, ((bool)(resources.GetObject("cmbEUY.ShowHelp"))));
			this.cmbEUY.Size = ((System.Drawing.Size)(resources.GetObject("cmbEUY.Size")));
			this.cmbEUY.TabIndex = ((int)(resources.GetObject("cmbEUY.TabIndex")));
			this.tlt.SetToolTip(this.cmbEUY, resources.GetString("cmbEUY.ToolTip"));
			this.cmbEUY.Visible = ((bool)(resources.GetObject("cmbEUY.Visible")));
			// 
			// label1
			// 
			this.label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
			this.label1.AccessibleName = resources.GetString("label1.AccessibleName");
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label1.Anchor")));
			this.label1.AutoSize = ((bool)(resources.GetObject("label1.AutoSize")));
			this.label1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label1.Dock")));
			this.label1.Enabled = ((bool)(resources.GetObject("label1.Enabled")));
			this.label1.Font = ((System.Drawing.Font)(resources.GetObject("label1.Font")));
			this.help.SetHelpKeyword(this.label1, resources.GetString("label1.HelpKeyword"));
			this.help.SetHelpNavigator(this.label1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label1.HelpNavigator"))));
			this.help.SetHelpString(this.label1, resources.GetString("label1.HelpString"));
			this.label1.Image = ((System.Drawing.Image)(resources.GetObject("label1.Image")));
			this.label1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.ImageAlign")));
			this.label1.ImageIndex = ((int)(resources.GetObject("label1.ImageIndex")));
			this.label1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label1.ImeMode")));
			this.label1.Location = ((System.Drawing.Point)(resources.GetObject("label1.Location")));
			this.label1.Name = "label1";
			this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label1.RightToLeft")));
			this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			this.label1.Size = ((System.Drawing.Size)(resources.GetObject("label1.Size")));
			this.label1.TabIndex = ((int)(resources.GetObject("label1.TabIndex")));
			this.label1.Text = resources.GetString("label1.Text");
			this.label1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.TextAlign")));
			this.tlt.SetToolTip(this.label1, resources.GetString("label1.ToolTip"));
			this.label1.Visible = ((bool)(resources.GetObject("label1.Visible")));
			// 
			// txtYp2
			// 
			this.txtYp2.AcceptsTab = true;
			this.txtYp2.AccessibleDescription = resources.GetString("txtYp2.AccessibleDescription");
			this.txtYp2.AccessibleName = resources.GetString("txtYp2.AccessibleName");
			this.txtYp2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp2.Anchor")));
			this.txtYp2.AutoSize = ((bool)(resources.GetObject("txtYp2.AutoSize")));
			this.txtYp2.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp2.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp2.BackgroundImage")));
			this.txtYp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp2.Dock")));
			this.txtYp2.Enabled = ((bool)(resources.GetObject("txtYp2.Enabled")));
			this.txtYp2.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp2.Font = ((System.Drawing.Font)(resources.GetObject("txtYp2.Font")));
			this.txtYp2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp2, resources.GetString("txtYp2.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp2.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp2, resources.GetString("txtYp2.HelpString"));
			this.txtYp2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp2.ImeMode")));
			this.txtYp2.Location = ((System.Drawing.Point)(resources.GetObject("txtYp2.Location")));
			this.txtYp2.MaxLength = ((int)(resources.GetObject("txtYp2.MaxLength")));
			this.txtYp2.Multiline = ((bool)(resources.GetObject("txtYp2.Multiline")));
			this.txtYp2.Name = "txtYp2";
			this.txtYp2.PasswordChar = ((char)(resources.GetObject("txtYp2.PasswordChar")));
			this.txtYp2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp2.RightToLeft")));
			this.txtYp2.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp2.ScrollBars")));
			this.help.SetShowHelp(this.txtYp2, ((bool)(resources.GetObject("txtYp2.ShowHelp"))));
			this.txtYp2.Size = ((System.Drawing.Size)(resources.GetObject("txtYp2.Size")));
			this.txtYp2.TabIndex = ((int)(resources.GetObject("txtYp2.TabIndex")));
			this.txtYp2.Text = resources.GetString("txtYp2.Text");
			this.txtYp2.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp2.TextAlign")));
			this.tlt.SetToolTip(this.txtYp2, resources.GetString("txtYp2.ToolTip"));
			this.txtYp2.Value = "";
			this.txtYp2.Visible = ((bool)(resources.GetObject("txtYp2.Visible")));
			this.txtYp2.WordWrap = ((bool)(resources.GetObject("txtYp2.WordWrap")));
			// 
			// txtXp2
			// 
			this.txtXp2.AcceptsTab = true;
			this.txtXp2.AccessibleDescription = resources.GetString("txtXp2.AccessibleDescription");
			this.txtXp2.AccessibleName = resources.GetString("txtXp2.AccessibleName");
			this.txtXp2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp2.Anchor")));
			this.txtXp2.AutoSize = ((bool)(resources.GetObject("txtXp2.AutoSize")));
			this.txtXp2.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp2.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp2.BackgroundImage")));
			this.txtXp2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp2.Dock")));
			this.txtXp2.Enabled = ((bool)(resources.GetObject("txtXp2.Enabled")));
			this.txtXp2.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp2.Font = ((System.Drawing.Font)(resources.GetObject("txtXp2.Font")));
			this.txtXp2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp2, resources.GetString("txtXp2.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp2.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp2, resources.GetString("txtXp2.HelpString"));
			this.txtXp2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp2.ImeMode")));
			this.txtXp2.Location = ((System.Drawing.Point)(resources.GetObject("txtXp2.Location")));
			this.txtXp2.MaxLength = ((int)(resources.GetObject("txtXp2.MaxLength")));
			this.txtXp2.Multiline = ((bool)(resources.GetObject("txtXp2.Multiline")));
			this.txtXp2.Name = "txtXp2";
			this.txtXp2.PasswordChar = ((char)(resources.GetObject("txtXp2.PasswordChar")));
			this.txtXp2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp2.RightToLeft")));
			this.txtXp2.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp2.ScrollBars")));
			this.help.SetShowHelp(this.txtXp2, ((bool)(resources.GetObject("txtXp2.ShowHelp"))));
			this.txtXp2.Size = ((System.Drawing.Size)(resources.GetObject("txtXp2.Size")));
			this.txtXp2.TabIndex = ((int)(resources.GetObject("txtXp2.TabIndex")));
			this.txtXp2.Text = resources.GetString("txtXp2.Text");
			this.txtXp2.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp2.TextAlign")));
			this.tlt.SetToolTip(this.txtXp2, resources.GetString("txtXp2.ToolTip"));
			this.txtXp2.Value = "";
			this.txtXp2.Visible = ((bool)(resources.GetObject("txtXp2.Visible")));
			this.txtXp2.WordWrap = ((bool)(resources.GetObject("txtXp2.WordWrap")));
			// 
			// lblYp2
			// 
			this.lblYp2.AccessibleDescription = resources.GetString("lblYp2.AccessibleDescription");
			this.lblYp2.AccessibleName = resources.GetString("lblYp2.AccessibleName");
			this.lblYp2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp2.Anchor")));
			this.lblYp2.AutoSize = ((bool)(resources.GetObject("lblYp2.AutoSize")));
			this.lblYp2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp2.Dock")));
			this.lblYp2.Enabled = ((bool)(resources.GetObject("lblYp2.Enabled")));
			this.lblYp2.Font = ((System.Drawing.Font)(resources.GetObject("lblYp2.Font")));
			this.help.SetHelpKeyword(this.lblYp2, resources.GetString("lblYp2.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp2.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp2, resources.GetString("lblYp2.HelpString"));
			this.lblYp2.Image = ((System.Drawing.Image)(resources.GetObject("lblYp2.Image")));
			this.lblYp2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp2.ImageAlign")));
			this.lblYp2.ImageIndex = ((int)(resources.GetObject("lblYp2.ImageIndex")));
			this.lblYp2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp2.ImeMode")));
			this.lblYp2.Location = ((System.Drawing.Point)(resources.GetObject("lblYp2.Location")));
			this.lblYp2.Name = "lblYp2";
			this.lblYp2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp2.RightToLeft")));
			this.help.SetShowHelp(this.lblYp2, ((bool)(resources.GetObject("lblYp2.ShowHelp"))));
			this.lblYp2.Size = ((System.Drawing.Size)(resources.GetObject("lblYp2.Size")));
			this.lblYp2.TabIndex = ((int)(resources.GetObject("lblYp2.TabIndex")));
			this.lblYp2.Text = resources.GetString("lblYp2.Text");
			this.lblYp2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp2.TextAlign")));
			this.tlt.SetToolTip(this.lblYp2, resources.GetString("lblYp2.ToolTip"));
			this.lblYp2.Visible = ((bool)(resources.GetObject("lblYp2.Visible")));
			// 
			// lblXp2
			// 
			this.lblXp2.AccessibleDescription = resources.GetString("lblXp2.AccessibleDescription");
			this.lblXp2.AccessibleName = resources.GetString("lblXp2.AccessibleName");
			this.lblXp2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp2.Anchor")));
			this.lblXp2.AutoSize = ((bool)(resources.GetObject("lblXp2.AutoSize")));
			this.lblXp2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp2.Dock")));
			this.lblXp2.Enabled = ((bool)(resources.GetObject("lblXp2.Enabled")));
			this.lblXp2.Font = ((System.Drawing.Font)(resources.GetObject("lblXp2.Font")));
			this.help.SetHelpKeyword(this.lblXp2, resources.GetString("lblXp2.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp2.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp2, resources.GetString("lblXp2.HelpString"));
			this.lblXp2.Image = ((System.Drawing.Image)(resources.GetObject("lblXp2.Image")));
			this.lblXp2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp2.ImageAlign")));
			this.lblXp2.ImageIndex = ((int)(resources.GetObject("lblXp2.ImageIndex")));
			this.lblXp2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp2.ImeMode")));
			this.lblXp2.Location = ((System.Drawing.Point)(resources.GetObject("lblXp2.Location")));
			this.lblXp2.Name = "lblXp2";
			this.lblXp2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp2.RightToLeft")));
			this.help.SetShowHelp(this.lblXp2, ((bool)(resources.GetObject("lblXp2.ShowHelp"))));
			this.lblXp2.Size = ((System.Drawing.Size)(resources.GetObject("lblXp2.Size")));
			this.lblXp2.TabIndex = ((int)(resources.GetObject("lblXp2.TabIndex")));
			this.lblXp2.Text = resources.GetString("lblXp2.Text");
			this.lblXp2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp2.TextAlign")));
			this.tlt.SetToolTip(this.lblXp2, resources.GetString("lblXp2.ToolTip"));
			this.lblXp2.Visible = ((bool)(resources.GetObject("lblXp2.Visible")));
			// 
			// txtYp3
			// 
			this.txtYp3.AcceptsTab = true;
			this.txtYp3.AccessibleDescription = resources.GetString("txtYp3.AccessibleDescription");
			this.txtYp3.AccessibleName = resources.GetString("txtYp3.AccessibleName");
			this.txtYp3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp3.Anchor")));
			this.txtYp3.AutoSize = ((bool)(resources.GetObject("txtYp3.AutoSize")));
			this.txtYp3.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp3.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp3.BackgroundImage")));
			this.txtYp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp3.Dock")));
			this.txtYp3.Enabled = ((bool)(resources.GetObject("txtYp3.Enabled")));
			this.txtYp3.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp3.Font = ((System.Drawing.Font)(resources.GetObject("txtYp3.Font")));
			this.txtYp3.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp3, resources.GetString("txtYp3.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp3.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp3, resources.GetString("txtYp3.HelpString"));
			this.txtYp3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp3.ImeMode")));
			this.txtYp3.Location = ((System.Drawing.Point)(resources.GetObject("txtYp3.Location")));
			this.txtYp3.MaxLength = ((int)(resources.GetObject("txtYp3.MaxLength")));
			this.txtYp3.Multiline = ((bool)(resources.GetObject("txtYp3.Multiline")));
			this.txtYp3.Name = "txtYp3";
			this.txtYp3.PasswordChar = ((char)(resources.GetObject("txtYp3.PasswordChar")));
			this.txtYp3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp3.RightToLeft")));
			this.txtYp3.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp3.ScrollBars")));
			this.help.SetShowHelp(this.txtYp3, ((bool)(resources.GetObject("txtYp3.ShowHelp"))));
			this.txtYp3.Size = ((System.Drawing.Size)(resources.GetObject("txtYp3.Size")));
			this.txtYp3.TabIndex = ((int)(resources.GetObject("txtYp3.TabIndex")));
			this.txtYp3.Text = resources.GetString("txtYp3.Text");
			this.txtYp3.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp3.TextAlign")));
			this.tlt.SetToolTip(this.txtYp3, resources.GetString("txtYp3.ToolTip"));
			this.txtYp3.Value = "";
			this.txtYp3.Visible = ((bool)(resources.GetObject("txtYp3.Visible")));
			this.txtYp3.WordWrap = ((bool)(resources.GetObject("txtYp3.WordWrap")));
			// 
			// txtXp3
			// 
			this.txtXp3.AcceptsTab = true;
			this.txtXp3.AccessibleDescription = resources.GetString("txtXp3.AccessibleDescription");
			this.txtXp3.AccessibleName = resources.GetString("txtXp3.AccessibleName");
			this.txtXp3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp3.Anchor")));
			this.txtXp3.AutoSize = ((bool)(resources.GetObject("txtXp3.AutoSize")));
			this.txtXp3.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp3.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp3.BackgroundImage")));
			this.txtXp3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp3.Dock")));
			this.txtXp3.Enabled = ((bool)(resources.GetObject("txtXp3.Enabled")));
			this.txtXp3.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp3.Font = ((System.Drawing.Font)(resources.GetObject("txtXp3.Font")));
			this.txtXp3.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp3, resources.GetString("txtXp3.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp3.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp3, resources.GetString("txtXp3.HelpString"));
			this.txtXp3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp3.ImeMode")));
			this.txtXp3.Location = ((System.Drawing.Point)(resources.GetObject("txtXp3.Location")));
			this.txtXp3.MaxLength = ((int)(resources.GetObject("txtXp3.MaxLength")));
			this.txtXp3.Multiline = ((bool)(resources.GetObject("txtXp3.Multiline")));
			this.txtXp3.Name = "txtXp3";
			this.txtXp3.PasswordChar = ((char)(resources.GetObject("txtXp3.PasswordChar")));
			this.txtXp3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp3.RightToLeft")));
			this.txtXp3.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp3.ScrollBars")));
			this.help.SetShowHelp(this.txtXp3, ((bool)(resources.GetObject("txtXp3.ShowHelp"))));
			this.txtXp3.Size = ((System.Drawing.Size)(resources.GetObject("txtXp3.Size")));
			this.txtXp3.TabIndex = ((int)(resources.GetObject("txtXp3.TabIndex")));
			this.txtXp3.Text = resources.GetString("txtXp3.Text");
			this.txtXp3.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp3.TextAlign")));
			this.tlt.SetToolTip(this.txtXp3, resources.GetString("txtXp3.ToolTip"));
			this.txtXp3.Value = "";
			this.txtXp3.Visible = ((bool)(resources.GetObject("txtXp3.Visible")));
			this.txtXp3.WordWrap = ((bool)(resources.GetObject("txtXp3.WordWrap")));
			// 
			// lblYp3
			// 
			this.lblYp3.AccessibleDescription = resources.GetString("lblYp3.AccessibleDescription");
			this.lblYp3.AccessibleName = resources.GetString("lblYp3.AccessibleName");
			this.lblYp3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp3.Anchor")));
			this.lblYp3.AutoSize = ((bool)(resources.GetObject("lblYp3.AutoSize")));
			this.lblYp3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp3.Dock")));
			this.lblYp3.Enabled = ((bool)(resources.GetObject("lblYp3.Enabled")));
			this.lblYp3.Font = ((System.Drawing.Font)(resources.GetObject("lblYp3.Font")));
			this.help.SetHelpKeyword(this.lblYp3, resources.GetString("lblYp3.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp3.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp3, resources.GetString("lblYp3.HelpString"));
			this.lblYp3.Image = ((System.Drawing.Image)(resources.GetObject("lblYp3.Image")));
			this.lblYp3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp3.ImageAlign")));
			this.lblYp3.ImageIndex = ((int)(resources.GetObject("lblYp3.ImageIndex")));
			this.lblYp3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp3.ImeMode")));
			this.lblYp3.Location = ((System.Drawing.Point)(resources.GetObject("lblYp3.Location")));
			this.lblYp3.Name = "lblYp3";
			this.lblYp3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp3.RightToLeft")));
			this.help.SetShowHelp(this.lblYp3, ((bool)(resources.GetObject("lblYp3.ShowHelp"))));
			this.lblYp3.Size = ((System.Drawing.Size)(resources.GetObject("lblYp3.Size")));
			this.lblYp3.TabIndex = ((int)(resources.GetObject("lblYp3.TabIndex")));
			this.lblYp3.Text = resources.GetString("lblYp3.Text");
			this.lblYp3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp3.TextAlign")));
			this.tlt.SetToolTip(this.lblYp3, resources.GetString("lblYp3.ToolTip"));
			this.lblYp3.Visible = ((bool)(resources.GetObject("lblYp3.Visible")));
			// 
			// lblXp3
			// 
			this.lblXp3.AccessibleDescription = resources.GetString("lblXp3.AccessibleDescription");
			this.lblXp3.AccessibleName = resources.GetString("lblXp3.AccessibleName");
			this.lblXp3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp3.Anchor")));
			this.lblXp3.AutoSize = ((bool)(resources.GetObject("lblXp3.AutoSize")));
			this.lblXp3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp3.Dock")));
			this.lblXp3.Enabled = ((bool)(resources.GetObject("lblXp3.Enabled")));
			this.lblXp3.Font = ((System.Drawing.Font)(resources.GetObject("lblXp3.Font")));
			this.help.SetHelpKeyword(this.lblXp3, resources.GetString("lblXp3.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp3.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp3, resources.GetString("lblXp3.HelpString"));
			this.lblXp3.Image = ((System.Drawing.Image)(resources.GetObject("lblXp3.Image")));
			this.lblXp3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp3.ImageAlign")));
			this.lblXp3.ImageIndex = ((int)(resources.GetObject("lblXp3.ImageIndex")));
			this.lblXp3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp3.ImeMode")));
			this.lblXp3.Location = ((System.Drawing.Point)(resources.GetObject("lblXp3.Location")));
			this.lblXp3.Name = "lblXp3";
			this.lblXp3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp3.RightToLeft")));
			this.help.SetShowHelp(this.lblXp3, ((bool)(resources.GetObject("lblXp3.ShowHelp"))));
			this.lblXp3.Size = ((System.Drawing.Size)(resources.GetObject("lblXp3.Size")));
			this.lblXp3.TabIndex = ((int)(resources.GetObject("lblXp3.TabIndex")));
			this.lblXp3.Text = resources.GetString("lblXp3.Text");
			this.lblXp3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp3.TextAlign")));
			this.tlt.SetToolTip(this.lblXp3, resources.GetString("lblXp3.ToolTip"));
			this.lblXp3.Visible = ((bool)(resources.GetObject("lblXp3.Visible")));
			// 
			// txtYp4
			// 
			this.txtYp4.AcceptsTab = true;
			this.txtYp4.AccessibleDescription = resources.GetString("txtYp4.AccessibleDescription");
			this.txtYp4.AccessibleName = resources.GetString("txtYp4.AccessibleName");
			this.txtYp4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp4.Anchor")));
			this.txtYp4.AutoSize = ((bool)(resources.GetObject("txtYp4.AutoSize")));
			this.txtYp4.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp4.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp4.BackgroundImage")));
			this.txtYp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp4.Dock")));
			this.txtYp4.Enabled = ((bool)(resources.GetObject("txtYp4.Enabled")));
			this.txtYp4.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp4.Font = ((System.Drawing.Font)(resources.GetObject("txtYp4.Font")));
			this.txtYp4.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp4, resources.GetString("txtYp4.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp4.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp4, resources.GetString("txtYp4.HelpString"));
			this.txtYp4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp4.ImeMode")));
			this.txtYp4.Location = ((System.Drawing.Point)(resources.GetObject("txtYp4.Location")));
			this.txtYp4.MaxLength = ((int)(resources.GetObject("txtYp4.MaxLength")));
			this.txtYp4.Multiline = ((bool)(resources.GetObject("txtYp4.Multiline")));
			this.txtYp4.Name = "txtYp4";
			this.txtYp4.PasswordChar = ((char)(resources.GetObject("txtYp4.PasswordChar")));
			this.txtYp4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp4.RightToLeft")));
			this.txtYp4.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp4.ScrollBars")));
			this.help.SetShowHelp(this.txtYp4, ((bool)(resources.GetObject("txtYp4.ShowHelp"))));
			this.txtYp4.Size = ((System.Drawing.Size)(resources.GetObject("txtYp4.Size")));
			this.txtYp4.TabIndex = ((int)(resources.GetObject("txtYp4.TabIndex")));
			this.txtYp4.Text = resources.GetString("txtYp4.Text");
			this.txtYp4.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp4.TextAlign")));
			this.tlt.SetToolTip(this.txtYp4, resources.GetString("txtYp4.ToolTip"));
			this.txtYp4.Value = "";
			this.txtYp4.Visible = ((bool)(resources.GetObject("txtYp4.Visible")));
			this.txtYp4.WordWrap = ((bool)(resources.GetObject("txtYp4.WordWrap")));
			// 
			// txtXp4
			// 
			this.txtXp4.AcceptsTab = true;
			this.txtXp4.AccessibleDescription = resources.GetString("txtXp4.AccessibleDescription");
			this.txtXp4.AccessibleName = resources.GetString("txtXp4.AccessibleName");
			this.txtXp4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp4.Anchor")));
			this.txtXp4.AutoSize = ((bool)(resources.GetObject("txtXp4.AutoSize")));
			this.txtXp4.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp4.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp4.BackgroundImage")));
			this.txtXp4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp4.Dock")));
			this.txtXp4.Enabled = ((bool)(resources.GetObject("txtXp4.Enabled")));
			this.txtXp4.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp4.Font = ((System.Drawing.Font)(resources.GetObject("txtXp4.Font")));
			this.txtXp4.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp4, resources.GetString("txtXp4.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp4.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp4, resources.GetString("txtXp4.HelpString"));
			this.txtXp4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp4.ImeMode")));
			this.txtXp4.Location = ((System.Drawing.Point)(resources.GetObject("txtXp4.Location")));
			this.txtXp4.MaxLength = ((int)(resources.GetObject("txtXp4.MaxLength")));
			this.txtXp4.Multiline = ((bool)(resources.GetObject("txtXp4.Multiline")));
			this.txtXp4.Name = "txtXp4";
			this.txtXp4.PasswordChar = ((char)(resources.GetObject("txtXp4.PasswordChar")));
			this.txtXp4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp4.RightToLeft")));
			this.txtXp4.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp4.ScrollBars")));
			this.help.SetShowHelp(this.txtXp4, ((bool)(resources.GetObject("txtXp4.ShowHelp"))));
			this.txtXp4.Size = ((System.Drawing.Size)(resources.GetObject("txtXp4.Size")));
			this.txtXp4.TabIndex = ((int)(resources.GetObject("txtXp4.TabIndex")));
			this.txtXp4.Text = resources.GetString("txtXp4.Text");
			this.txtXp4.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp4.TextAlign")));
			this.tlt.SetToolTip(this.txtXp4, resources.GetString("txtXp4.ToolTip"));
			this.txtXp4.Value = "";
			this.txtXp4.Visible = ((bool)(resources.GetObject("txtXp4.Visible")));
			this.txtXp4.WordWrap = ((bool)(resources.GetObject("txtXp4.WordWrap")));
			// 
			// lblYp4
			// 
			this.lblYp4.AccessibleDescription = resources.GetString("lblYp4.AccessibleDescription");
			this.lblYp4.AccessibleName = resources.GetString("lblYp4.AccessibleName");
			this.lblYp4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp4.Anchor")));
			this.lblYp4.AutoSize = ((bool)(resources.GetObject("lblYp4.AutoSize")));
			this.lblYp4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp4.Dock")));
			this.lblYp4.Enabled = ((bool)(resources.GetObject("lblYp4.Enabled")));
			this.lblYp4.Font = ((System.Drawing.Font)(resources.GetObject("lblYp4.Font")));
			this.help.SetHelpKeyword(this.lblYp4, resources.GetString("lblYp4.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp4.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp4, resources.GetString("lblYp4.HelpString"));
			this.lblYp4.Image = ((System.Drawing.Image)(resources.GetObject("lblYp4.Image")));
			this.lblYp4.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp4.ImageAlign")));
			this.lblYp4.ImageIndex = ((int)(resources.GetObject("lblYp4.ImageIndex")));
			this.lblYp4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp4.ImeMode")));
			this.lblYp4.Location = ((System.Drawing.Point)(resources.GetObject("lblYp4.Location")));
			this.lblYp4.Name = "lblYp4";
			this.lblYp4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp4.RightToLeft")));
			this.help.SetShowHelp(this.lblYp4, ((bool)(resources.GetObject("lblYp4.ShowHelp"))));
			this.lblYp4.Size = ((System.Drawing.Size)(resources.GetObject("lblYp4.Size")));
			this.lblYp4.TabIndex = ((int)(resources.GetObject("lblYp4.TabIndex")));
			this.lblYp4.Text = resources.GetString("lblYp4.Text");
			this.lblYp4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp4.TextAlign")));
			this.tlt.SetToolTip(this.lblYp4, resources.GetString("lblYp4.ToolTip"));
			this.lblYp4.Visible = ((bool)(resources.GetObject("lblYp4.Visible")));
			// 
			// lblXp4
			// 
			this.lblXp4.AccessibleDescription = resources.GetString("lblXp4.AccessibleDescription");
			this.lblXp4.AccessibleName = resources.GetString("lblXp4.AccessibleName");
			this.lblXp4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp4.Anchor")));
			this.lblXp4.AutoSize = ((bool)(resources.GetObject("lblXp4.AutoSize")));
			this.lblXp4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp4.Dock")));
			this.lblXp4.Enabled = ((bool)(resources.GetObject("lblXp4.Enabled")));
			this.lblXp4.Font = ((System.Drawing.Font)(resources.GetObject("lblXp4.Font")));
			this.help.SetHelpKeyword(this.lblXp4, resources.GetString("lblXp4.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp4.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp4, resources.GetString("lblXp4.HelpString"));
			this.lblXp4.Image = ((System.Drawing.Image)(resources.GetObject("lblXp4.Image")));
			this.lblXp4.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp4.ImageAlign")));
			this.lblXp4.ImageIndex = ((int)(resources.GetObject("lblXp4.ImageIndex")));
			this.lblXp4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp4.ImeMode")));
			this.lblXp4.Location = ((System.Drawing.Point)(resources.GetObject("lblXp4.Location")));
			this.lblXp4.Name = "lblXp4";
			this.lblXp4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp4.RightToLeft")));
			this.help.SetShowHelp(this.lblXp4, ((bool)(resources.GetObject("lblXp4.ShowHelp"))));
			this.lblXp4.Size = ((System.Drawing.Size)(resources.GetObject("lblXp4.Size")));
			this.lblXp4.TabIndex = ((int)(resources.GetObject("lblXp4.TabIndex")));
			this.lblXp4.Text = resources.GetString("lblXp4.Text");
			this.lblXp4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp4.TextAlign")));
			this.tlt.SetToolTip(this.lblXp4, resources.GetString("lblXp4.ToolTip"));
			this.lblXp4.Visible = ((bool)(resources.GetObject("lblXp4.Visible")));
			// 
			// txtYp5
			// 
			this.txtYp5.AcceptsTab = true;
			this.txtYp5.AccessibleDescription = resources.GetString("txtYp5.AccessibleDescription");
			this.txtYp5.AccessibleName = resources.GetString("txtYp5.AccessibleName");
			this.txtYp5.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp5.Anchor")));
			this.txtYp5.AutoSize = ((bool)(resources.GetObject("txtYp5.AutoSize")));
			this.txtYp5.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp5.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp5.BackgroundImage")));
			this.txtYp5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp5.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp5.Dock")));
			this.txtYp5.Enabled = ((bool)(resources.GetObject("txtYp5.Enabled")));
			this.txtYp5.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp5.Font = ((System.Drawing.Font)(resources.GetObject("txtYp5.Font")));
			this.txtYp5.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp5, resources.GetString("txtYp5.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp5.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp5, resources.GetString("txtYp5.HelpString"));
			this.txtYp5.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp5.ImeMode")));
			this.txtYp5.Location = ((System.Drawing.Point)(resources.GetObject("txtYp5.Location")));
			this.txtYp5.MaxLength = ((int)(resources.GetObject("txtYp5.MaxLength")));
			this.txtYp5.Multiline = ((bool)(resources.GetObject("txtYp5.Multiline")));
			this.txtYp5.Name = "txtYp5";
			this.txtYp5.PasswordChar = ((char)(resources.GetObject("txtYp5.PasswordChar")));
			this.txtYp5.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp5.RightToLeft")));
			this.txtYp5.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp5.ScrollBars")));
			this.help.SetShowHelp(this.txtYp5, ((bool)(resources.GetObject("txtYp5.ShowHelp"))));
			this.txtYp5.Size = ((System.Drawing.Size)(resources.GetObject("txtYp5.Size")));
			this.txtYp5.TabIndex = ((int)(resources.GetObject("txtYp5.TabIndex")));
			this.txtYp5.Text = resources.GetString("txtYp5.Text");
			this.txtYp5.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp5.TextAlign")));
			this.tlt.SetToolTip(this.txtYp5, resources.GetString("txtYp5.ToolTip"));
			this.txtYp5.Value = "";
			this.txtYp5.Visible = ((bool)(resources.GetObject("txtYp5.Visible")));
			this.txtYp5.WordWrap = ((bool)(resources.GetObject("txtYp5.WordWrap")));
			// 
			// txtXp5
			// 
			this.txtXp5.AcceptsTab = true;
			this.txtXp5.AccessibleDescription = resources.GetString("txtXp5.AccessibleDescription");
			this.txtXp5.AccessibleName = resources.GetString("txtXp5.AccessibleName");
			this.txtXp5.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp5.Anchor")));
			this.txtXp5.AutoSize = ((bool)(resources.GetObject("txtXp5.AutoSize")));
			this.txtXp5.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp5.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp5.BackgroundImage")));
			this.txtXp5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp5.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp5.Dock")));
			this.txtXp5.Enabled = ((bool)(resources.GetObject("txtXp5.Enabled")));
			this.txtXp5.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp5.Font = ((System.Drawing.Font)(resources.GetObject("txtXp5.Font")));
			this.txtXp5.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp5, resources.GetString("txtXp5.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp5.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp5, resources.GetString("txtXp5.HelpString"));
			this.txtXp5.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp5.ImeMode")));
			this.txtXp5.Location = ((System.Drawing.Point)(resources.GetObject("txtXp5.Location")));
			this.txtXp5.MaxLength = ((int)(resources.GetObject("txtXp5.MaxLength")));
			this.txtXp5.Multiline = ((bool)(resources.GetObject("txtXp5.Multiline")));
			this.txtXp5.Name = "txtXp5";
			this.txtXp5.PasswordChar = ((char)(resources.GetObject("txtXp5.PasswordChar")));
			this.txtXp5.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp5.RightToLeft")));
			this.txtXp5.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp5.ScrollBars")));
			this.help.SetShowHelp(this.txtXp5, ((bool)(resources.GetObject("txtXp5.ShowHelp"))));
			this.txtXp5.Size = ((System.Drawing.Size)(resources.GetObject("txtXp5.Size")));
			this.txtXp5.TabIndex = ((int)(resources.GetObject("txtXp5.TabIndex")));
			this.txtXp5.Text = resources.GetString("txtXp5.Text");
			this.txtXp5.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp5.TextAlign")));
			this.tlt.SetToolTip(this.txtXp5, resources.GetString("txtXp5.ToolTip"));
			this.txtXp5.Value = "";
			this.txtXp5.Visible = ((bool)(resources.GetObject("txtXp5.Visible")));
			this.txtXp5.WordWrap = ((bool)(resources.GetObject("txtXp5.WordWrap")));
			// 
			// lblYp5
			// 
			this.lblYp5.AccessibleDescription = resources.GetString("lblYp5.AccessibleDescription");
			this.lblYp5.AccessibleName = resources.GetString("lblYp5.AccessibleName");
			this.lblYp5.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp5.Anchor")));
			this.lblYp5.AutoSize = ((bool)(resources.GetObject("lblYp5.AutoSize")));
			this.lblYp5.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp5.Dock")));
			this.lblYp5.Enabled = ((bool)(resources.GetObject("lblYp5.Enabled")));
			this.lblYp5.Font = ((System.Drawing.Font)(resources.GetObject("lblYp5.Font")));
			this.help.SetHelpKeyword(this.lblYp5, resources.GetString("lblYp5.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp5.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp5, resources.GetString("lblYp5.HelpString"));
			this.lblYp5.Image = ((System.Drawing.Image)(resources.GetObject("lblYp5.Image")));
			this.lblYp5.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp5.ImageAlign")));
			this.lblYp5.ImageIndex = ((int)(resources.GetObject("lblYp5.ImageIndex")));
			this.lblYp5.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp5.ImeMode")));
			this.lblYp5.Location = ((System.Drawing.Point)(resources.GetObject("lblYp5.Location")));
			this.lblYp5.Name = "lblYp5";
			this.lblYp5.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp5.RightToLeft")));
			this.help.SetShowHelp(this.lblYp5, ((bool)(resources.GetObject("lblYp5.ShowHelp"))));
			this.lblYp5.Size = ((System.Drawing.Size)(resources.GetObject("lblYp5.Size")));
			this.lblYp5.TabIndex = ((int)(resources.GetObject("lblYp5.TabIndex")));
			this.lblYp5.Text = resources.GetString("lblYp5.Text");
			this.lblYp5.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp5.TextAlign")));
			this.tlt.SetToolTip(this.lblYp5, resources.GetString("lblYp5.ToolTip"));
			this.lblYp5.Visible = ((bool)(resources.GetObject("lblYp5.Visible")));
			// 
			// lblXp5
			// 
			this.lblXp5.AccessibleDescription = resources.GetString("lblXp5.AccessibleDescription");
			this.lblXp5.AccessibleName = resources.GetString("lblXp5.AccessibleName");
			this.lblXp5.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp5.Anchor")));
			this.lblXp5.AutoSize = ((bool)(resources.GetObject("lblXp5.AutoSize")));
			this.lblXp5.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp5.Dock")));
			this.lblXp5.Enabled = ((bool)(resources.GetObject("lblXp5.Enabled")));
			this.lblXp5.Font = ((System.Drawing.Font)(resources.GetObject("lblXp5.Font")));
			this.help.SetHelpKeyword(this.lblXp5, resources.GetString("lblXp5.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp5.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp5, resources.GetString("lblXp5.HelpString"));
			this.lblXp5.Image = ((System.Drawing.Image)(resources.GetObject("lblXp5.Image")));
			this.lblXp5.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp5.ImageAlign")));
			this.lblXp5.ImageIndex = ((int)(resources.GetObject("lblXp5.ImageIndex")));
			this.lblXp5.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp5.ImeMode")));
			this.lblXp5.Location = ((System.Drawing.Point)(resources.GetObject("lblXp5.Location")));
			this.lblXp5.Name = "lblXp5";
			this.lblXp5.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp5.RightToLeft")));
			this.help.SetShowHelp(this.lblXp5, ((bool)(resources.GetObject("lblXp5.ShowHelp"))));
			this.lblXp5.Size = ((System.Drawing.Size)(resources.GetObject("lblXp5.Size")));
			this.lblXp5.TabIndex = ((int)(resources.GetObject("lblXp5.TabIndex")));
			this.lblXp5.Text = resources.GetString("lblXp5.Text");
			this.lblXp5.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp5.TextAlign")));
			this.tlt.SetToolTip(this.lblXp5, resources.GetString("lblXp5.ToolTip"));
			this.lblXp5.Visible = ((bool)(resources.GetObject("lblXp5.Visible")));
			// 
			// help
			// 
			this.help.HelpNamespace = resources.GetString("help.HelpNamespace");
			// 
			// txtYp7
			// 
			this.txtYp7.AcceptsTab = true;
			this.txtYp7.AccessibleDescription = resources.GetString("txtYp7.AccessibleDescription");
			this.txtYp7.AccessibleName = resources.GetString("txtYp7.AccessibleName");
			this.txtYp7.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp7.Anchor")));
			this.txtYp7.AutoSize = ((bool)(resources.GetObject("txtYp7.AutoSize")));
			this.txtYp7.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp7.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp7.BackgroundImage")));
			this.txtYp7.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp7.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp7.Dock")));
			this.txtYp7.Enabled = ((bool)(resources.GetObject("txtYp7.Enabled")));
			this.txtYp7.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp7.Font = ((System.Drawing.Font)(resources.GetObject("txtYp7.Font")));
			this.txtYp7.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp7, resources.GetString("txtYp7.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp7.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp7, resources.GetString("txtYp7.HelpString"));
			this.txtYp7.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp7.ImeMode")));
			this.txtYp7.Location = ((System.Drawing.Point)(resources.GetObject("txtYp7.Location")));
			this.txtYp7.MaxLength = ((int)(resources.GetObject("txtYp7.MaxLength")));
			this.txtYp7.Multiline = ((bool)(resources.GetObject("txtYp7.Multiline")));
			this.txtYp7.Name = "txtYp7";
			this.txtYp7.PasswordChar = ((char)(resources.GetObject("txtYp7.PasswordChar")));
			this.txtYp7.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp7.RightToLeft")));
			this.txtYp7.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp7.ScrollBars")));
			this.help.SetShowHelp(this.txtYp7, ((bool)(resources.GetObject("txtYp7.ShowHelp"))));
			this.txtYp7.Size = ((System.Drawing.Size)(resources.GetObject("txtYp7.Size")));
			this.txtYp7.TabIndex = ((int)(resources.GetObject("txtYp7.TabIndex")));
			this.txtYp7.Text = resources.GetString("txtYp7.Text");
			this.txtYp7.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp7.TextAlign")));
			this.tlt.SetToolTip(this.txtYp7, resources.GetString("txtYp7.ToolTip"));
			this.txtYp7.Value = "";
			this.txtYp7.Visible = ((bool)(resources.GetObject("txtYp7.Visible")));
			this.txtYp7.WordWrap = ((bool)(resources.GetObject("txtYp7.WordWrap")));
			// 
			// txtXp7
			// 
			this.txtXp7.AcceptsTab = true;
			this.txtXp7.AccessibleDescription = resources.GetString("txtXp7.AccessibleDescription");
			this.txtXp7.AccessibleName = resources.GetString("txtXp7.AccessibleName");
			this.txtXp7.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp7.Anchor")));
			this.txtXp7.AutoSize = ((bool)(resources.GetObject("txtXp7.AutoSize")));
			this.txtXp7.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp7.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp7.BackgroundImage")));
			this.txtXp7.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp7.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp7.Dock")));
			this.txtXp7.Enabled = ((bool)(resources.GetObject("txtXp7.Enabled")));
			this.txtXp7.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp7.Font = ((System.Drawing.Font)(resources.GetObject("txtXp7.Font")));
			this.txtXp7.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp7, resources.GetString("txtXp7.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp7.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp7, resources.GetString("txtXp7.HelpString"));
			this.txtXp7.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp7.ImeMode")));
			this.txtXp7.Location = ((System.Drawing.Point)(resources.GetObject("txtXp7.Location")));
			this.txtXp7.MaxLength = ((int)(resources.GetObject("txtXp7.MaxLength")));
			this.txtXp7.Multiline = ((bool)(resources.GetObject("txtXp7.Multiline")));
			this.txtXp7.Name = "txtXp7";
			this.txtXp7.PasswordChar = ((char)(resources.GetObject("txtXp7.PasswordChar")));
			this.txtXp7.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp7.RightToLeft")));
			this.txtXp7.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp7.ScrollBars")));
			this.help.SetShowHelp(this.txtXp7, ((bool)(resources.GetObject("txtXp7.ShowHelp"))));
			this.txtXp7.Size = ((System.Drawing.Size)(resources.GetObject("txtXp7.Size")));
			this.txtXp7.TabIndex = ((int)(resources.GetObject("txtXp7.TabIndex")));
			this.txtXp7.Text = resources.GetString("txtXp7.Text");
			this.txtXp7.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp7.TextAlign")));
			this.tlt.SetToolTip(this.txtXp7, resources.GetString("txtXp7.ToolTip"));
			this.txtXp7.Value = "";
			this.txtXp7.Visible = ((bool)(resources.GetObject("txtXp7.Visible")));
			this.txtXp7.WordWrap = ((bool)(resources.GetObject("txtXp7.WordWrap")));
			// 
			// txtYp6
			// 
			this.txtYp6.AcceptsTab = true;
			this.txtYp6.AccessibleDescription = resources.GetString("txtYp6.AccessibleDescription");
			this.txtYp6.AccessibleName = resources.GetString("txtYp6.AccessibleName");
			this.txtYp6.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtYp6.Anchor")));
			this.txtYp6.AutoSize = ((bool)(resources.GetObject("txtYp6.AutoSize")));
			this.txtYp6.BackColor = System.Drawing.SystemColors.Window;
			this.txtYp6.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtYp6.BackgroundImage")));
			this.txtYp6.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtYp6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtYp6.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtYp6.Dock")));
			this.txtYp6.Enabled = ((bool)(resources.GetObject("txtYp6.Enabled")));
			this.txtYp6.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtYp6.Font = ((System.Drawing.Font)(resources.GetObject("txtYp6.Font")));
			this.txtYp6.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtYp6, resources.GetString("txtYp6.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtYp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtYp6.HelpNavigator"))));
			this.help.SetHelpString(this.txtYp6, resources.GetString("txtYp6.HelpString"));
			this.txtYp6.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtYp6.ImeMode")));
			this.txtYp6.Location = ((System.Drawing.Point)(resources.GetObject("txtYp6.Location")));
			this.txtYp6.MaxLength = ((int)(resources.GetObject("txtYp6.MaxLength")));
			this.txtYp6.Multiline = ((bool)(resources.GetObject("txtYp6.Multiline")));
			this.txtYp6.Name = "txtYp6";
			this.txtYp6.PasswordChar = ((char)(resources.GetObject("txtYp6.PasswordChar")));
			this.txtYp6.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtYp6.RightToLeft")));
			this.txtYp6.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtYp6.ScrollBars")));
			this.help.SetShowHelp(this.txtYp6, ((bool)(resources.GetObject("txtYp6.ShowHelp"))));
			this.txtYp6.Size = ((System.Drawing.Size)(resources.GetObject("txtYp6.Size")));
			this.txtYp6.TabIndex = ((int)(resources.GetObject("txtYp6.TabIndex")));
			this.txtYp6.Text = resources.GetString("txtYp6.Text");
			this.txtYp6.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtYp6.TextAlign")));
			this.tlt.SetToolTip(this.txtYp6, resources.GetString("txtYp6.ToolTip"));
			this.txtYp6.Value = "";
			this.txtYp6.Visible = ((bool)(resources.GetObject("txtYp6.Visible")));
			this.txtYp6.WordWrap = ((bool)(resources.GetObject("txtYp6.WordWrap")));
			// 
			// txtXp6
			// 
			this.txtXp6.AcceptsTab = true;
			this.txtXp6.AccessibleDescription = resources.GetString("txtXp6.AccessibleDescription");
			this.txtXp6.AccessibleName = resources.GetString("txtXp6.AccessibleName");
			this.txtXp6.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("txtXp6.Anchor")));
			this.txtXp6.AutoSize = ((bool)(resources.GetObject("txtXp6.AutoSize")));
			this.txtXp6.BackColor = System.Drawing.SystemColors.Window;
			this.txtXp6.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("txtXp6.BackgroundImage")));
			this.txtXp6.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtXp6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtXp6.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("txtXp6.Dock")));
			this.txtXp6.Enabled = ((bool)(resources.GetObject("txtXp6.Enabled")));
			this.txtXp6.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtXp6.Font = ((System.Drawing.Font)(resources.GetObject("txtXp6.Font")));
			this.txtXp6.ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword(this.txtXp6, resources.GetString("txtXp6.HelpKeyword"));
			this.help.SetHelpNavigator(this.txtXp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("txtXp6.HelpNavigator"))));
			this.help.SetHelpString(this.txtXp6, resources.GetString("txtXp6.HelpString"));
			this.txtXp6.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("txtXp6.ImeMode")));
			this.txtXp6.Location = ((System.Drawing.Point)(resources.GetObject("txtXp6.Location")));
			this.txtXp6.MaxLength = ((int)(resources.GetObject("txtXp6.MaxLength")));
			this.txtXp6.Multiline = ((bool)(resources.GetObject("txtXp6.Multiline")));
			this.txtXp6.Name = "txtXp6";
			this.txtXp6.PasswordChar = ((char)(resources.GetObject("txtXp6.PasswordChar")));
			this.txtXp6.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("txtXp6.RightToLeft")));
			this.txtXp6.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("txtXp6.ScrollBars")));
			this.help.SetShowHelp(this.txtXp6, ((bool)(resources.GetObject("txtXp6.ShowHelp"))));
			this.txtXp6.Size = ((System.Drawing.Size)(resources.GetObject("txtXp6.Size")));
			this.txtXp6.TabIndex = ((int)(resources.GetObject("txtXp6.TabIndex")));
			this.txtXp6.Text = resources.GetString("txtXp6.Text");
			this.txtXp6.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("txtXp6.TextAlign")));
			this.tlt.SetToolTip(this.txtXp6, resources.GetString("txtXp6.ToolTip"));
			this.txtXp6.Value = "";
			this.txtXp6.Visible = ((bool)(resources.GetObject("txtXp6.Visible")));
			this.txtXp6.WordWrap = ((bool)(resources.GetObject("txtXp6.WordWrap")));
			// 
			// lblYp7
			// 
			this.lblYp7.AccessibleDescription = resources.GetString("lblYp7.AccessibleDescription");
			this.lblYp7.AccessibleName = resources.GetString("lblYp7.AccessibleName");
			this.lblYp7.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp7.Anchor")));
			this.lblYp7.AutoSize = ((bool)(resources.GetObject("lblYp7.AutoSize")));
			this.lblYp7.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp7.Dock")));
			this.lblYp7.Enabled = ((bool)(resources.GetObject("lblYp7.Enabled")));
			this.lblYp7.Font = ((System.Drawing.Font)(resources.GetObject("lblYp7.Font")));
			this.help.SetHelpKeyword(this.lblYp7, resources.GetString("lblYp7.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp7.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp7, resources.GetString("lblYp7.HelpString"));
			this.lblYp7.Image = ((System.Drawing.Image)(resources.GetObject("lblYp7.Image")));
			this.lblYp7.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp7.ImageAlign")));
			this.lblYp7.ImageIndex = ((int)(resources.GetObject("lblYp7.ImageIndex")));
			this.lblYp7.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp7.ImeMode")));
			this.lblYp7.Location = ((System.Drawing.Point)(resources.GetObject("lblYp7.Location")));
			this.lblYp7.Name = "lblYp7";
			this.lblYp7.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp7.RightToLeft")));
			this.help.SetShowHelp(this.lblYp7, ((bool)(resources.GetObject("lblYp7.ShowHelp"))));
			this.lblYp7.Size = ((System.Drawing.Size)(resources.GetObject("lblYp7.Size")));
			this.lblYp7.TabIndex = ((int)(resources.GetObject("lblYp7.TabIndex")));
			this.lblYp7.Text = resources.GetString("lblYp7.Text");
			this.lblYp7.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp7.TextAlign")));
			this.tlt.SetToolTip(this.lblYp7, resources.GetString("lblYp7.ToolTip"));
			this.lblYp7.Visible = ((bool)(resources.GetObject("lblYp7.Visible")));
			// 
			// lblXp7
			// 
			this.lblXp7.AccessibleDescription = resources.GetString("lblXp7.AccessibleDescription");
			this.lblXp7.AccessibleName = resources.GetString("lblXp7.AccessibleName");
			this.lblXp7.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp7.Anchor")));
			this.lblXp7.AutoSize = ((bool)(resources.GetObject("lblXp7.AutoSize")));
			this.lblXp7.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp7.Dock")));
			this.lblXp7.Enabled = ((bool)(resources.GetObject("lblXp7.Enabled")));
			this.lblXp7.Font = ((System.Drawing.Font)(resources.GetObject("lblXp7.Font")));
			this.help.SetHelpKeyword(this.lblXp7, resources.GetString("lblXp7.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp7.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp7, resources.GetString("lblXp7.HelpString"));
			this.lblXp7.Image = ((System.Drawing.Image)(resources.GetObject("lblXp7.Image")));
			this.lblXp7.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp7.ImageAlign")));
			this.lblXp7.ImageIndex = ((int)(resources.GetObject("lblXp7.ImageIndex")));
			this.lblXp7.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp7.ImeMode")));
			this.lblXp7.Location = ((System.Drawing.Point)(resources.GetObject("lblXp7.Location")));
			this.lblXp7.Name = "lblXp7";
			this.lblXp7.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp7.RightToLeft")));
			this.help.SetShowHelp(this.lblXp7, ((bool)(resources.GetObject("lblXp7.ShowHelp"))));
			this.lblXp7.Size = ((System.Drawing.Size)(resources.GetObject("lblXp7.Size")));
			this.lblXp7.TabIndex = ((int)(resources.GetObject("lblXp7.TabIndex")));
			this.lblXp7.Text = resources.GetString("lblXp7.Text");
			this.lblXp7.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp7.TextAlign")));
			this.tlt.SetToolTip(this.lblXp7, resources.GetString("lblXp7.ToolTip"));
			this.lblXp7.Visible = ((bool)(resources.GetObject("lblXp7.Visible")));
			// 
			// lblYp6
			// 
			this.lblYp6.AccessibleDescription = resources.GetString("lblYp6.AccessibleDescription");
			this.lblYp6.AccessibleName = resources.GetString("lblYp6.AccessibleName");
			this.lblYp6.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblYp6.Anchor")));
			this.lblYp6.AutoSize = ((bool)(resources.GetObject("lblYp6.AutoSize")));
			this.lblYp6.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblYp6.Dock")));
			this.lblYp6.Enabled = ((bool)(resources.GetObject("lblYp6.Enabled")));
			this.lblYp6.Font = ((System.Drawing.Font)(resources.GetObject("lblYp6.Font")));
			this.help.SetHelpKeyword(this.lblYp6, resources.GetString("lblYp6.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblYp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblYp6.HelpNavigator"))));
			this.help.SetHelpString(this.lblYp6, resources.GetString("lblYp6.HelpString"));
			this.lblYp6.Image = ((System.Drawing.Image)(resources.GetObject("lblYp6.Image")));
			this.lblYp6.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp6.ImageAlign")));
			this.lblYp6.ImageIndex = ((int)(resources.GetObject("lblYp6.ImageIndex")));
			this.lblYp6.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblYp6.ImeMode")));
			this.lblYp6.Location = ((System.Drawing.Point)(resources.GetObject("lblYp6.Location")));
			this.lblYp6.Name = "lblYp6";
			this.lblYp6.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblYp6.RightToLeft")));
			this.help.SetShowHelp(this.lblYp6, ((bool)(resources.GetObject("lblYp6.ShowHelp"))));
			this.lblYp6.Size = ((System.Drawing.Size)(resources.GetObject("lblYp6.Size")));
			this.lblYp6.TabIndex = ((int)(resources.GetObject("lblYp6.TabIndex")));
			this.lblYp6.Text = resources.GetString("lblYp6.Text");
			this.lblYp6.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblYp6.TextAlign")));
			this.tlt.SetToolTip(this.lblYp6, resources.GetString("lblYp6.ToolTip"));
			this.lblYp6.Visible = ((bool)(resources.GetObject("lblYp6.Visible")));
			// 
			// lblXp6
			// 
			this.lblXp6.AccessibleDescription = resources.GetString("lblXp6.AccessibleDescription");
			this.lblXp6.AccessibleName = resources.GetString("lblXp6.AccessibleName");
			this.lblXp6.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("lblXp6.Anchor")));
			this.lblXp6.AutoSize = ((bool)(resources.GetObject("lblXp6.AutoSize")));
			this.lblXp6.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("lblXp6.Dock")));
			this.lblXp6.Enabled = ((bool)(resources.GetObject("lblXp6.Enabled")));
			this.lblXp6.Font = ((System.Drawing.Font)(resources.GetObject("lblXp6.Font")));
			this.help.SetHelpKeyword(this.lblXp6, resources.GetString("lblXp6.HelpKeyword"));
			this.help.SetHelpNavigator(this.lblXp6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lblXp6.HelpNavigator"))));
			this.help.SetHelpString(this.lblXp6, resources.GetString("lblXp6.HelpString"));
			this.lblXp6.Image = ((System.Drawing.Image)(resources.GetObject("lblXp6.Image")));
			this.lblXp6.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp6.ImageAlign")));
			this.lblXp6.ImageIndex = ((int)(resources.GetObject("lblXp6.ImageIndex")));
			this.lblXp6.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("lblXp6.ImeMode")));
			this.lblXp6.Location = ((System.Drawing.Point)(resources.GetObject("lblXp6.Location")));
			this.lblXp6.Name = "lblXp6";
			this.lblXp6.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("lblXp6.RightToLeft")));
			this.help.SetShowHelp(this.lblXp6, ((bool)(resources.GetObject("lblXp6.ShowHelp"))));
			this.lblXp6.Size = ((System.Drawing.Size)(resources.GetObject("lblXp6.Size")));
			this.lblXp6.TabIndex = ((int)(resources.GetObject("lblXp6.TabIndex")));
			this.lblXp6.Text = resources.GetString("lblXp6.Text");
			this.lblXp6.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("lblXp6.TextAlign")));
			this.tlt.SetToolTip(this.lblXp6, resources.GetString("lblXp6.ToolTip"));
			this.lblXp6.Visible = ((bool)(resources.GetObject("lblXp6.Visible")));
			// 
			// UISPCompensator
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
			this.Controls.Add(this.txtYp7);
			this.Controls.Add(this.txtXp7);
			this.Controls.Add(this.txtYp6);
			this.Controls.Add(this.txtXp6);
			this.Controls.Add(this.lblYp7);
			this.Controls.Add(this.lblXp7);
			this.Controls.Add(this.lblYp6);
			this.Controls.Add(this.lblXp6);
			this.Controls.Add(this.txtYp5);
			this.Controls.Add(this.txtXp5);
			this.Controls.Add(this.txtYp4);
			this.Controls.Add(this.txtXp4);
			this.Controls.Add(this.txtYp3);
			this.Controls.Add(this.txtXp3);
			this.Controls.Add(this.txtYp2);
			this.Controls.Add(this.txtXp2);
			this.Controls.Add(this.cmbEUY);
			this.Controls.Add(this.txtYp1);
			this.Controls.Add(this.cmbEUX);
			this.Controls.Add(this.txtXp1);
			this.Controls.Add(this.lblYp5);
			this.Controls.Add(this.lblXp5);
			this.Controls.Add(this.lblYp4);
			this.Controls.Add(this.lblXp4);
			this.Controls.Add(this.lblYp3);
			this.Controls.Add(this.lblXp3);
			this.Controls.Add(this.lblYp2);
			this.Controls.Add(this.lblXp2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lblYp1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lblXp1);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "UISPCompensator";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);

		}
	}

}
