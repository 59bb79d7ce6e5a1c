/*
 * Edits watch values in place in two list views and writes them to the current PLC over
 * App.Channel. Clicking a row while the PLC is running lays an ExTextBox over the value cell,
 * fills it with the cell text and sets its input filter and MaxLength by the watch's Pin type.
 * Pressing Enter converts the text to bytes and writes them to the controller, or sets or resets a
 * single bit for BIT watches. Only after the write returns without an exception do the cell and
 * the Watch take the new value. The variable list also offers a hex column: the click handler
 * records the mode in WatchModifierType, and the Enter handler reads it to parse the text and
 * choose which cell to update.
 */
using System;
using System.Globalization;
using System.Text;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor;
using Microsoft.Win32;


namespace PLCSketch
{
	/// <summary>
	/// Descrizione di riepilogo per MainForm.
	/// </summary>
	public partial class MainForm : System.Windows.Forms.Form
	{
		private void ReadDiagnostic(bool firsttime)
		{
		}
		private void txtPropertyWatchModifier_Enter(object sender, System.EventArgs e)
		{
			// Runs when the box gains focus, not on the Enter key. It sets m_writingpossible and
			// switches from the highlight colours set when the box was shown to normal editing
			// colours.
			m_writingpossible=true;
			txtPropertyWatchModifier.BackColor=SystemColors.HighlightText;
			txtPropertyWatchModifier.ForeColor=SystemColors.WindowText;
			txtPropertyWatchModifier.BorderColor=SystemColors.HighlightText;
		}
		// EnterPress dalla griglia
		private void txtPropertyWatchModifier_EnterPress(object sender, RalroVio.Controls.EnterPressEventArgs e)
		{
			// Puts back the highlight colours before the write is tried.
			txtPropertyWatchModifier.BackColor=SystemColors.Highlight;
			txtPropertyWatchModifier.ForeColor=SystemColors.HighlightText;
			// With no selected row nothing is written, but the box is still hidden at the end.
			if(lswPropertyWatches.SelectedIndices.Count>0)
			{
				PLC plc=GetCurrentPLC();
				// Each row's Tag carries its Watch, which supplies the type, the address and, for
				// bits, the bit index.
				Watch watch=(Watch)lswPropertyWatches.SelectedItems[0].Tag;
				// A bit becomes true only when the text is exactly "1". Any other text, including
				// "0" or an empty box, writes false.
				if(watch.Type==RalroVio.Controls.Pin.Types.BIT)
				{
					try
					{
						// A failed bit write is swallowed, and the cell and watch take the typed
						// text only once the write has succeeded.
						App.Channel.SRBitMemory(plc.Code,watch.AbsoluteAddress,watch.Bit,(txtPropertyWatchModifier.Text=="1")?true:false); 
						lswPropertyWatches.SelectedItems[0].SubItems[4].Text=txtPropertyWatchModifier.Text;
						watch.Value=txtPropertyWatchModifier.Text;
						watch.Modifyng=true;
					}
					catch
					{
					}
				}
				else
				{
					try
					{
						// The buffer length comes from Pin.TypeLen for the watch type. Array.Copy
						// below takes only the first content.Length bytes of the BitConverter
						// output, so a 4-byte Int32 result written to a 2-byte slot sends its
						// first two bytes. A type with no case here leaves scontent null, and
						// Array.Copy then throws.
						byte[] content=new byte[Pin.TypeLen[(int)watch.Type]];
						byte[] scontent=null;
						switch(watch.Type)
						{
							case Pin.Types.BYTE:
								// Convert throws OverflowException when the value is out of range,
								// for example 300 for a BYTE. In this list that exception is
								// swallowed, and the box simply closes.
								scontent=System.BitConverter.GetBytes(System.Convert.ToByte(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.SBYTE:
								scontent=System.BitConverter.GetBytes(System.Convert.ToSByte(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.SHORT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToInt16(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.UNSIGNED_SHORT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt16(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.INT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToInt32(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.UNSIGNED_INT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.LONG:
								// LONG is converted as Int32 here, while UNSIGNED_LONG uses UInt32.
								scontent=System.BitConverter.GetBytes(System.Convert.ToInt32(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.UNSIGNED_LONG:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtPropertyWatchModifier.Value));
								break;
							case Pin.Types.REAL:
								// REAL is parsed from Text with the invariant culture, so the
								// decimal separator is '.' whatever the system locale is.
								scontent=System.BitConverter.GetBytes((float.Parse(this.txtPropertyWatchModifier.Text,System.Globalization.CultureInfo.InvariantCulture)));
								break;
						}
						Array.Copy(scontent,0,content,0,content.Length);
						// The write is addressed by the PLC code and the watch's absolute address.
						// The watch and the cell are updated only if this call returns.
						App.Channel.WriteRam(plc.Code,watch.AbsoluteAddress,content);
						watch.Value=txtPropertyWatchModifier.Text;
						watch.Modifyng=true;
						lswPropertyWatches.SelectedItems[0].SubItems[4].Text=txtPropertyWatchModifier.Text;
					}
					catch(Exception Eks)
					{ }
				}
			}
			// Hidden on every path, whether or not the write succeeded.
			txtPropertyWatchModifier.Visible=false;
		}
		// ESC dalla griglia
		private void txtPropertyWatchModifier_EscPress(object sender, System.EventArgs e)
		{
			// Esc discards the typed text without writing anything.
			this.txtPropertyWatchModifier.Visible=false;			
		}
		// Click su una colonna della griglia delle proprietà
		private void lswPropertyWatches_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			// Clicking a column header closes the editor and drops the edit.
			this.txtPropertyWatchModifier.Visible=false;			
		}
		// Click su una propietà
		private void lswPropertyWatches_Click(object sender, System.EventArgs e)
		{
			if (this.lswPropertyWatches.SelectedIndices.Count>0)
			{
				// Processes pending painting of the list before the editor is placed over it.
				this.lswPropertyWatches.Update();
				int i=lswPropertyWatches.SelectedIndices[0];
				Watch watch=(Watch)lswPropertyWatches.Items[i].Tag;
				// Values can only be edited while the current PLC reports Run. Otherwise the
				// editor is hidden.
				if(!GetCurrentPLC().Run)
					txtPropertyWatchModifier.Visible=false;
				else
				{
					Rectangle R=lswPropertyWatches.Items[i].GetBounds(ItemBoundsPortion.Entire);
					// Moves right past columns 0 to 3 to reach the value column. For widths 100,
					// 80, 60 and 50 the box starts 290 px from the row's left edge, plus the 6 px
					// inset below, and is 8 px narrower than column 4.
					R.X+=lswPropertyWatches.Columns[0].Width+lswPropertyWatches.Columns[1].Width+lswPropertyWatches.Columns[2].Width+lswPropertyWatches.Columns[3].Width;
					R.Width=lswPropertyWatches.Columns[4].Width-8;
					R.Y+=1;
					R.X+=6;
					// The editor starts with the value currently shown in the cell.
					txtPropertyWatchModifier.Text=lswPropertyWatches.Items[i].SubItems[4].Text;
					txtPropertyWatchModifier.Location=R.Location;
					txtPropertyWatchModifier.Size=R.Size;	
					txtPropertyWatchModifier.Visible=true;
					txtPropertyWatchModifier.BackColor=SystemColors.Highlight;
					txtPropertyWatchModifier.BorderColor=SystemColors.Highlight;
					txtPropertyWatchModifier.ForeColor=SystemColors.HighlightText;
					txtPropertyWatchModifier.Refresh();
					// Signed types reuse the SBYTE filter and unsigned types the BYTE filter, with
					// MaxLength sized to the text. For example, 6 fits "-32768" for SHORT, 5 fits
					// "65535" for UNSIGNED_SHORT and 11 fits "-2147483648" for LONG. Types without
					// a case keep the filter and length from the previous edit.
					switch(watch.Type)
					{
						case Pin.Types.BIT:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.BIT;
							txtPropertyWatchModifier.MaxLength=1;
							break;
						case Pin.Types.BYTE:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.BYTE;
							txtPropertyWatchModifier.MaxLength=3;
							break;
						case Pin.Types.SBYTE:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.SBYTE;
							txtPropertyWatchModifier.MaxLength=4;
							break;
						case Pin.Types.SHORT:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.SBYTE;
							txtPropertyWatchModifier.MaxLength=6;
							break;
						case Pin.Types.UNSIGNED_SHORT:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.BYTE;
							txtPropertyWatchModifier.MaxLength=5;
							break;
						case Pin.Types.INT:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.SBYTE;
							txtPropertyWatchModifier.MaxLength=8;
							break;
						case Pin.Types.UNSIGNED_INT:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.BYTE;
							txtPropertyWatchModifier.MaxLength=7;
							break;
						case Pin.Types.LONG:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.SBYTE;
							txtPropertyWatchModifier.MaxLength=11;
							break;
						case Pin.Types.UNSIGNED_LONG:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.BYTE;
							txtPropertyWatchModifier.MaxLength=10;
							break;
						case Pin.Types.REAL:
							txtPropertyWatchModifier.Filter=ExTextBox.Filters.REAL;
							txtPropertyWatchModifier.MaxLength=10;
							break;
					}					
				}
			}
		}
		#region Extra methods

		private void txtWatchModifier_Enter(object sender, System.EventArgs e)
		{
			// Same focus behaviour as the property editor: sets the flag and switches to editing
			// colours.
			m_writingpossible=true;
			txtWatchModifier.BackColor=SystemColors.HighlightText;
			txtWatchModifier.ForeColor=SystemColors.WindowText;
			txtWatchModifier.BorderColor=SystemColors.HighlightText;
		}

		private void txtWatchModifier_EnterPress(object sender, RalroVio.Controls.EnterPressEventArgs e)
		{
			txtWatchModifier.BackColor=SystemColors.Highlight;
			txtWatchModifier.ForeColor=SystemColors.HighlightText;
			// Unlike the property list, failures here are reported to the user, and the write path
			// depends on WatchModifierType as set by the last click.
			if(lswWatches.SelectedIndices.Count>0)
			{
				PLC plc=GetCurrentPLC();
				Watch watch=(Watch)lswWatches.SelectedItems[0].Tag;
				if(watch.Type==RalroVio.Controls.Pin.Types.BIT)
				{
					try
					{
						// As in the property list, the cell is updated only once the bit write
						// has succeeded.
						App.Channel.SRBitMemory(plc.Code,watch.AbsoluteAddress,watch.Bit,(txtWatchModifier.Text=="1")?true:false); 
						lswWatches.SelectedItems[0].SubItems[4].Text=txtWatchModifier.Text;
						watch.Value=txtWatchModifier.Text;
						watch.Modifyng=true;
					}
					catch
					{
					}
				}
				else
				{
					try
					{
						// The buffer is built as in the property list: the converted value's bytes
						// are truncated to Pin.TypeLen for the type.
						byte[] content=new byte[Pin.TypeLen[(int)watch.Type]];
						byte[] scontent=null;
						switch(watch.Type)
						{
							case Pin.Types.BYTE:
								scontent=System.BitConverter.GetBytes(System.Convert.ToByte(this.txtWatchModifier.Value));
								break;
							case Pin.Types.SBYTE:
								scontent=System.BitConverter.GetBytes(System.Convert.ToSByte(this.txtWatchModifier.Value));
								break;
							case Pin.Types.SHORT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToInt16(this.txtWatchModifier.Value));
								break;
							case Pin.Types.UNSIGNED_SHORT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt16(this.txtWatchModifier.Value));
								break;
							case Pin.Types.INT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToInt32(this.txtWatchModifier.Value));
								break;
							case Pin.Types.UNSIGNED_INT:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtWatchModifier.Value));
								break;
							case Pin.Types.LONG:
								scontent=System.BitConverter.GetBytes(System.Convert.ToInt32(this.txtWatchModifier.Value));
								break;
							case Pin.Types.UNSIGNED_LONG:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtWatchModifier.Value));
								break;
							case Pin.Types.REAL:
								// In hex mode the text is taken as the raw 32-bit pattern and is
								// not parsed as a number. For example, "3F800000" writes the bits
								// of 1.0f.
								if(this.WatchModifierType==ModifierType.HEX)
									scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtWatchModifier.Text,16));
								else
									scontent=System.BitConverter.GetBytes((float.Parse(this.txtWatchModifier.Text,System.Globalization.CultureInfo.InvariantCulture)));
								break;
							case Pin.Types.DT:
								// DT and TOD are written as unsigned 32-bit values taken from the
								// box's Value.
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtWatchModifier.Value));
								break;
							case Pin.Types.TOD:
								scontent=System.BitConverter.GetBytes(System.Convert.ToUInt32(this.txtWatchModifier.Value));
								break;
						}
						Array.Copy(scontent,0,content,0,content.Length);
						App.Channel.WriteRam(plc.Code,watch.AbsoluteAddress,content);
						// Decimal mode updates the value column with the typed text. Hex mode
						// stores the decimal equivalent in the Watch, so "FF" becomes "255" and
						// "3F800000" becomes "1065353216", and writes "0xFF" into the hex column
						// (SubItems[5]). The decimal cell is not touched in hex mode.
						if(this.WatchModifierType==ModifierType.DECIMAL)
						{
							lswWatches.SelectedItems[0].SubItems[4].Text=txtWatchModifier.Text;
							watch.Value=txtWatchModifier.Text;
							watch.Modifyng=true;
						}
						else if(this.WatchModifierType==ModifierType.HEX)
						{
							watch.Value=System.Convert.ToInt64(txtWatchModifier.Text,16).ToString();
							lswWatches.SelectedItems[0].SubItems[5].Text="0x"+txtWatchModifier.Text;
							watch.Modifyng=true;
						}
					}
					catch(OverflowException Eok)
					{
						// Raised by Convert for an out-of-range value, for example 300 for a BYTE
						// or more than eight hex digits for a UInt32.
						MessageBox.Show(App.Resources.GetString("MESSAGE_VARBADVALUE"),App.Resources.GetString("MESSAGE_CAPTION_VARCHANGE"),MessageBoxButtons.OK,MessageBoxIcon.Stop);	
					}
					catch(Exception Eks)	
					{ 
						// Any other failure, such as a format error or an exception from the
						// channel write, shows this fixed message text rather than a resource
						// string.
						MessageBox.Show("Non è stato possibile scrivere la variabile il controllore non risponde oppure la variabile è protetta dalla scrittura.",App.Resources.GetString("MESSAGE_OPERATIONFAILED"),MessageBoxButtons.OK,MessageBoxIcon.Stop);
					}
				}
			}
			// The editor closes after every Enter, whether the write succeeded or failed.
			txtWatchModifier.Visible=false;
		}

		// ESC dalla griglia
		private void txtWatchModifier_EscPress(object sender, System.EventArgs e)
		{
			this.txtWatchModifier.Visible=false;			
		}

		// Click su una colonna della griglia delle variabili
		private void lswWatches_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			this.txtWatchModifier.Visible=false;
		}

		// Click su una variabile
		private void lswWatches_Click(object sender, System.EventArgs e)
		{
			if (this.lswWatches.SelectedIndices.Count>0)
			{
				int i=lswWatches.SelectedIndices[0];
				Watch watch=(Watch)lswWatches.Items[i].Tag;
				// As in the property list, editing is allowed only while the current PLC is
				// running.
				if(!GetCurrentPLC().Run)
					txtWatchModifier.Visible=false;
				else
				{
					Rectangle CellR=lswWatches.Items[i].GetBounds(ItemBoundsPortion.Entire);
					// Two candidate boxes share the row's top plus one pixel and the row height:
					// the decimal box sits over column 4 and the hex box over column 5. Each is
					// inset 6 px and is 8 px narrower than its column.
					Rectangle DecimalR=new Rectangle(6+CellR.X+lswWatches.Columns[0].Width+lswWatches.Columns[1].Width+lswWatches.Columns[2].Width+lswWatches.Columns[3].Width,
						CellR.Top+1,
						lswWatches.Columns[4].Width-8,
						CellR.Height);
					Rectangle HexR=new Rectangle(6+CellR.X+lswWatches.Columns[0].Width+lswWatches.Columns[1].Width+lswWatches.Columns[2].Width+lswWatches.Columns[3].Width+lswWatches.Columns[4].Width,
						CellR.Top+1,
						lswWatches.Columns[5].Width-8,
						CellR.Height);
					Rectangle R;
					// The cursor position at click time, converted to list coordinates, picks the
					// mode. A click outside both cells returns without moving the editor or
					// changing WatchModifierType.
					if(DecimalR.Contains(lswWatches.PointToClient(Cursor.Position)))
					{
						WatchModifierType=ModifierType.DECIMAL;
						R=DecimalR;
						txtWatchModifier.Text=lswWatches.Items[i].SubItems[4].Text;
					}
					else if(HexR.Contains(lswWatches.PointToClient(Cursor.Position)))
					{
						WatchModifierType=ModifierType.HEX;
						R=HexR;
						string S=lswWatches.Items[i].SubItems[5].Text;
						// Strips the "0x" prefix only when something follows it, so "0x1A" becomes
						// "1A", while a bare "0x" is left unchanged.
						if(S.Length>2 && S.Substring(0,2)=="0x")
							S=S.Substring(2,S.Length-2);
						txtWatchModifier.Text=S;
					}
					else
						return;
					txtWatchModifier.Location=R.Location;
					txtWatchModifier.Size=R.Size;	
					txtWatchModifier.Visible=true;
					txtWatchModifier.BackColor=SystemColors.Highlight;
					txtWatchModifier.BorderColor=SystemColors.Highlight;
					txtWatchModifier.ForeColor=SystemColors.HighlightText;
					txtWatchModifier.Refresh();
					// Decimal limits match the property list. In hex mode MaxLength is two digits
					// per byte for several types: 2 for BYTE, 4 for SHORT, and 8 for LONG and
					// REAL.
					switch(watch.Type)
					{
						case Pin.Types.BIT:
							txtWatchModifier.Filter=ExTextBox.Filters.BIT;
							txtWatchModifier.MaxLength=1;
							break;
						case Pin.Types.BYTE:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.BYTE;
								txtWatchModifier.MaxLength=3;
							}
							else 
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=2;
							}
							break;
						case Pin.Types.SBYTE:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.SBYTE;
								txtWatchModifier.MaxLength=4;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=2;
							}
							break;
						case Pin.Types.SHORT:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.SBYTE;
								txtWatchModifier.MaxLength=6;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=4;
							}	
							break;
						case Pin.Types.UNSIGNED_SHORT:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.BYTE;
								txtWatchModifier.MaxLength=5;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=4;
							}	
							break;
						case Pin.Types.INT:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.SBYTE;
								txtWatchModifier.MaxLength=8;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=6;
							}
							break;
						case Pin.Types.UNSIGNED_INT:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.BYTE;
								txtWatchModifier.MaxLength=7;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=6;
							}
							break;
						case Pin.Types.LONG:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.SBYTE;
								txtWatchModifier.MaxLength=11;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=8;
							}
							break;
						case Pin.Types.UNSIGNED_LONG:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.BYTE;
								txtWatchModifier.MaxLength=10;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=8;
							}
							break;
						case Pin.Types.REAL:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.REAL;
								txtWatchModifier.MaxLength=10;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=8;
							}
							break;
						case Pin.Types.DT:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.BYTE;
								txtWatchModifier.MaxLength=7;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=6;
							}
							break;
						case Pin.Types.TOD:
							if(WatchModifierType==ModifierType.DECIMAL)
							{
								txtWatchModifier.Filter=ExTextBox.Filters.BYTE;
								txtWatchModifier.MaxLength=10;
							}
							else
							{
								txtWatchModifier.Filter=ExTextBox.Filters.HEX;
								txtWatchModifier.MaxLength=8;
							}
							break;

					}					
				}
			}
		}

		
		/// <summary>
		/// Same focus handling for the DAC editor: sets the shared flag and switches to normal
		/// editing colours.
		/// </summary>
		private void txtDACModifier_Enter(object sender, System.EventArgs e)
		{
			m_writingpossible=true;
			txtDACModifier.BackColor=SystemColors.HighlightText;
			txtDACModifier.ForeColor=SystemColors.WindowText;
			txtDACModifier.BorderColor=SystemColors.HighlightText;
		}
		#endregion
	}	
}
