/*
 * Lets the user edit output values and manual/automatic switches straight in the DAC and DO list
 * views while the current PLC is debugging, and writes each accepted edit to PLC memory through
 * App.Channel. A click handler places the floating editor over the clicked cell and records which
 * column it covers in m_DACColumn or m_DOColumn. The matching Enter handler reads that column to
 * choose between a value write and a switch write, works out the memory offset from the output's
 * address, and then hides the editor. The rest of the class draws the status-bar progress, handles
 * keys that abort work or toggle PLC RAM mode, and runs PLC and HMI menu commands against the
 * project and the explorer tree.
 */
using System;
using RalroVio.Controls;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		#region Editing Objects
		/// <summary>
		/// Commits the text in the DAC editor. Column 2 writes the output value and column 3 writes
		/// the manual/automatic switch. The branch depends on m_DACColumn, which lswDACs_Click sets
		/// when it opens the editor, so the editor must always be opened through that click
		/// handler.
		/// </summary>
		private void txtDACModifier_EnterPress(object sender, RalroVio.Controls.EnterPressEventArgs e)
		{
			txtDACModifier.BackColor = System.Drawing.SystemColors.Highlight;
			txtDACModifier.ForeColor = System.Drawing.SystemColors.HighlightText;
			
			if (lswDACs.SelectedIndices.Count > 0)
			{
				PLC plc = this.GetCurrentPLC();
				DAC dac = (DAC)lswDACs.SelectedItems[0].Tag;
				
				// Column 2 holds the output value. A digital DAC accepts only ON/OFF, and an
				// analog DAC accepts a number scaled to 16 bits.
				if (m_DACColumn == 2)
				{
					if (dac.Digital)
					{
						if (txtDACModifier.Text.ToUpper() == "ON" || txtDACModifier.Text.ToUpper() == "OFF")
						{
							// The number is parsed from the text starting one character after the
							// "AOD" prefix, so the separator after the prefix is skipped. For a
							// number of 12, index is 2*(12-1)=22.
							int index = (2 * (System.Convert.ToInt32(dac.Address.Substring("AOD".Length + 1, dac.Address.Length - "AOD".Length - 1)) - 1)); // 2*) perchè sono double uint8
							// Halving undoes the doubling, so bit and byte come from the
							// zero-based position alone. With index 22, index>>1 is 11, which
							// gives bit 3 of byte 1.
							int indexBit = (index >> 1) % 8;
							int indexByte = (index >> 1) / 8;
							
							try
							{
								App.Channel.SRBitMemory(plc.Code, plc.AOBDIGITALAREA_ADDRESS + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDACModifier.Text.ToUpper() == "ON"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							// The cell takes the typed text after the catch, so it changes whether
							// or not the memory write succeeded.
							lswDACs.SelectedItems[0].SubItems[m_DACColumn].Text = txtDACModifier.Text;
						}
					}
					else
					{
						// A DDC Compact keeps its internal board's analog outputs in a separate
						// area, so the offset has to be mapped to either the internal area or the
						// general area.
						if (plc is DDCCompact)
						{
							try
							{
								byte[] buffer = new byte[2];
								// Each analog output takes two bytes, so output n begins at byte
								// 2*(n-1).
								int indexAOB = 2 * (System.Convert.ToInt32(dac.Address.Substring("AO".Length + 1, dac.Address.Length - "AO".Length - 1)) - 1);
								int address = 0;
								int numINTDAC = (plc as DDCCompact).GetInternalBoard().DACs.Count;
								
								// Offsets below twice the internal DAC count belong to the
								// internal board. With 4 internal DACs, output 6 gives offset 10,
								// which is not below 8, so it goes to AOBAREA_ADDRESS at offset 2.
								if (indexAOB < (numINTDAC * 2))
								{
									address = (plc as DDCCompact).INTERNAL_AOBAREA_ADDRESS;
								}
								else
								{
									address = (plc as DDCCompact).AOBAREA_ADDRESS;
									indexAOB -= (numINTDAC * 2);
								}
								
								// A percentage is scaled to the 0..65535 range. For example, 100
								// becomes 65535 and 50 becomes 32767.5, which rounds to 32768. A
								// result below 0 or above 65535 (for example 101) throws
								// OverflowException and shows the bad-value message. Non-numeric
								// text fails in double.Parse and falls through to the general
								// failure message.
								Array.Copy(BitConverter.GetBytes(System.Convert.ToUInt16(double.Parse(txtDACModifier.Text) * 655.35)), 0, buffer, 0, buffer.Length);
								// The two bytes are laid out by BitConverter in the machine's byte
								// order and written as one RAM block.
								App.Channel.WriteRam(plc.Code, address + indexAOB, buffer);
								// Unlike the digital path, the cell changes only when the write
								// did not throw.
								lswDACs.SelectedItems[0].SubItems[m_DACColumn].Text = txtDACModifier.Text;
							}
							catch (System.OverflowException)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_DACBADVALUE"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
						}
						else
						{
							try
							{
								byte[] buffer = new byte[2];
								Array.Copy(BitConverter.GetBytes(System.Convert.ToUInt16(double.Parse(txtDACModifier.Text) * 655.35)), 0, buffer, 0, buffer.Length);
								
								int indexAOB = 2 * (System.Convert.ToInt32(dac.Address.Substring("AO".Length + 1, dac.Address.Length - "AO".Length - 1)) - 1);
								App.Channel.WriteRam(plc.Code, plc.AOBAREA_ADDRESS + indexAOB, buffer);
								lswDACs.SelectedItems[0].SubItems[m_DACColumn].Text = txtDACModifier.Text;
							}
							catch (System.OverflowException)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_DACBADVALUE"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
						}
					}
				}
				else if (m_DACColumn == 3)
				{
					// Column 3 holds the manual/automatic switch. "M" sets the switch bit and "A"
					// clears it.
					if (plc is DDCCompact)
					{
						//a DDC Compact working as slave CPU with a board that is not the generic one is not handled here
						if (plc is DDCCompact && (plc as DDCCompact).IsSlaveAsCPU &&
						   !((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).IsGeneric)
						{
							// Returning here skips hiding the editor at the end of the method.
							return;
						}
						
						if (txtDACModifier.Text.ToUpper() == "M" || txtDACModifier.Text.ToUpper() == "A")
						{
							// numDAC is zero-based, so AO1 gives 0.
							int numDAC = System.Convert.ToInt32(dac.Address.Substring("AO".Length + 1, dac.Address.Length - "AO".Length - 1)) - 1;
							int numINTDAC = (plc as DDCCompact).GetInternalBoard().DACs.Count;
							int indexBit, indexByte;
							int address = 0;
							
							if (numDAC < numINTDAC)
							{
								// Switch bits sit in every other byte of the switch area, so 8
								// outputs share one byte. For example, numDAC 9 gives bit 1 of
								// byte 2. The DO value writes below use the odd byte after each
								// one.
								indexBit = numDAC % 8;
								indexByte = (numDAC / 8) * 2;
								address = (plc as DDCCompact).INTERNAL_AOSWAREA_ADDRESS;
							}
							else
							{
								// External outputs are renumbered from zero after subtracting the
								// internal count, so their bits start again at the beginning of
								// AOSWAREA_ADDRESS.
								indexBit = (numDAC - numINTDAC) % 8;
								indexByte = ((numDAC - numINTDAC) / 8) * 2;
								address = (plc as DDCCompact).AOSWAREA_ADDRESS;
							}
							
							try
							{
								App.Channel.SRBitMemory(plc.Code, address + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDACModifier.Text.ToUpper() == "M"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							lswDACs.SelectedItems[0].SubItems[m_DACColumn].Text = txtDACModifier.Text;
						}
					}
					else
					{
						if (txtDACModifier.Text.ToUpper() == "M" || txtDACModifier.Text.ToUpper() == "A")
						{
							int index;
							
							// The digital and analog addresses use different prefixes, but both
							// lead to the same packed switch layout.
							if (dac.Digital)
							{
								index = (2 * (System.Convert.ToInt32(dac.Address.Substring("AOD".Length + 1, dac.Address.Length - "AOD".Length - 1)) - 1));
							}
							else
							{
								index = (2 * (System.Convert.ToInt32(dac.Address.Substring("AO".Length + 1, dac.Address.Length - "AO".Length - 1)) - 1));
							}
							
							// On non-Compact PLCs the switch bits are packed densely, one bit per
							// output, with no interleaved bytes.
							int indexBit = (index >> 1) % 8;
							int indexByte = (index >> 1) / 8;
							
							try
							{
								App.Channel.SRBitMemory(plc.Code, plc.AOSWAREA_ADDRESS + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDACModifier.Text.ToUpper() == "M"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							lswDACs.SelectedItems[0].SubItems[m_DACColumn].Text = txtDACModifier.Text;
						}
					}
				}
				
			}
			// The editor is hidden on every path except the early return for a slave CPU that has
			// a non-generic board.
			txtDACModifier.Visible = false;
		}
		
		/// <summary>
		/// Escape discards the typed text without any write.
		/// </summary>
		private void txtDACModifier_EscPress(object sender, System.EventArgs e)
		{
			txtDACModifier.Visible = false;
		}
		
		/// <summary>
		/// Sorting or reordering by header click would move rows under the editor, so the editor is
		/// closed.
		/// </summary>
		private void lswDACs_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			txtDACModifier.Visible = false;
		}
		
		/// <summary>
		/// Opens the DAC editor only while the current PLC is debugging and only when the click
		/// falls inside column 2 or column 3 of the selected row. A click on any other column
		/// changes nothing.
		/// </summary>
		private void lswDACs_Click(object sender, System.EventArgs e)
		{
			if (lswDACs.SelectedIndices.Count > 0)
			{
				int index = lswDACs.SelectedIndices[0];
				DAC dac = (DAC)lswDACs.Items[index].Tag;
				if (GetCurrentPLC().Debugging)
				{
					// The cell rectangle is built from the row's bounds, shifted right by the
					// widths of the columns before it. It is then inset by 6 pixels on the left
					// and 1 on top and narrowed by 8, so the editor sits inside the cell's
					// borders.
					System.Drawing.Rectangle bounds = lswDACs.Items[index].GetBounds(System.Windows.Forms.ItemBoundsPortion.Entire);
					bounds.X += lswDACs.Columns[0].Width + lswDACs.Columns[1].Width;
					bounds.Width = lswDACs.Columns[2].Width - 8;
					bounds.Y += 1;
					bounds.X += 6;
					
					//controlla se è il valore ingegneristico
					if (bounds.Contains(lswDACs.PointToClient(Cursor.Position)))
					{
						m_DACColumn = 2;
						if (dac.Digital)
						{
							txtDACModifier.Filter = RalroVio.Controls.ExTextBox.Filters.Digital;
							// Three characters fit "OFF" for digital outputs and values up to
							// three digits for analog ones.
							txtDACModifier.MaxLength = 3;
						}
						else
						{
							txtDACModifier.Filter = RalroVio.Controls.ExTextBox.Filters.Numeric;
							txtDACModifier.MaxLength = 3;
						}
					}
					else
					{
						bounds = lswDACs.Items[index].GetBounds(System.Windows.Forms.ItemBoundsPortion.Entire);
						bounds.X += lswDACs.Columns[0].Width + lswDACs.Columns[1].Width + lswDACs.Columns[2].Width;
						bounds.Width = lswDACs.Columns[3].Width - 8;
						bounds.Y += 1;
						bounds.X += 6;
						
						//controlla se è la colonna manuale/automatico
						if (bounds.Contains(lswDACs.PointToClient(Cursor.Position)))
						{
							m_DACColumn = 3;
							txtDACModifier.Text = lswDACs.Items[index].SubItems[3].Text;
							txtDACModifier.Filter = RalroVio.Controls.ExTextBox.Filters.Digital;
							// One character fits the "M" or "A" switch codes.
							txtDACModifier.MaxLength = 1;
						}
						else
						{
							return;
						}
					}
					
					// The editor starts with the cell's current text, so pressing Enter without
					// typing writes the displayed value back.
					txtDACModifier.Text = lswDACs.Items[index].SubItems[m_DACColumn].Text;
					txtDACModifier.Location = bounds.Location;
					txtDACModifier.Size = bounds.Size;
					txtDACModifier.Visible = true;
					txtDACModifier.BackColor = System.Drawing.SystemColors.Highlight;
					txtDACModifier.BorderColor = System.Drawing.SystemColors.Highlight;
					txtDACModifier.ForeColor = System.Drawing.SystemColors.HighlightText;
					txtDACModifier.Refresh();
				}
			}
		}
		
		/// <summary>
		/// m_writingpossible stays raised while the DO editor has focus. It is lowered on commit,
		/// on Escape and on losing focus.
		/// </summary>
		private void txtDOModifier_Enter(System.Object sender, System.EventArgs e)
		{
			m_writingpossible = true;
			txtDOModifier.BackColor = System.Drawing.SystemColors.HighlightText;
			txtDOModifier.ForeColor = System.Drawing.SystemColors.WindowText;
			txtDOModifier.BorderColor = System.Drawing.SystemColors.HighlightText;
		}
		
		/// <summary>
		/// Commits the DO editor. It follows the same column rules as the DAC editor, but every DO
		/// is digital, so column 2 always takes ON/OFF.
		/// </summary>
		private void txtDOModifier_EnterPress(object sender, RalroVio.Controls.EnterPressEventArgs e)
		{
			txtDOModifier.BackColor = System.Drawing.SystemColors.Highlight;
			txtDOModifier.ForeColor = System.Drawing.SystemColors.HighlightText;
			
			if (lswDOs.SelectedIndices.Count > 0)
			{
				PLC plc = this.GetCurrentPLC();
				DO dd = (DO)lswDOs.SelectedItems[0].Tag;
				if (m_DOColumn == 2)
				{
					if (plc is DDCCompact)
					{
						if (txtDOModifier.Text.ToUpper() == "ON" || txtDOModifier.Text.ToUpper() == "OFF")
						{
							int address = 0;
							int indexBit, indexByte;
							
							int numDO = System.Convert.ToInt32(dd.Address.Substring("DO".Length + 1, dd.Address.Length - "DO".Length - 1)) - 1;
							int numINTDO = (plc as DDCCompact).GetInternalBoard().DOs.Count;
							
							if (numDO < numINTDO)
							{
								indexBit = numDO % 8;
								// On a DDC Compact the value bit of each group of 8 outputs is in
								// the odd byte right after its switch byte, so both share
								// INTERNAL_DOSWAREA_ADDRESS or DOSWAREA_ADDRESS. For example,
								// numDO 9 writes bit 1 of byte 3.
								indexByte = (numDO / 8) * 2 + 1;
								address = (plc as DDCCompact).INTERNAL_DOSWAREA_ADDRESS;
							}
							else
							{
								indexBit = (numDO - numINTDO) % 8;
								indexByte = ((numDO - numINTDO) / 8) * 2 + 1;
								address = (plc as DDCCompact).DOSWAREA_ADDRESS;
							}
							
							try
							{
								App.Channel.SRBitMemory(plc.Code, address + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDOModifier.Text.ToUpper() == "ON"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							lswDOs.SelectedItems[0].SubItems[m_DOColumn].Text = txtDOModifier.Text;
						}
					}
					else
					{
						if (txtDOModifier.Text.ToUpper() == "ON" || txtDOModifier.Text.ToUpper() == "OFF")
						{
							int numDO = System.Convert.ToInt32(dd.Address.Substring("DO".Length + 1, dd.Address.Length - "DO".Length - 1)) - 1;
							// Other PLCs keep the DO values packed one bit per output in
							// DOBAREA_ADDRESS. For example, DO10 gives numDO 9, which is bit 1 of
							// byte 1.
							int indexBit = numDO % 8;
							int indexByte = numDO / 8;
							
							try
							{
								App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDOModifier.Text.ToUpper() == "ON"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							lswDOs.SelectedItems[0].SubItems[m_DOColumn].Text = txtDOModifier.Text;
						}
					}
				}
				else if (m_DOColumn == 3)
				{
					if (plc is DDCCompact)
					{
						//a DDC Compact working as slave CPU with a board that is not the generic one is not handled here
						if (plc is DDCCompact && (plc as DDCCompact).IsSlaveAsCPU &&
						   !((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).IsGeneric)
						{
							return;
						}
						
						if (txtDOModifier.Text.ToUpper() == "M" || txtDOModifier.Text.ToUpper() == "A")
						{
							int numDO = System.Convert.ToInt32(dd.Address.Substring("DO".Length + 1, dd.Address.Length - "DO".Length - 1)) - 1;
							int numINTDO = (plc as DDCCompact).GetInternalBoard().DOs.Count;
							int indexBit, indexByte;
							int address = 0;
							
							if (numDO < numINTDO)
							{
								indexBit = numDO % 8;
								// The switch byte is the even byte of each pair, next to the value
								// byte used in column 2.
								indexByte = (numDO / 8) * 2;
								address = (plc as DDCCompact).INTERNAL_DOSWAREA_ADDRESS;
							}
							else
							{
								indexBit = (numDO - numINTDO) % 8;
								indexByte = ((numDO - numINTDO) / 8) * 2;
								address = (plc as DDCCompact).DOSWAREA_ADDRESS;
							}
							
							try
							{
								App.Channel.SRBitMemory(plc.Code, address + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDOModifier.Text.ToUpper() == "M"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							lswDOs.SelectedItems[0].SubItems[m_DOColumn].Text = txtDOModifier.Text;
						}
					}
					else
					{
						if (txtDOModifier.Text.ToUpper() == "M" || txtDOModifier.Text.ToUpper() == "A")
						{
							int numDO = System.Convert.ToInt32(dd.Address.Substring("DO".Length + 1, dd.Address.Length - "DO".Length - 1)) - 1;
							int indexBit = numDO % 8;
							int indexByte = numDO / 8;
							
							try
							{
								// The switch area on non-Compact PLCs uses the same dense bit
								// layout as the value area.
								App.Channel.SRBitMemory(plc.Code, plc.DOSWAREA_ADDRESS + indexByte, (byte)indexBit, System.Convert.ToBoolean(txtDOModifier.Text.ToUpper() == "M"));
							}
							catch (System.Exception)
							{
								System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_OPERATIONFAILED"), App.Resources.GetString("MESSAGE_CAPTION_IO"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
							}
							lswDOs.SelectedItems[0].SubItems[m_DOColumn].Text = txtDOModifier.Text;
						}
					}
				}
				
			}
			txtDOModifier.Visible = false;
			// The flag is cleared after any commit, including one where nothing was written.
			m_writingpossible = false;
		}
		
		/// <summary>
		/// Lowers the editing flag whenever a modifier editor that is wired to this handler loses
		/// focus.
		/// </summary>
		private void Modifier_LostFocus(System.Object sender, System.EventArgs e)
		{
			m_writingpossible = false;
		}
		
		private void txtDOModifier_EscPress(object sender, System.EventArgs e)
		{
			m_writingpossible = false;
			txtDOModifier.Visible = false;
		}
		
		private void lswDOs_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			txtDOModifier.Visible = false;
		}
		
		/// <summary>
		/// Opens the DO editor over the value or switch cell, using the same geometry and hit test
		/// as the DAC list.
		/// </summary>
		private void lswDOs_Click(object sender, System.EventArgs e)
		{
			if (lswDOs.SelectedIndices.Count > 0)
			{
				int index = lswDOs.SelectedIndices[0];
				DO dd = (DO)lswDOs.Items[index].Tag;
				if (this.GetCurrentPLC().Debugging)
				{
					System.Drawing.Rectangle bounds = lswDOs.Items[index].GetBounds(System.Windows.Forms.ItemBoundsPortion.Entire);
					bounds.X += lswDOs.Columns[0].Width + lswDOs.Columns[1].Width;
					bounds.Width = lswDOs.Columns[2].Width - 8;
					bounds.Y += 1;
					bounds.X += 6;
					
					//controlla se è il valore dell'uscita
					if (bounds.Contains(lswDOs.PointToClient(Cursor.Position)))
					{
						m_DOColumn = 2;
						txtDOModifier.Filter = RalroVio.Controls.ExTextBox.Filters.Digital;
						txtDOModifier.MaxLength = 3;
					}
					else
					{
						bounds = lswDOs.Items[index].GetBounds(System.Windows.Forms.ItemBoundsPortion.Entire);
						bounds.X += lswDOs.Columns[0].Width + lswDOs.Columns[1].Width + lswDOs.Columns[2].Width;
						bounds.Width = lswDOs.Columns[3].Width - 8;
						bounds.Y += 1;
						bounds.X += 6;
						
						//controlla se è la colonna manuale/automatico
						if (bounds.Contains(lswDOs.PointToClient(Cursor.Position)))
						{
							m_DOColumn = 3;
							txtDOModifier.Text = lswDOs.Items[index].SubItems[3].Text;
							txtDOModifier.Filter = RalroVio.Controls.ExTextBox.Filters.Digital;
							txtDOModifier.MaxLength = 1;
						}
						else
						{
							return;
						}
					}
					
					txtDOModifier.Text = lswDOs.Items[index].SubItems[m_DOColumn].Text;
					txtDOModifier.Location = bounds.Location;
					txtDOModifier.Size = bounds.Size;
					txtDOModifier.Visible = true;
					txtDOModifier.BackColor = System.Drawing.SystemColors.Highlight;
					txtDOModifier.BorderColor = System.Drawing.SystemColors.Highlight;
					txtDOModifier.ForeColor = System.Drawing.SystemColors.HighlightText;
					txtDOModifier.Refresh();
				}
			}
		}
		#endregion
		#region Commands
		/// <summary>
		/// Paints the progress panel only while App.Progress is positive. The bar and its
		/// percentage text are drawn into an off-screen bitmap first, and that bitmap is then
		/// copied to the status bar's graphics.
		/// </summary>
		private void DrawProgressBar(object sender, System.Windows.Forms.StatusBarDrawItemEventArgs sbdevent)
		{
			if (App.Progress > 0)
			{
				Bitmap bmp = new Bitmap(stbProgress.Width, stbProgress.Width);
				Graphics g = Graphics.FromImage(bmp);
				
				g.SmoothingMode = SmoothingMode.Default;
				
				g.Clear(SystemColors.Control);
				
				StringFormat format = new StringFormat();
				format.LineAlignment = StringAlignment.Center;
				format.Alignment = StringAlignment.Center;
				
				// The bar width is a share of the panel width minus 2. For example, 40% of a
				// 202-pixel panel gives 80 pixels.
				int length = (int)((float)App.Progress / 100 * (sbdevent.Bounds.Width - 2));
				
				Rectangle rect = new Rectangle(sbdevent.Bounds.X, sbdevent.Bounds.Y + 2, length, sbdevent.Bounds.Height - 4);
				
				// An angle of 0 runs the gradient left to right, from dark blue to light blue.
				LinearGradientBrush brush = new LinearGradientBrush(rect, Color.DarkBlue, Color.LightBlue, 0, false);
				g.FillRectangle(brush, rect);
				
				// The format string drops decimals, so a progress of 37.6 would show as "38%".
				g.DrawString(String.Format("{0:#0}%", App.Progress), this.Font, Brushes.White, sbdevent.Bounds, format);
				
				brush.Dispose();
				format.Dispose();
				sbdevent.Graphics.DrawImage(bmp, 0, 0);
				
				bmp.Dispose();
			}
		}
		/// <summary>
		/// Escape sets App.Abort for any running operation to see. Return clears the typed-key
		/// buffer.
		/// </summary>
		private void MainForm_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == System.Windows.Forms.Keys.Escape)
			{
				App.Abort = true;
			}
			if (e.KeyCode == System.Windows.Forms.Keys.Return)
			{
				this.easteregg = "";
			}
		}
		
		private void MainForm_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Every typed character is appended to the buffer. The buffer is emptied once it grows
			// past 50 characters, so it never grows without bound.
			this.easteregg = this.easteregg + e.KeyChar.ToString();
			
			if (this.easteregg.Length > 50)
			{
				this.easteregg = "";
			}
			
			// Typing "DEBUGMODE" in any case toggles App.PLCRamMode and clears the buffer, so the
			// word must be typed in full again to toggle back. The length check skips the search
			// until at least nine characters are buffered.
			if (this.easteregg.Length >= 9 && this.easteregg.ToUpper().IndexOf("DEBUGMODE") > -1)
			{
				this.easteregg = "";
				if (App.PLCRamMode)
				{
					App.PLCRamMode = false;
				}
				else
				{
					App.PLCRamMode = true;
				}
				
				if (App.PLCRamMode)
				{
					// The title bar shows a warning while RAM mode is on and goes back to the
					// product name when it is off.
					this.Text = "ATTENZIONE SI E' IN MODALITA' PLC DEBUG MODE";
				}
				else
				{
					this.Text = System.Windows.Forms.Application.ProductName;
				}
			}
		}

		#region Plc Menu Commands
		
		//Duplica una centrale
		private void m_mnuPLCDuplicate_Click(object sender, System.EventArgs e)
		{
			if (this.trwExplorer.SelectedNode is PLCNode)
			{
				
				// The clone keeps the original's project. The dialog edits the clone, so
				// cancelling leaves the project untouched.
				PLC plc = (PLC)CurrentPLC.Clone();
				plc.Project = CurrentPLC.Project;
				
				PLCSketch.UI.UIModifyPLC ui = new PLCSketch.UI.UIModifyPLC(plc, false);
				
				if (ui.ShowDialog(this) == DialogResult.OK)
				{
					// The original PLC's folder is copied to the new path with overwrite. It is
					// only added and saved after the dialog is confirmed.
					LorleLor.IO.FileSystem.CopyDirectory(new System.IO.DirectoryInfo(CurrentPLC.Path), plc.Path, true);
					this.Project.PLCs.Add(plc);
					plc.Settings.Kernel.Code = plc.Code;
					plc.Save();
					InsertPLCNode(plc, m_projectNode);
					// The unique ID is assigned after Save and after the tree node is inserted.
					plc.UniqueID = plc.Project.GetNewUniqueID();
				}
			}
			// The PLC view is refilled on every call, even when the dialog was cancelled or the
			// selection was not a PLC.
			RefillPLC();
		}
		
		//Cancella una centrale
		private void m_mnuPLCDelete_Click(object sender, System.EventArgs e)
		{
			if (CurrentPLC == null) return;
			if (this.trwExplorer.SelectedNode is PLCNode)
			{
				if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEPLC"), CurrentPLC.Name, CurrentPLC.Code), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					// The folder is deleted first, then the PLC is removed from the project and
					// tree, and then the project is saved. Any exception along this chain shows
					// the cannot-delete message, and steps already done stay done.
					System.IO.DirectoryInfo plcDir = new System.IO.DirectoryInfo(CurrentPLC.Path);
					try
					{
						if (plcDir.Exists)
						{
							plcDir.Delete(true);
						}
						this.Project.PLCs.Remove(CurrentPLC);
						trwExplorer.SelectedNode.Remove();
						this.SaveOnlyProject();
						
						//cerca se nell'mdi aperate dei programmi fbd della plc e li chiude
						foreach (Form f in this.MdiChildren)
						{
							if (f is UIFBDProgram)
							{
								if ((f as UIFBDProgram).Plc.Name == CurrentPLC.Name)
								{
									(f as UIFBDProgram).CloseAnyway();
								}
							}
						}
						
						CurrentPLC = null;
						RefillPLC();
					}
					catch
					{
						MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTDELETEPLC"), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
			}
		}
		
		//Imposta la centrale come master
		private void m_mnuPLCSetMaster_Click(object sender, System.EventArgs e)
		{
			// Every PLC loses master status before the current one is checked. So with no current
			// PLC, the project ends up with no master at all.
			foreach (PLC p in this.Project.PLCs)
			{
				p.Master = false;
			}
			
			PLC plc = this.GetCurrentPLC();
			if (plc == null)
				return;
			plc.Master = true;
			
			// The master's code is also stored in the compiler settings, so compilation can tell
			// which PLC is the master.
			this.Project.CompilerSettings.MasterPLCCode = plc.Code;
			
			// Every PLC node directly under the first root node is reset to its non-debug image
			// before the selected node is marked.
			foreach (System.Windows.Forms.TreeNode n in this.trwExplorer.Nodes[0].Nodes)
			{
				if (n is PLCNode)
				{
					n.SelectedImageIndex = (n as PLCNode).NoDebugModeImage;
					n.ImageIndex = (n as PLCNode).NoDebugModeImage;
				}
			}
			
			this.trwExplorer.SelectedNode.SelectedImageIndex = 19;
			this.trwExplorer.SelectedNode.ImageIndex = 19;
		}

		#endregion
		#region HMI Commands
		
		/// <summary>
		/// Removes the selected HMI from the project list and the tree, after a Yes in the
		/// confirmation dialog.
		/// </summary>
		private void m_mnuHMIDelete_Click(object sender, System.EventArgs e)
		{
			if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is HMITreeNode)
			{
				if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEHMI"), ((HMI)trwExplorer.SelectedNode.Tag).Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					m_project.HMIs.Remove(trwExplorer.SelectedNode.Tag);
					this.trwExplorer.SelectedNode.Remove();
				}
			}
		}
		
		private void m_mnuHMIProperties_Click(object sender, System.EventArgs e)
		{
			if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is HMITreeNode)
			{
				// The wait cursor covers only the dialog's construction, not the time it is shown.
				Cursor = Cursors.WaitCursor;
				PLCSketch.UI.UIModifyHMITree ui = new PLCSketch.UI.UIModifyHMITree((HMI)trwExplorer.SelectedNode.Tag, this.Project);
				Cursor = Cursors.Arrow;
				
				if (ui.ShowDialog(this) == DialogResult.OK)
				{
					HMI hmi = ui.HMI;
					HMI oldHMI = (HMI)trwExplorer.SelectedNode.Tag;
					
					// The edited HMI replaces the old one at the same position, so the project
					// order is kept. If the old one is not found, the edited one is appended.
					int index = this.Project.HMIs.IndexOf(oldHMI);
					this.Project.HMIs.Remove(oldHMI);
					
					if (index >= 0)
					{
						this.Project.HMIs.Insert(index, hmi);
					}
					else
					{
						this.Project.HMIs.Add(hmi);
					}
					
					if (hmi is HMIExtended)
					{
						// Extended HMIs take their name and code from their panel. The node shows
						// the code as two hex digits, so code 10 with name Pump shows "(0AH)
						// Pump".
						hmi.Name = (hmi as HMIExtended).Panel.Name;
						hmi.DisplayCode = (hmi as HMIExtended).Panel.Code;
						trwExplorer.SelectedNode.Tag = hmi;
						trwExplorer.SelectedNode.Text = string.Format("({0:X2}H) {1}", hmi.DisplayCode, hmi.Name);
					}
					else
					{
						trwExplorer.SelectedNode.Tag = hmi;
						if(hmi.UseTele)
						{
							// The node still has the old name at this point, so old and new names
							// are passed before the text is overwritten.
							TeleNameIsChanged(trwExplorer.SelectedNode.Text, hmi.Name);
						}
						trwExplorer.SelectedNode.Text = hmi.Name;
					}
					this.FillTele();
				}
			}
			
		}
		
		private void m_mnuHMICopy_Click(object sender, System.EventArgs e)
		{
			if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is HMITreeNode)
			{
				// The selected HMI object itself is kept for a later paste, not a copy of it.
				m_copyhmi = (HMI)trwExplorer.SelectedNode.Tag;
			}
		}
		#endregion
		
		#endregion
	}
}
