/*
 * Turns an on/off time-schedule PLC block into byte buffers for the controller and into the node
 * trees that panels and HMI exports use. Configuration byte 8 holds the holiday count and the
 * daily, negate and multi-output flags. Byte 9 holds the band and festivity counts, and the bytes
 * from 10 up hold the setpoint address and the output addresses and masks. The count and mode
 * setters edit these bytes, show or hide the Y pins, resize the block shape and call
 * RebuildBuffers to resize both buffers. The generators and the two Parse methods all use the same
 * setpoint layout: four bytes per band per day, then one day-state byte, then two bytes per
 * festivity, then four bytes per holiday.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for POnOffBlock.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class POnOffBlockSA : CodeBlock
	{
		/// <summary>
		/// These serialized fields carry the shape size and the limits that the setters check.
		/// Reshape copies Columns and Rows into VarColumns and VarRows, and AfterDeserialize copies
		/// them back.
		/// </summary>
		[LorleLor.Serialization.BinSerializable(300)]
		public int VarRows;
		[LorleLor.Serialization.BinSerializable(301)]
		public int VarColumns;
		[LorleLor.Serialization.BinSerializable(302)]
		public bool CheckBandOverlapping;
		[LorleLor.Serialization.BinSerializable(303)]
		public string[] BandNames;
		[LorleLor.Serialization.BinSerializable(304)]
		public int MaxBands;
		[LorleLor.Serialization.BinSerializable(305)]
		public int MaxFestivities;
		[LorleLor.Serialization.BinSerializable(306)]
		public int MaxHolidays;

		/// <summary>
		/// Sets the size of the configuration buffer that the constructor allocates. RebuildBuffers
		/// later replaces it with 15 bytes, or with 12 + 3*TotalBands bytes in multi-output mode.
		/// </summary>
		protected const int CONFIG_BUFFER			= 16;	// POnOffSA: 15+1
		/// <summary>
		/// Its value 32 is the bit in configuration byte 8 that MultiBOutput reads and sets.
		/// </summary>
		protected const int SETPOINTS_BUFFER_DAILY	= 32;
		protected const int SETPOINTS_BUFFER_YEAR	= 293;

		/// <summary>
		/// Called after all the blocks are deserialized. This is a good place to rebuild internal constructors
		/// </summary>
		public override void AfterDeserialize()
		{
            // Restores the shape size from the serialized VarColumns and VarRows before rebuilding
            // the drawable shape.
            Columns = VarColumns;
            Rows = VarRows;
            base.CreateCompatibleShape();
		}

		/// <summary>
		/// The stored band count is one less than the real count, kept in the low nibble of byte 9,
		/// so the getter returns 1 to 16.
		/// </summary>
		public int TotalBands
		{
			// For example, if byte 9 is 0x32, the low nibble is 2, so this returns 3 bands.
			get { return (PrimitiveModule.ConfigurationBuffer[9]&15) + 1; }
			set
			{
				// A value above MaxBands is ignored with no change. A value of 0 is not rejected:
				// (0-1)&15 stores 15, which reads back as 16.
				if (value > MaxBands) return;
				PrimitiveModule.ConfigurationBuffer[9] &= 240;
				PrimitiveModule.ConfigurationBuffer[9] |= (byte)((value-1)&15);

				// In multi-output mode only pins Y1..Y(value) stay visible and Y is hidden. In
				// single-output mode every numbered pin is hidden and only Y shows. The pins
				// Y1..Y(MaxBands) must already exist, because GetPin is called for each of them.
				if (MultiBOutput)
				{
					for (int i=0; i<MaxBands; i++)
					{
						string name = "Y" + (i+1).ToString();
						if (value >= i+1) GetPin(name).Hide = false;
						else GetPin(name).Hide = true;
					}
					GetPin("Y").Hide = true;
				}
				else
				{
					for (int i=0; i<MaxBands; i++)
					{
						string name = "Y" + (i+1).ToString();
						GetPin(name).Hide = true;
					}
					GetPin("Y").Hide = false;
				}

                // Builds a new name list sized to the band count just stored, with defaults
                // F1..Fn. It then overlays as many old names as fit. For example, old names {A,B}
                // with 3 bands give {A,B,F3}; four old names with 2 bands keep only the first two.
                string[] bandNames = new string[TotalBands];
                for (int i = 0; i < TotalBands; i++)
                    bandNames[i] = "F" + (i + 1).ToString();

                if (BandNames != null)
                {
                    if (bandNames.Length >= BandNames.Length)
                        Array.Copy(BandNames, bandNames, BandNames.Length);
                    else
                        Array.Copy(BandNames, bandNames, bandNames.Length);
                }
                BandNames = bandNames;
				
				// Reshape reads the new TotalBands to size the rows. RebuildBuffers then resizes
				// the buffers to the new band count, keeping existing bytes, including byte 9 just
				// written.
				Reshape();
				RebuildBuffers();
			}
		}

		/// <summary>
		/// Resizes the drawable block. In multi-output mode it gets one row per band plus two; for
		/// example, 3 bands give 5 rows. In single-output mode Rows keeps its current value. The 4
		/// and 3 written first are replaced below by the current Columns and Rows, so VarColumns
		/// and VarRows always match what gets serialized.
		/// </summary>
		private void Reshape()
		{
            // Selects the drawable shape that CreateCompatibleShape then builds.
            this.BlockShape = RalroVio.Controls.Drawable.BlockShapes.POnOff;
            this.VarColumns = 4;
            this.VarRows = 3;

            if (this.MultiBOutput)
                this.Rows = this.TotalBands + 2;

            this.VarColumns = this.Columns;
            this.VarRows = this.Rows;
            base.CreateCompatibleShape();
		}

		/// <summary>
		/// The festivity count sits in the high nibble of byte 9, so at most 15 can be stored.
		/// Writing it leaves the band nibble unchanged.
		/// </summary>
		public int TotalFestivities
		{
			get { return ((PrimitiveModule.ConfigurationBuffer[9]&240)>>4); }
			set 
			{
				// A value above MaxFestivities is ignored. Otherwise the low nibble is kept by
				// masking with 15, and value&15 is shifted into the high nibble.
				if (value > MaxFestivities) return;
				PrimitiveModule.ConfigurationBuffer[9] &= 15;
				PrimitiveModule.ConfigurationBuffer[9] |= (byte)((value&15)<<4);
				RebuildBuffers();
			}
		}

		/// <summary>
		/// The holiday count uses the three low bits of byte 8 (0 to 7). Masking with 248 keeps the
		/// flag bits above them.
		/// </summary>
		public int TotalHolidays
		{
			get { return (PrimitiveModule.ConfigurationBuffer[8]&7); }
			set 
			{
				if (value > MaxHolidays) return;
				PrimitiveModule.ConfigurationBuffer[8] &= 248;
				PrimitiveModule.ConfigurationBuffer[8] |= (byte)((value&7));
				RebuildBuffers();
			}
		}

		/// <summary>
		/// Resizes both buffers of the primitive module. Bytes that fit in the new size are copied
		/// over, and any added bytes start at zero. A null old buffer gives an all-zero new one. It
		/// must run after any change to the band, festivity or holiday count, and whenever the
		/// output mode needs more configuration bytes.
		/// </summary>
		private void RebuildBuffers()
		{
			int size = 0;
			// Setpoint size is 28 bytes per band (4 bytes for each of 7 days), plus one day-state
			// byte, 2 bytes per festivity and 4 per holiday. For example, 4 bands, 12 festivities
			// and 4 holidays give 112 + 1 + 24 + 16 = 153 bytes. Both branches reserve the full
			// weekly area.
			if (Daily)	size = TotalBands*4*7 + 1 + TotalFestivities*2 + TotalHolidays*4;
			else		size = TotalBands*4*7 + 1 + TotalFestivities*2 + TotalHolidays*4;

			// set the setpoint but maintain what is possible
			byte[] tmp = new byte[size];
			// Only the first size bytes of the old setpoints are copied, so shrinking a count cuts
			// off the trailing festivity or holiday bytes.
			if (PrimitiveModule.DefaultSetpointBuffer != null) 
			{
				for (int i=0; i<size; i++)
					if (i < PrimitiveModule.DefaultSetpointBuffer.Length) tmp[i] = PrimitiveModule.DefaultSetpointBuffer[i];
			}
			PrimitiveModule.DefaultSetpointBuffer = tmp;

			// Multi-output mode needs one three-byte address and mask slot per band, starting at
			// byte 12. For example, 4 bands give 12 + 12 = 24 bytes, which is enough for
			// SetMaskY(3) at byte 23.
			if (MultiBOutput) size = 12 + TotalBands*3;
			else size = 15;

			// set the configuration but maintain what is possible
			tmp = new byte[size];
			if (PrimitiveModule.ConfigurationBuffer != null) 
			{
				for (int i=0; i<size; i++)
					if (i < PrimitiveModule.ConfigurationBuffer.Length) tmp[i] = PrimitiveModule.ConfigurationBuffer[i];
			}
			PrimitiveModule.ConfigurationBuffer = tmp;
		}


		/// <summary>
		/// The setpoint address is stored as a 16-bit value in configuration bytes 10 and 11, and
		/// only the low 16 bits of a set value are kept.
		/// </summary>
		public override int  SetpointAddress
		{
			get 
			{
                int index = 10;
                // On a little-endian host, 0x1234 is held as byte 10 = 0x34 and byte 11 = 0x12.
                // Padding with two zero bytes rebuilds it as the int 0x1234.
                return BitConverter.ToInt32(new byte[4] { PrimitiveModule.ConfigurationBuffer[index],
            PrimitiveModule.ConfigurationBuffer[index + 1], 0, 0 }, 0);
			}
			set	
			{
                byte[] tmp;
                int index;

                index = 10;
                // GetBytes gives the int in host byte order, and only its first two bytes are
                // stored, matching what the getter reads back.
                tmp = BitConverter.GetBytes(value);

                this.PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
                this.PrimitiveModule.ConfigurationBuffer[index + 1] = tmp[1];
			}
		}

		/// <summary>
		/// Multi-output mode is bit value 32 of byte 8. The setter does not call RebuildBuffers, so
		/// the configuration buffer reaches 12 + 3*bands bytes only when TotalBands,
		/// TotalFestivities, TotalHolidays or Daily is next set.
		/// </summary>
		public bool MultiBOutput
		{
			get { return ((PrimitiveModule.ConfigurationBuffer[8]&SETPOINTS_BUFFER_DAILY) == SETPOINTS_BUFFER_DAILY); }
			set 
			{
				if (value)
				{
					// Turning multi-output on shows every pin up to MaxBands, not just the first
					// TotalBands as the TotalBands setter does. Clearing uses mask 223, which
					// keeps every bit except 32.
					PrimitiveModule.ConfigurationBuffer[8] |= SETPOINTS_BUFFER_DAILY;

					// show the correct pins
					GetPin("Y").Hide = true;
					for (int i=0; i<MaxBands; i++)
					{
						string name = "Y" + (i+1).ToString();
						GetPin(name).Hide = false;
					}
				}
				else
				{
					PrimitiveModule.ConfigurationBuffer[8] &= 223;

					// show the correct pins
					GetPin("Y").Hide = false;
					for (int i=0; i<MaxBands; i++)
					{
						string name = "Y" + (i+1).ToString();
						GetPin(name).Hide = true;
					}
				}

				Reshape();
			}
		}

		/// <summary>
		/// Daily mode is bit value 8 of byte 8. It picks the block image and rebuilds the buffers,
		/// though both modes compute the same buffer size.
		/// </summary>
		public bool Daily
		{
			get { return ((PrimitiveModule.ConfigurationBuffer[8]&8) == 8); }
			set 
			{
				if (value)
				{
					PrimitiveModule.ConfigurationBuffer[8] |= 8;
					ImageResource = "IMG_PONOFFDAILY";
					RebuildBuffers();
				}
				else
				{
					PrimitiveModule.ConfigurationBuffer[8] &= 247;
					ImageResource = "IMG_PONOFF";
					RebuildBuffers();
				}
			}
		}

		/// <summary>
		/// Bit value 16 of byte 8 is the single negate flag for every output. Mask 239 clears only
		/// that bit.
		/// </summary>
		public bool NegateY
		{
			set
			{ 
				if (value) PrimitiveModule.ConfigurationBuffer[8] |=  16;
				else PrimitiveModule.ConfigurationBuffer[8] &= 239;
			}
		}

		/// <summary>
		/// Stores the low two bytes of the single output's address at configuration bytes 12 and
		/// 13, in the same byte order as SetpointAddress.
		/// </summary>
		public int AddressY
		{
			set 
			{
 				byte[] tmp;
				int index = 12;

				tmp = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[index] = tmp[0];
				PrimitiveModule.ConfigurationBuffer[index+1]  = tmp[1];
			}
		}

		/// <summary>
		/// Stores a one-bit mask at byte 14; for example, bit 5 gives 32. Because of the byte cast,
		/// bit numbers of 8 or more give 0.
		/// </summary>
		public byte MaskY
		{
			set { PrimitiveModule.ConfigurationBuffer[14] = (byte)(1<<value); }
		}

		/// <summary>
		/// Writes the address for output slot index into the three-byte slot at 12 + 3*index. Slot
		/// 0 uses bytes 12 and 13, and slot 1 uses bytes 15 and 16. The buffer must already be long
		/// enough for that slot.
		/// </summary>
		public void SetAddressY(int index, int value)
		{
			byte[] tmp;
			int config_index = 12 + index*3;

			tmp = BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[config_index] = tmp[0];
			PrimitiveModule.ConfigurationBuffer[config_index+1]  = tmp[1];
		}

		/// <summary>
		/// Writes the mask for slot index at byte 14 + 3*index; for example, slot 1 uses byte 17,
		/// right after its address bytes.
		/// </summary>
		public void SetMaskY(int index, byte value)
		{
			PrimitiveModule.ConfigurationBuffer[14+index*3] = (byte)(1<<value);
		}

		/// <summary>
		/// Builds the panel tree for this block. First come the output-state nodes, then the
		/// setpoint editors: in daily mode one line per band, in weekly mode one group per day
		/// holding one line per band plus a day-disable flag. Output nodes use the block's
		/// UniqueID, and setpoint lines and day groups use UniqueID + 16384, so their sub codes
		/// cannot collide.
		/// </summary>
		public override GroupNode GenerateNodeforDisplay(PLC plc)
		{
			GroupNode group = new GroupNode();

			if (this.Remark != "") group.SetDisplayString(this.Remark, false);
			else group.String = this.Name;
			
			// Sub code 0 marks the block group itself inside the PLC and block code pair.
			BaseNode.Panel_SetPLCCode(ref group.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode(ref group.ID, this.UniqueID );
			BaseNode.Panel_SetSubCode(ref group.ID, 0);
			group.Category = BaseNode.Categories.PONOFF_NODE;

        	string tmpVarName = "";

			VariablesNode vg;
			PanelVariable var;
			RalroVio.Controls.Pin p;
			// A single output gets one read-only node with sub code CODE_Y. Multi-output mode gets
			// one node per band with sub codes CODE_Y1 + i; for example, 4 bands give 247 to 250,
			// which still fits in a byte.
			if (!this.MultiBOutput) 
			{	
				// onoff state
				vg = new VariablesNode();
				var = new PanelVariable();
				vg.Variables.Add(var);

				BaseNode.Panel_SetPLCCode(ref vg.ID, plc.UniqueID);
				BaseNode.Panel_SetBlockCode(ref vg.ID, this.UniqueID );
				tmpVarName="Y";
				BaseNode.Panel_SetSubCode(ref vg.ID, (byte)PONOFF_SUBIDS.CODE_Y);
				vg.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
				vg.Name = tmpVarName;
				vg.String = "Stato";
				vg.Export = true;

				var.AccessRights = HMI.AccessRights.READABLE;
				var.Code = plc.Code;
				var.OneText = "On";
				var.ZeroText = "Off";
				var.RightAlign = true;

				p = this.GetPin(tmpVarName);
				FillDigitalNode(ref var, ref p);

				// Right-aligns the value in a 24-character panel line by starting it at 24 minus
				// the width of its standard display string.
				var.StartData = 24-var.GetStandardEUDisplayString(var.Type).Length;
				group.AddNode(vg);
			}
			else
			{
				// The multi-output loop sets Remark twice to the same text. tmpVarName ends up as
				// Y(i+1), which names the node and selects the pin for FillDigitalNode.
				for (int i=0; i<TotalBands; i++)
				{
					// onoff state
					vg = new VariablesNode();
					var = new PanelVariable();
					vg.Variables.Add(var);

					BaseNode.Panel_SetPLCCode(ref vg.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode(ref vg.ID, this.UniqueID );
					tmpVarName="Y";
					vg.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
					tmpVarName = "Y" + (i+1).ToString();
					// Sub code is CODE_Y1 + i, so band 1 maps to 247.
					BaseNode.Panel_SetSubCode(ref vg.ID,(byte) ((byte)PONOFF_SUBIDS.CODE_Y1+i));
					vg.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_Y");
					vg.Name = tmpVarName;
					vg.String = "Stato Fascia " + (i+1).ToString();
					vg.Export = true;

					var.AccessRights = HMI.AccessRights.READABLE;
					var.Code = plc.Code;
					var.OneText = "On";
					var.ZeroText = "Off";
					var.RightAlign = true;

					p = this.GetPin(tmpVarName);
					FillDigitalNode(ref var, ref p);

					var.StartData = 24-var.GetStandardEUDisplayString(var.Type).Length;
					group.AddNode(vg);
				}
			}

			// These three arrays are indexed by day, Monday first. Weekly mode uses days for group
			// labels and codes for day-flag sub codes. varNames is assigned to a node name that is
			// later overwritten.
			string[] days = new string[7] { "Lunedi", "Martedi", "Mercoledi", "Giovedi", "Venerdi", "Sabato", "Domenica" };
			string[] varNames = new string[7]  { "MonState", "TueState", "WenState", "ThuState", "FriState", "SatState", "SunState" };
			int[] codes = new int[7]{ (int)PONOFF_SUBIDS.CODE_MONDAY_STATE, (int)PONOFF_SUBIDS.CODE_TUESDAY_STATE, (int)PONOFF_SUBIDS.CODE_WENESDAY_STATE, (int)PONOFF_SUBIDS.CODE_THURSDAY_STATE, (int)PONOFF_SUBIDS.CODE_FRIDAY_STATE, (int)PONOFF_SUBIDS.CODE_SATURDAY_STATE, (int)PONOFF_SUBIDS.CODE_SUNDAY_STATE };
			// Each band line holds four one-byte editable fields read from the setpoint buffer. At
			// band offset i*4, the fields are start hour at +1, start minute at +0, stop hour at
			// +3 and stop minute at +2, the same layout the Parse methods use.
			if (Daily)
			{
				for (int i=0; i<TotalBands; i++)
				{
					// use this I know that there are no checkcycle
					VariablesNode vgCompare = new VariablesNode();
					// Groups the four variables of one band into a single compare line.
					vgCompare.VariablesCompare = 1;

					PanelVariable variable = new PanelVariable();
                    PanelVariable variable2 = new PanelVariable();
                    PanelVariable variable3 = new PanelVariable();
                    PanelVariable variable4 = new PanelVariable();

					vgCompare.AccessLevel = 1;

					vgCompare.Variables.Add(variable);
                    vgCompare.Variables.Add(variable2);
                    vgCompare.Variables.Add(variable3);
                    vgCompare.Variables.Add(variable4);

					System.Text.StringBuilder padText = new System.Text.StringBuilder(("Fascia " + (i+1).ToString()).PadRight(24, ' '));
					// The line is "Fascia n" padded to 24 characters, with ':' at columns 14 and
					// 20. The four fields start at columns 13, 16, 19 and 22.
					padText[14] = ':'; padText[20] = ':';
					vgCompare.String = padText.ToString();
					vgCompare.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");

					BaseNode.Panel_SetPLCCode(ref vgCompare.ID, plc.UniqueID);
					// Setpoint lines use UniqueID + 16384 with sub code equal to the band index,
					// so they stay apart from the output nodes under UniqueID.
					BaseNode.Panel_SetBlockCode(ref vgCompare.ID, this.UniqueID + 16384);
					BaseNode.Panel_SetSubCode(ref vgCompare.ID, (byte)i);

					variable.CyclicMode = true;
                    variable2.CyclicMode = true;
                    variable3.CyclicMode = true;
                    variable4.CyclicMode = true;

					variable.EnterMode = true;
                    variable2.EnterMode = true;
                    variable3.EnterMode = true;
                    variable4.EnterMode = true;

					variable.StartData = 13;
                    variable2.StartData = 16;
                    variable3.StartData = 19;
                    variable4.StartData = 22;

					variable.Code = plc.Code;
					variable.EUCode = 1;
					variable.AccessRights = HMI.AccessRights.WRITEABLE;
					variable.Type = RalroVio.Controls.Pin.Types.TINT;
					variable.Len = 1;
					variable.MinValue = 0;
					variable.MaxValue = 23;
					variable.BinaryFormat = true;
					variable.Base = 10;
					variable.Digits = 0;
					variable.RightAlign = false;
                    // Hours allow 0 to 23 and minutes 0 to 59. Each value is a single binary byte
                    // shown in base 10 with no decimals.
                    variable.Address = this.PrimitiveModule.SetpointsBufferAddress + (i * 4) + 1;

					variable2.Code = plc.Code;
					variable2.EUCode = 0;
					variable2.AccessRights = HMI.AccessRights.WRITEABLE;
					variable2.Type = RalroVio.Controls.Pin.Types.TINT;
					variable2.Len = 1;
					variable2.MinValue = 0;
					variable2.MaxValue = 59;
					variable2.BinaryFormat = true;
					variable2.Base = 10;
					variable2.Digits = 0;
					variable2.RightAlign = false;
                    variable2.Address = this.PrimitiveModule.SetpointsBufferAddress + (i * 4);

					variable3.Code = plc.Code;
					variable3.EUCode = 1;
					variable3.AccessRights = HMI.AccessRights.WRITEABLE;
					variable3.Type = RalroVio.Controls.Pin.Types.TINT;
					variable3.Len = 1;
					variable3.MinValue = 0;
					variable3.MaxValue = 23;
					variable3.BinaryFormat = true;
					variable3.Base = 10;
					variable3.Digits = 0;
					variable3.RightAlign = false;
                    variable3.Address = this.PrimitiveModule.SetpointsBufferAddress + (i * 4) + 3;

					variable4.Code = plc.Code;
					variable4.EUCode = 0;
					variable4.AccessRights = HMI.AccessRights.WRITEABLE;
					variable4.Type = RalroVio.Controls.Pin.Types.TINT;
					variable4.Len = 1;
					variable4.MinValue = 0;
					variable4.MaxValue = 59;
					variable4.BinaryFormat = true;
					variable4.Base = 10;
					variable4.Digits = 0;
					variable4.RightAlign = false;
                    variable4.Address = this.PrimitiveModule.SetpointsBufferAddress + (i * 4) + 2;

					group.AddNode(vgCompare);
				}
			}
			else
			{
				// Weekly mode gives each day a group with sub code 245 + k (245 to 251) under
				// UniqueID + 16384. Each group holds TotalBands band lines and the day-disable
				// flag.
				for (int k=0; k<7 /*days*/; k++)
				{
					GroupNode tmpGroup = new GroupNode(this.Name);
					BaseNode.Panel_SetPLCCode(ref tmpGroup.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode(ref tmpGroup.ID, this.UniqueID + 16384);
					BaseNode.Panel_SetSubCode(ref tmpGroup.ID, (byte)(245 + k) );
					tmpGroup.String = days[k];

					group.AddNode(tmpGroup);

					for (int i=0; i<TotalBands; i++)
					{
						// use this I know that there are no checkcycle
						VariablesNode vgCompare = new VariablesNode();
						vgCompare.VariablesCompare = 1;

						PanelVariable variable = new PanelVariable();
                        PanelVariable variable2 = new PanelVariable();
                        PanelVariable variable3 = new PanelVariable();
                        PanelVariable variable4 = new PanelVariable();

						vgCompare.AccessLevel = 1;
						// Only the first PONOFFBands bands of the panel being compiled are
						// exported; later lines are still built.
						if (i < PanelCompiler.CompilingPanel.PONOFFBands) vgCompare.Export = true;
						else vgCompare.Export = false;

						vgCompare.Variables.Add(variable);
                        vgCompare.Variables.Add(variable2);
                        vgCompare.Variables.Add(variable3);
                        vgCompare.Variables.Add(variable4);
						
						System.Text.StringBuilder padText = new System.Text.StringBuilder(("Fascia " + (i+1).ToString()).PadRight(24, ' '));
						padText[14] = ':'; padText[20] = ':';
						vgCompare.String = padText.ToString();
						vgCompare.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");

						BaseNode.Panel_SetPLCCode(ref vgCompare.ID, plc.UniqueID);
						BaseNode.Panel_SetBlockCode(ref vgCompare.ID, this.UniqueID + 16384);
						// The sub code is (byte)(k*TotalBands + i). For TotalBands 4, day 6,
						// band 3 that is 24 + 3 = 27.
						BaseNode.Panel_SetSubCode(ref vgCompare.ID, (byte)(k*TotalBands + i) );

						variable.CyclicMode = true;
                        variable2.CyclicMode = true;
                        variable3.CyclicMode = true;
                        variable4.CyclicMode = true;

						variable.EnterMode = true;
                        variable2.EnterMode = true;
                        variable3.EnterMode = true;
                        variable4.EnterMode = true;

						variable.StartData = 13;
                        variable2.StartData = 16;
                        variable3.StartData = 19;
                        variable4.StartData = 22;

						variable.Code = plc.Code;
						variable.EUCode = 1;
						variable.AccessRights = HMI.AccessRights.WRITEABLE;
						variable.Type = RalroVio.Controls.Pin.Types.TINT;
						variable.Len = 1;
						variable.MinValue = 0;
						variable.MaxValue = 23;
						variable.BinaryFormat = true;
						variable.Base = 10;
						variable.Digits = 0;
                        variable.Address = this.PrimitiveModule.SetpointsBufferAddress + (k * TotalBands * 4) + (i * 4) + 1;

						variable2.Code = plc.Code;
						variable2.EUCode = 0;
						variable2.AccessRights = HMI.AccessRights.WRITEABLE;
						variable2.Type = RalroVio.Controls.Pin.Types.TINT;
						variable2.Len = 1;
						variable2.MinValue = 0;
						variable2.MaxValue = 59;
						variable2.BinaryFormat = true;
						variable2.Base = 10;
						variable2.Digits = 0;
                        variable2.Address = this.PrimitiveModule.SetpointsBufferAddress + (k * TotalBands * 4) + (i * 4);

						variable3.Code = plc.Code;
						variable3.EUCode = 1;
						variable3.AccessRights = HMI.AccessRights.WRITEABLE;
						variable3.Type = RalroVio.Controls.Pin.Types.TINT;
						variable3.Len = 1;
						variable3.MinValue = 0;
						variable3.MaxValue = 23;
						variable3.BinaryFormat = true;
						variable3.Base = 10;
						variable3.Digits = 0;
                        variable3.Address = this.PrimitiveModule.SetpointsBufferAddress + (k * TotalBands * 4) + (i * 4) + 3;

						variable4.Code = plc.Code;
						variable4.EUCode = 0;
						variable4.AccessRights = HMI.AccessRights.WRITEABLE;
						variable4.Type = RalroVio.Controls.Pin.Types.TINT;
						variable4.Len = 1;
						variable4.MinValue = 0;
						variable4.MaxValue = 59;
						variable4.BinaryFormat = true;
						variable4.Base = 10;
						variable4.Digits = 0;
                        variable4.Address = this.PrimitiveModule.SetpointsBufferAddress + (k * TotalBands * 4) + (i * 4) + 2;

						tmpGroup.AddNode(vgCompare);
					}

					vg = new VariablesNode();
					var = new PanelVariable();
					vg.Variables.Add(var);

					BaseNode.Panel_SetPLCCode(ref vg.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode(ref vg.ID, this.UniqueID );
					// Name and String are each assigned twice, and the later value wins. The flag
					// ends up named after tmpVarName, the last output pin name used above, with
					// the label "Disattiva Giorno".
					vg.String = tmpVarName;
					vg.Name = varNames[k];
					BaseNode.Panel_SetSubCode(ref vg.ID, (byte)codes[k] );
					// Day k is bit k of the day-state byte. Parse sets that bit when the day is
					// active.
					var.Bit = k;
					vg.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
					vg.Name = tmpVarName;
					vg.Export = true;
					vg.String = "Disattiva Giorno";
				
					var.AccessRights = HMI.AccessRights.WRITEABLE;
					var.Code = plc.Code;
					var.Type = RalroVio.Controls.Pin.Types.TBIT;
					var.Len = 1;
					// The byte comes after all seven days of bands, at SetpointAddress +
					// 28*TotalBands, for example +112 with 4 bands. This uses the configuration's
					// SetpointAddress rather than PrimitiveModule.SetpointsBufferAddress.
					var.Address = SetpointAddress + (4 * TotalBands * 7);// the bit address specifier is the address where the byte is (8 bit available)
					// A set bit means the day is active, so the answer to "Disattiva Giorno" is
					// "NO" for 1 and "SI" for 0.
					var.ZeroText = "SI";
					var.OneText = "NO";

					var.StartData = 24-var.GetStandardEUDisplayString(var.Type).Length;
					tmpGroup.AddNode(vg);
				}
			}

			return group;
		}
	
		/// <summary>
		/// The display export gets the fixed-size layout from GenerateHMINode2, and every other
		/// export type gets the buffer-based layout from GenerateHMINode1.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			switch (type)
			{
				case HMI.ExportTypes.DISPLAY:
					return GenerateHMINode2(plc);
				default:
					return GenerateHMINode1(plc, page);
			}
		}

		/// <summary>
		/// Builds the display-export tree with a fixed layout of 8 bands, 24 festivities and 5
		/// holidays, whatever the configured counts. Only the first 2 bands, the first 4
		/// festivities and the first holiday are exported. Analog nodes carry one byte each; their
		/// sub codes under UniqueID come from PONOFF_SUBIDS, and their groups sit under UniqueID +
		/// 16384.
		/// </summary>
		public HMINodeGroup GenerateHMINode2(PLC plc)
		{
			// generate the block	
			HMINodeGroup group = new HMINodeGroup(this.Name);
			HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref group.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
			
			group.Category = HMI.Categories.PONOFF_NODE;
			group.Syncronize = true; // this will force variable valus to be written on unit connection

			group.DisplayString = HMI.CreateDisplayString(this.Name, this.Name, HMINode.DisplayViewTypes.ITEMLIST);
            // Sampling interval is 50 scheduling periods; for example, a 20 ms schedule gives 1000
            // ms.
            int samplingTime = ((Program)(Diagram.Parent)).SchedulingMilliseconds()*50;

			// Info tells the consumer the mode: "0" for daily and "1" for weekly.
			group.Info = "0";
			if (Daily) group.Info = "0";
			else group.Info = "1";

			HMIDigitalNode var;
			
			RalroVio.Controls.Pin p = this.GetPin("Y");
			// onoff state
			var = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref var.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref var.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref var.HMIID, (byte)PONOFF_SUBIDS.CODE_Y);
			var.Export = true;
			var.Name = "Y";
			var.AccessRights = HMI.AccessRights.READABLE;
			var.Remark = Remark;
			var.SamplingTime = samplingTime;
			var.Code = plc.Code;
			var.DisplayString = var.Name;
				
			this.FillDigitalNode(ref var, ref p);
			var.OneText = "ON";
			var.ZeroText = "OFF";
			group.AddNode(var);
			var.StartData1 = 20 - var.GetStandardDisplayString().Length;

			// setpoints
			bool export = true;
			// In daily mode each band group F1..F8 aggregates four analog bytes. Their sub codes
			// are the four CODE_F1_MON_* bases plus i, and the fields appear at columns 4, 7, 10
			// and 13 of the group string.
			if (Daily)
			{
				for (int i=0; i<8; i++)
				{
					if (i < 2) export = true;
					else export = false;

					// Group sub code i sits under UniqueID + 16384, beside the per-byte nodes that
					// use UniqueID.
					HMINodeGroup tmpGroup = new HMINodeGroup(String.Format ("F{0}", i+1));
					HMINode.HMIID_SetPLCCode(ref tmpGroup.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref tmpGroup.HMIID, this.UniqueID + 16384);
					HMINode.HMIID_SetSubCode(ref tmpGroup.HMIID, (byte)i);
					group.AddNode(tmpGroup);

					tmpGroup.Export = export;
					tmpGroup.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION; 
					tmpGroup.DisplayString = "F" + (i+1).ToString() + "   :     :"; 
					tmpGroup.StartData1 = 4;
					tmpGroup.StartData2 = 7;
					tmpGroup.StartData3 = 10;
					tmpGroup.StartData4 = 13;

					HMIAnalogNode vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_START + i));
					vara.Export = export;
					vara.Name = String.Format("F{0}_HH_Start", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
					vara.Code = plc.Code;
					vara.eucode = 3;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 23;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					// Same per-band byte layout as the panel: start hour at +1, start minute at
					// +0, stop hour at +3, stop minute at +2.
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*4)+1;
					vara.SamplingTime = samplingTime;
					tmpGroup.AddNode(vara);
					
					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_START + i));
					vara.Export = export;
					vara.Name = String.Format("F{0}_MM_Start", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
					vara.Code = plc.Code;
					vara.eucode = 2;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 59;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.SamplingTime = samplingTime;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*4);
					vara.SamplingTime = samplingTime;
					tmpGroup.AddNode(vara);

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_STOP + i));
					vara.Export = export;
					vara.Name = String.Format("F{0}_HH_Stop", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
					vara.Code = plc.Code;
					vara.eucode = 3;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 23;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*4)+3;
					vara.SamplingTime = samplingTime;
					tmpGroup.AddNode(vara);
					
					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_STOP + i));
					vara.Export = export;
					vara.Name = String.Format("F{0}_MM_Stop", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
					vara.Code = plc.Code;
					vara.eucode = 2;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 59;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*4)+2;
					vara.SamplingTime = samplingTime;
					vara.SamplingTime = samplingTime;
					tmpGroup.AddNode(vara);
				}
			}
			else
			{

				string[] days = new string[7]  { "Lun", "Mar", "Mer", "Gio", "Ven", "Sab", "Dom"};
				// Seven read-write bit nodes expose the day-state byte, Monday at bit 0. Their sub
				// codes are CODE_MONDAY_STATE + i, which is 10 to 16.
				for (int i=0; i<7; i++)
				{
					// day variables
					var = new HMIDigitalNode();
					HMINode.HMIID_SetPLCCode(ref var.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref var.HMIID, this.UniqueID);
					HMINode.HMIID_SetSubCode(ref var.HMIID, (byte)(PONOFF_SUBIDS.CODE_MONDAY_STATE + i));
					var.Export = true;
					var.Name = days[i];
					var.AccessRights = HMI.AccessRights.READWRITE;
					var.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_DAYSTATE");
					var.SamplingTime = samplingTime;
					var.Code = plc.Code;
					var.Type = RalroVio.Controls.Pin.Types.TBIT;
					var.Len = 1;
					var.CanonicalType = RalroVio.Controls.Pin.Types.TBIT;
					// The day-state byte follows 28 bytes per band, the same position the panel
					// and Parse use.
					var.Address = this.SetpointAddress + (4 * this.TotalBands*7);// the bit address specifier is the address where the byte is (8 bit available)
					var.Bit = i;
					var.ZeroText = "OFF";
					var.OneText = "ON";
					
					var.DisplayString = days[i];
					group.AddNode(var);
					var.StartData1 = 20 - var.GetStandardDisplayString().Length;
				}

				for (int i=0; i<7 /*days*/; i++)
				{
					for (int j=0; j<8; j++)
					{
						if (j < 2) export = true;
						else export = false;

						// 56 groups (7 days × 8 bands) with sub codes j + i*8, from 0 to 55. The
						// group string puts the fields at columns 9, 12, 15 and 18.
						HMINodeGroup tmpGroup = new HMINodeGroup(String.Format ("F{0} {1}", j+1, days[i]));
						HMINode.HMIID_SetPLCCode(ref tmpGroup.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode(ref tmpGroup.HMIID, this.UniqueID + 16384);
						HMINode.HMIID_SetSubCode(ref tmpGroup.HMIID, (byte)(j + i*8) );
						group.AddNode(tmpGroup);

						tmpGroup.Export = export;
						tmpGroup.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION; 
						tmpGroup.DisplayString = "F" + (j+1).ToString() + " " + days[i] + "    :     :"; 
						tmpGroup.StartData1 = 9;
						tmpGroup.StartData2 = 12;
						tmpGroup.StartData3 = 15;
						tmpGroup.StartData4 = 18;

						HMIAnalogNode vara = new HMIAnalogNode();
						HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
						// Sub code is base + j + i*8. HH_START runs 20 to 75, HH_STOP 78 to 133,
						// MM_START 134 to 189 and MM_STOP 190 to 245. The ranges do not overlap
						// and all stay below CODE_Y1 (247).
						HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_START + j + i*8));
						vara.Export = export;
						vara.Name = String.Format("F{0}_HH_Start", j+1);
						vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
						vara.Code = plc.Code;
						vara.eucode = 3;
						vara.AccessRights = HMI.AccessRights.READWRITE;
						vara.Type = RalroVio.Controls.Pin.Types.TINT;
						vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
						vara.Len = 1;
						vara.EU = "";
						vara.MinValue = 0;
						vara.MaxValue = 23;
						vara.Formula = "";
						vara.InvFormula = "";
						vara.Digits = 0;
						vara.Deadband = 0;
						// Addresses here step by one day of bands per day (i*TotalBands*4),
						// matching the layout Parse writes.
						vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*TotalBands*4) + (j*4)+1;
						vara.SamplingTime = samplingTime;
						tmpGroup.AddNode(vara);
					
						vara = new HMIAnalogNode();
						HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
						HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_START + j + i*8));
						vara.Export = export;
						vara.Name = String.Format("F{0}_MM_Start", j+1);
						vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
						vara.Code = plc.Code;
						vara.eucode = 2;
						vara.AccessRights = HMI.AccessRights.READWRITE;
						vara.Type = RalroVio.Controls.Pin.Types.TINT;
						vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
						vara.Len = 1;
						vara.EU = "";
						vara.MinValue = 0;
						vara.MaxValue = 59;
						vara.Formula = "";
						vara.InvFormula = "";
						vara.Digits = 0;
						vara.Deadband = 0;
						vara.SamplingTime = samplingTime;
						vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*TotalBands*4) + (j*4);
						vara.SamplingTime = samplingTime;
						tmpGroup.AddNode(vara);

						vara = new HMIAnalogNode();
						HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
						HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_STOP + j + i*8));
						vara.Export = export;
						vara.Name = String.Format("F{0}_HH_Stop", j+1);
						vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
						vara.Code = plc.Code;
						vara.eucode = 3;
						vara.AccessRights = HMI.AccessRights.READWRITE;
						vara.Type = RalroVio.Controls.Pin.Types.TINT;
						vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
						vara.Len = 1;
						vara.EU = "";
						vara.MinValue = 0;
						vara.MaxValue = 23;
						vara.Formula = "";
						vara.InvFormula = "";
						vara.Digits = 0;
						vara.Deadband = 0;
						vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*TotalBands*4) + (j*4)+3;
						vara.SamplingTime = samplingTime;
						tmpGroup.AddNode(vara);
						
						vara = new HMIAnalogNode();
						HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID);
						HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_STOP + j + i*8));
						vara.Export = export;
						vara.Name = String.Format("F{0}_MM_Stop", j+1);
						vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FASCIA");
						vara.Code = plc.Code;
						vara.eucode = 2;
						vara.AccessRights = HMI.AccessRights.READWRITE;
						vara.Type = RalroVio.Controls.Pin.Types.TINT;
						vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
						vara.Len = 1;
						vara.EU = "";
						vara.MinValue = 0;
						vara.MaxValue = 59;
						vara.Formula = "";
						vara.InvFormula = "";
						vara.Digits = 0;
						vara.Deadband = 0;
						vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (i*TotalBands*4) + (j*4)+2;
						vara.SamplingTime = samplingTime;
						vara.SamplingTime = samplingTime;
						tmpGroup.AddNode(vara);
					}
				}

				// festivities
				HMINodeGroup tmpGroup2;
				// i steps by 2, so each of the 12 groups shows two festivities: day and month of
				// i+1, then day and month of i+2. Group sub codes are 80, 82 and so on up to 102.
				for (int i=0; i<24; i+=2)
				{
					if (i < 4) export = true;
					else export = false;

					tmpGroup2 = new HMINodeGroup(String.Format("Day{0}_{1}", i+1, i+2));
					HMINode.HMIID_SetPLCCode(ref tmpGroup2.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref tmpGroup2.HMIID, this.UniqueID + 16384);
					HMINode.HMIID_SetSubCode(ref tmpGroup2.HMIID, (byte)(i + 80));
					group.AddNode(tmpGroup2);

					tmpGroup2.Export = export;
					tmpGroup2.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION; 
					tmpGroup2.DisplayString = "D" + ((i+1).ToString().PadLeft(2, '0')) + "   -   D" + ((i+2).ToString().PadLeft(2, '0')) + "   -"; 
					tmpGroup2.StartData1 = 5;
					tmpGroup2.StartData2 = 8;
					tmpGroup2.StartData3 = 15;
					tmpGroup2.StartData4 = 18;
				
					HMIAnalogNode vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					// Festivity and holiday bytes use block code UniqueID + 24576, and festivity
					// sub codes i*4 to i*4+3 run up to 91, below the holiday range that starts at
					// 144.
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(i*4));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Day", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
					vara.Code = plc.Code;
					vara.eucode = 4;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 31;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					// Festivities start right after the day-state byte, at 28*TotalBands + 1, with
					// two bytes each. For example, with 4 bands and i = 2, the group covers bytes
					// 117 to 120 of the setpoint buffer.
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (4*this.TotalBands*7+1) + i*2;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(i*4+1));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Month", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
					vara.Code = plc.Code;
					vara.eucode = 5;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 12;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.SamplingTime = samplingTime;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (4*this.TotalBands*7+1) + i*2+1;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(i*4+2));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Day", i+2);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
					vara.Code = plc.Code;
					vara.eucode = 4;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 31;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (4*this.TotalBands*7+1) + i*2+2;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(i*4+3));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Month", i+2);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
					vara.Code = plc.Code;
					vara.eucode = 5;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 12;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.SamplingTime = samplingTime;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (4*this.TotalBands*7+1) + i*2+3;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);
				}

				// holiday
				for (int i=0; i<5; i++)
				{
					// Five holiday groups with sub codes 128 to 132. Each covers four bytes after
					// the TotalFestivities*2 festivity bytes: start day, start month, stop day,
					// stop month.
					if (i < 1) export = true;
					else export = false;

					tmpGroup2 = new HMINodeGroup(String.Format("Holiday{0}", i+1));
					HMINode.HMIID_SetPLCCode(ref tmpGroup2.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref tmpGroup2.HMIID, this.UniqueID + 16384);
					HMINode.HMIID_SetSubCode(ref tmpGroup2.HMIID, (byte)(i + 128));
					group.AddNode(tmpGroup2);

					tmpGroup2.Export = export;
					tmpGroup2.DisplayViewType = HMINode.DisplayViewTypes.AGGREGATION; 
					tmpGroup2.DisplayString = "Int" + (i+1).ToString() + "   -   to   -"; 
					tmpGroup2.StartData1 = 6;
					tmpGroup2.StartData2 = 9;
					tmpGroup2.StartData3 = 15;
					tmpGroup2.StartData4 = 18;

					HMIAnalogNode vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(144+(i)*4));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Day", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
					vara.Code = plc.Code;
					vara.eucode = 4;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 31;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					// The holiday base is shifted by the configured festivity count, not by the 24
					// festivities shown above. With 4 bands and 3 festivities, holiday 0 starts at
					// byte 113 + 6 = 119.
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (TotalFestivities*2 + (4*this.TotalBands*7+1)) + (i)*4;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(144+(i)*4+1));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Month", i+1);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
					vara.Code = plc.Code;
					vara.eucode = 5;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 12;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.SamplingTime = samplingTime;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (TotalFestivities*2 + (4*this.TotalBands*7+1)) + (i)*4 + 1;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);
						  

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(144+(i)*4+2));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Day", i+2);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
					vara.Code = plc.Code;
					vara.eucode = 4;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 31;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (TotalFestivities*2 + (4*this.TotalBands*7+1)) + (i)*4 + 2;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);

					vara = new HMIAnalogNode();
					HMINode.HMIID_SetPLCCode(ref vara.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref vara.HMIID, this.UniqueID + 24576);
					HMINode.HMIID_SetSubCode(ref vara.HMIID, (byte)(144+(i)*4+3));
					vara.Export = export;
					vara.Name = String.Format("F{0}_Month", i+2);
					vara.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
					vara.Code = plc.Code;
					vara.eucode = 5;
					vara.AccessRights = HMI.AccessRights.READWRITE;
					vara.Type = RalroVio.Controls.Pin.Types.TINT;
					vara.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
					vara.Len = 1;
					vara.EU = "";
					vara.MinValue = 0;
					vara.MaxValue = 12;
					vara.Formula = "";
					vara.InvFormula = "";
					vara.Digits = 0;
					vara.Deadband = 0;
					vara.SamplingTime = samplingTime;
					vara.Address = this.PrimitiveModule.SetpointsBufferAddress + (TotalFestivities*2 + (4*this.TotalBands*7+1)) + (i)*4 + 3;
					vara.SamplingTime = samplingTime;
					tmpGroup2.AddNode(vara);
				}
			}

			// The group label is the remark when one exists, otherwise the block name, fitted with
			// the non-page setting.
			group.Remark = Remark;
			if (group.Remark == "") group.SetDisplayString(group.Name, false);
			else group.SetDisplayString(group.Remark, false);

			return group;
		}

		/// <summary>
		/// Generate the model to be passed to the server (code generation for the web)
		/// </summary>
		/// <param name="plc">The PLC that includes the block</param>
		/// <param name="page">If I want the page conig (20 chars instead of 10)</param>
		/// <returns>The generated node</returns>
		public HMINodeGroup GenerateHMINode1(PLC plc, bool page)
		{
			// generate the block	
			HMINodeGroup group = new HMINodeGroup(this.Name);
			HMINode.HMIID_SetPLCCode(ref group.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref group.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref group.HMIID, 0);
			
			group.Category = HMI.Categories.PONOFFSA_NODE;
			group.Syncronize = true; // this will force variable valus to be written on unit connection

			int samplingTime = ((Program)(Diagram.Parent)).SchedulingMilliseconds() * 50;
			
			// let's generate all the variables!
			HMIDigitalNode var;

			// Joins BandNames with commas, for example {"F1","F2"} becomes "F1,F2". A null or
			// empty array gives "".
			string bandNames = "";
			if (this.BandNames != null&&this.BandNames.Length>0)
				for (int i=0; i<BandNames.Length; i++)
				{
					bandNames += BandNames[i];
					if (i < BandNames.Length-1)bandNames+=",";
				}
			group.Info = "0";
			if (Daily) group.Info = "0";
			else group.Info = "1";
            // The first assignment is replaced on the next line by the multi-output or
            // single-output template.
            group.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PONOFFDAILY, Remark);
            if (this.MultiBOutput) group.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PONOFFDAILYMULTI, Remark);
            else group.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PONOFFDAILY, Remark);
            // True when the first pin, which CreateForLibrary makes Y, has Input shape.
            // AnalyzePinAndFillCfgBuffer uses the same test to set NegateY.
            bool overlappingBands = (this.Pins[0] as RalroVio.Controls.Pin).Shape == RalroVio.Controls.Pin.PinType.Input;
            // Slot {0} is filled with the literal text "{0}", so the placeholder survives for a
            // later format step. Slots 1 to 8 get mode, counts, output mode, band names and the
            // two overlap flags.
            group.Xaml = string.Format(group.Xaml, "{0}", Daily ? "True" : "False", TotalBands, TotalFestivities, TotalHolidays, MultiBOutput ? "True" : "False", bandNames, CheckBandOverlapping ? "True" : "False", overlappingBands ? "True" : "False");

			RalroVio.Controls.Pin p=null;
			// One read-only digital node per band output in multi-output mode, with sub codes
			// CODE_Y1 + i. Otherwise a single Y node.
			if (MultiBOutput)
			{
				for (int i=0; i<TotalBands; i++)
				{
					p = GetPin("Y"+(i+1).ToString());
					var = new HMIDigitalNode();
					HMINode.HMIID_SetPLCCode(ref var.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode(ref var.HMIID, this.UniqueID);
					HMINode.HMIID_SetSubCode(ref var.HMIID, (byte)((byte)PONOFF_SUBIDS.CODE_Y1+i));
					var.Export = true;
					var.Name = "Y"+(i+1).ToString();
					var.AccessRights = HMI.AccessRights.READABLE;
					var.Remark = Remark;
					var.SamplingTime = samplingTime;
					var.Code = plc.Code;
					
					this.FillDigitalNode(ref var, ref p);
					CodeBlock.FillBlockDigitalNodeXaml(var, HMI.ExportTypes.OPC_DATABASETELE, this);

					group.AddNode(var);
				}
			}
			else
			{
				p = GetPin("Y");
				var = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref var.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref var.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref var.HMIID, (byte)PONOFF_SUBIDS.CODE_Y);
				var.Export = true;
				var.Name = "Y";
				var.AccessRights = HMI.AccessRights.READABLE;
				var.Remark = Remark;
				var.SamplingTime = samplingTime;
				var.Code = plc.Code;
				
				this.FillDigitalNode(ref var, ref p);
				CodeBlock.FillBlockDigitalNodeXaml(var, HMI.ExportTypes.OPC_DATABASETELE, this);

				group.AddNode(var);
			}

			// Instead of one node per byte, the whole band schedule is one read-write buffer
			// starting at SetpointAddress. It holds 4*TotalBands bytes in daily mode and
			// 28*TotalBands in weekly mode.
			if (Daily)
			{
				HMIBufferNode var0 = new HMIBufferNode();
				HMINode.HMIID_SetPLCCode(ref var0.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref var0.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref var0.HMIID, (byte)PONOFF_SUBIDS.CODE_ALL);
				var0.Export = true;
				var0.Name = "Program";
				var0.Len = 4*this.TotalBands;
				var0.AccessRights = HMI.AccessRights.READWRITE;
				var0.Remark = "";
				var0.SamplingTime = 10000;
				var0.Code = plc.Code;
				var0.Type = RalroVio.Controls.Pin.Types.TBUFFER;
				var0.CanonicalType = RalroVio.Controls.Pin.Types.TBUFFER;
				var0.Address = this.SetpointAddress;
				group.AddNode(var0);
			}
			else
			{
				HMIBufferNode var0 = new HMIBufferNode();
				HMINode.HMIID_SetPLCCode(ref var0.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref var0.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref var0.HMIID, (byte)PONOFF_SUBIDS.CODE_ALL);
				var0.Export = true;
				var0.Name = "Program";
				// The weekly buffer covers all seven days; for example, 2 bands give 56 bytes (0
				// to 55).
				var0.Len = 4*this.TotalBands*7;
				var0.AccessRights = HMI.AccessRights.READWRITE;
				var0.Remark = "";
				var0.SamplingTime = 10000;
				var0.Code = plc.Code;
				var0.Type = RalroVio.Controls.Pin.Types.TBUFFER;
				var0.CanonicalType = RalroVio.Controls.Pin.Types.TBUFFER;
				var0.Address = this.SetpointAddress;
				group.AddNode(var0);

				HMIAnalogNode var1 = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref var1.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref var1.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref var1.HMIID, (byte)PONOFF_SUBIDS.CODE_DAY_STATES);
				var1.Export = true;
				var1.Name = "DayStatus";
				var1.Len = 1;
				var1.AccessRights = HMI.AccessRights.READWRITE;
				var1.Remark = "";
				var1.SamplingTime = 10000;
				var1.Code = plc.Code;
				var1.Type = RalroVio.Controls.Pin.Types.TINT;
				var1.CanonicalType = RalroVio.Controls.Pin.Types.TINT;
				// The day-state byte follows the weekly bands and is exposed as an int from 0 to
				// 255, so all seven day bits are read and written together. With 2 bands it is
				// byte 56.
				var1.Address = this.SetpointAddress + (4 * this.TotalBands*7);
				var1.MinValue = 0;
				var1.MaxValue = 255;
				group.AddNode(var1);
			}

			// The festivity and holiday buffers exist only when their counts are above zero. Both
			// modes place festivities after the day-state byte, TotalFestivities*2 bytes long.
			if (this.TotalFestivities > 0)
			{
				HMIBufferNode var1 = new HMIBufferNode();
				HMINode.HMIID_SetPLCCode(ref var1.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref var1.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref var1.HMIID, (byte)PONOFF_SUBIDS.CODE_FESTIVITY);
				var1.Export = true;
				var1.Name = "Festivities";
				var1.AccessRights = HMI.AccessRights.READWRITE;
				var1.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_FESTIVITY");
				var1.SamplingTime = 10000;
				var1.Code = plc.Code;
				var1.Type = RalroVio.Controls.Pin.Types.TBUFFER;
				var1.CanonicalType = RalroVio.Controls.Pin.Types.TBUFFER;
				// With 2 bands and 3 festivities this buffer is bytes 57 to 62. With 1 holiday,
				// the holiday buffer below is bytes 63 to 66, for 67 bytes in all, the size
				// RebuildBuffers reserves.
				if (!this.Daily) var1.Address = this.SetpointAddress + 4*this.TotalBands*7+1; // here the Tint address (Month/Day) begins
				else			 var1.Address = this.SetpointAddress + 4*this.TotalBands*7+1; // here the Tint address (Month/Day) begins
				var1.Len = this.TotalFestivities*2;
				group.AddNode(var1);
			}

			if (this.TotalHolidays > 0)
			{
				HMIBufferNode var2 = new HMIBufferNode();
				HMINode.HMIID_SetPLCCode(ref var2.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref var2.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode(ref var2.HMIID, (byte)PONOFF_SUBIDS.CODE_HOLIDAY);
				var2.Export = true;
				var2.Name = "Holidays";
				var2.AccessRights = HMI.AccessRights.READWRITE;
				var2.Remark = App.Resources.GetString("STRING_BLOCK_PONOFF_HOLIDAY");
				var2.SamplingTime = 10000;
				var2.Code = plc.Code;
				var2.Type = RalroVio.Controls.Pin.Types.TBUFFER;
				var2.CanonicalType = RalroVio.Controls.Pin.Types.TBUFFER;
				// Holidays follow the festivities and take 4 bytes each.
				if (Daily) var2.Address = this.SetpointAddress +this.TotalFestivities*2+ 4*this.TotalBands*7+1;// here the Tint address (Month/Day) begins
				else	   var2.Address = this.SetpointAddress + this.TotalFestivities*2 + 4*this.TotalBands*7+1;// here the Tint address (Month/Day) begins
				var2.Len = this.TotalHolidays*4;
				group.AddNode(var2);
			}

			
			group.Remark = Remark;
			if (group.Remark == "") group.SetDisplayString(group.Name, page);
			else group.SetDisplayString(group.Remark, page);

			// Every direct child's display string becomes its name, with the value right-aligned
			// in a 40-character line for pages or a 20-character line otherwise. The width is
			// measured before DisplayString is replaced.
			foreach (HMINode n in group.Nodes)
			{
				string text = n.GetStandardDisplayString();
				n.DisplayString = n.Name;
				if (page) n.StartData1 = 40-text.Length;
				else n.StartData1 = 20-text.Length;
			}

			return group;
		}

		/// <summary>
		/// Writes a program into DefaultSetpointBuffer, which must already have the size
		/// RebuildBuffers gives it for the current counts. The program arrays must hold at least
		/// Days × TotalBands times and as many dates as the configured counts.
		/// </summary>
		public static void Parse(POnOffBlockSA block, OnOffProgram p)
		{
			int index = 0;
			// This array is the buffer itself, so the writes below change the module's setpoints
			// directly.
			byte[] periods = block.PrimitiveModule.DefaultSetpointBuffer;
			int factor = block.TotalBands*4*7;

			// Clearing first means bands, festivities and holidays not written below end up zero.
			System.Array.Clear(periods, 0, periods.Length);

			if (block.Daily)	p.Days = 1;
			else
			{
				// factor (28*TotalBands) is the day-state byte, after the full weekly band area,
				// even when only one day is used.
				periods[factor] = 0x00;
				p.Days = 7;
			}

			for (int i=0; i<p.Days; i++)
			{

				if (p.Days == 7)
				{	
					// Active day i sets bit i and an inactive one clears it; for example, Monday
					// to Friday active gives 0x1F.
					if (p.Active[i])	periods[factor] |= (byte)(1 << (i)); 
					else				periods[factor] &= (byte)~(1 << (i));
				}

				// normal wday
				for (int j=0; j<block.TotalBands; j++)
				{	
					// Band j of day i starts at j*4 + i*TotalBands*4 and holds start minute, start
					// hour, stop minute, stop hour. For example, 2 bands, day 3, band 1 gives
					// offset 28, so bytes 28 to 31.
					int off = j*4+i*block.TotalBands*4;
					periods[off+0] = p.StartTime[i,j].Minutes;
					periods[off+1] = p.StartTime[i,j].Hours;
					periods[off+2] = p.StopTime[i,j].Minutes;
					periods[off+3] = p.StopTime[i,j].Hours;
				}
			}

			// Festivities start just past the day-state byte in both modes.
			index = factor+1;

			// Each festivity takes two bytes, day then month, so only the day and month of each
			// date are kept.
			for (int i=0; i<block.TotalFestivities; i++)
			{
				periods[index++] = (byte)p.SpecialDate[i].Day;
				periods[index++] = (byte)p.SpecialDate[i].Month;
			}

			// Each holiday takes four bytes: start day, start month, stop day, stop month.
			for (int i=0; i<block.TotalHolidays; i++)
			{
				periods[index++] = (byte)p.StartDate[i].Day;
				periods[index++] = (byte)p.StartDate[i].Month;
				periods[index++] = (byte)p.StopDate[i].Day;
				periods[index++] = (byte)p.StopDate[i].Month;
			}
		}

		/// <summary>
		/// Reads the setpoint buffer back into a new program, mirroring the writer above. It
		/// returns Days 1 or 7 and MaxBands equal to TotalBands. The 16-entry date arrays from
		/// CreateOnOffProgramSA hold any festivity count the 4-bit field allows.
		/// </summary>
		public static OnOffProgram Parse(POnOffBlockSA block)
		{
			int index;
			byte sh, sm, eh, em;
			int factor = block.TotalBands*4*7;
			byte[] periods = block.PrimitiveModule.DefaultSetpointBuffer;
			OnOffProgram op = OnOffProgram.CreateOnOffProgramSA();
			
			if (block.Daily) op.Days = 1;
			else op.Days = 7;
			
			for (int i=0; i<op.Days; i++)
			{
				// A day is active when its bit in the day-state byte is set. In daily mode Active
				// is left false.
				if (op.Days == 7) op.Active[i] = (periods[factor] & (1 << i)) == (1 << i); 
				index = 0;
				// normal wday
				for (int j=0; j<block.TotalBands; j++)
				{	
					int off = j*4+i*block.TotalBands*4;
					sm = periods[off+0];
					sh = periods[off+1];
					em = periods[off+2];
					eh = periods[off+3];
					// index ends one past j, so index - 1 is band j.
					index++;
                    op.StartTime[i, index - 1].Hours = sh;
                    op.StartTime[i, index - 1].Minutes = sm;
                    op.StopTime[i, index - 1].Hours = eh;
                    op.StopTime[i, index - 1].Minutes = em;
				}
			}

			// This reader places festivals at TotalBands*4*7 + 1 in both modes, the same offset
			// the writer above uses.
			int offSet = 9;
			// The initial 9 is replaced in both branches by the position just past the day-state
			// byte.
			if (block.Daily) offSet = block.TotalBands*4*7+1;
			else offSet = block.TotalBands*4*7+1;

			for (int i=0; i<block.TotalFestivities; i++)
			{
				int j = i*2+offSet;
                op.SpecialDate[i].Day = periods[j];
                op.SpecialDate[i].Month = periods[j + 1];
			}

			for (int i=0; i<block.TotalHolidays; i++)
			{
				// Holidays start after the festivity bytes: offset + 2*TotalFestivities + 4*i.
				int j = i*4+offSet+block.TotalFestivities*2;
                op.StartDate[i].Day = periods[j];
                op.StartDate[i].Month = periods[j + 1];
                op.StopDate[i].Day = periods[j + 2];
                op.StopDate[i].Month = periods[j + 3];
			}

			// MaxBands on the result carries the configured band count, so callers know how many
			// band columns are valid.
			op.MaxBands = block.TotalBands;
			return op;
		}

		/// <summary>
		/// A new block has limits of 4 bands, 12 festivities and 4 holidays, and a zeroed 16-byte
		/// configuration. Byte 9 = 0 therefore reads as 1 band and 0 festivities, and byte 8 = 0 as
		/// weekly, single-output, not negated, 0 holidays.
		/// </summary>
		public POnOffBlockSA()
		{
			this.MaxBands			= 4;
			this.MaxFestivities		= 12;
			this.MaxHolidays		= 4;
			// The configuration must exist before any property reads it; the setpoint buffer is
			// created later by RebuildBuffers.
			PrimitiveModule.ConfigurationBuffer		= new byte[CONFIG_BUFFER];

			Mask			= 0;
			MaskAddress            = 0;
			Cycles                  = 0;
			QuantumTime			= 0;
			StackSegment			= 0;
			TimeToRun			= 500;
			PrimitiveModule.ISC						= 8;

			Help1				= "intro_ponoff.htm";
			Help2				= "configuration_ponoff.htm";
			Help3				= "setpoints_ponoff.htm";

			// One default name, matching the one band a zeroed byte 9 reports.
			BandNames = new string[]{"F1"};
		}

		/// <summary>
		/// Builds a library block with a Y pin and MaxBands numbered pins, then applies the counts
		/// and mode and writes a default program. MaxBands must be set and the pins added before
		/// TotalBands is set, because that setter checks the limit and looks up every
		/// Y1..Y(MaxBands) pin. A bands value above maxbands is ignored and leaves 1 band.
		/// </summary>
		public static POnOffBlockSA CreateForLibrary(int bands, int maxbands, bool daily)
		{
			POnOffBlockSA block = new POnOffBlockSA();

			// this is the only block with numeric interface so I must create brand new PinCollection
			block.Pins= new ArrayList();
			// Starts from an empty pin list so that only the outputs added below exist, with Y
			// first.
			block.Pins.Clear();
			block.Name					= "P?";

			block.Pins.Add(new RalroVio.Controls.Pin("Y", RalroVio.Controls.Pin.Types.TBIT, true, 1, 3, RalroVio.Controls.Pin.PinType.Output));
			block.GetPin("Y").Hide = true;

			// Sets the limit from the argument, replacing the constructor's 4, before the numbered
			// pins are made.
			block.MaxBands = maxbands;
			for (int i=0; i<block.MaxBands; i++)	block.Pins.Add(new RalroVio.Controls.Pin("Y" + (i+1).ToString(), RalroVio.Controls.Pin.Types.TBIT, true, 1 + i, 3, RalroVio.Controls.Pin.PinType.Output));

			// Each of these setters that changes a count or the daily mode calls RebuildBuffers.
			// By the time Parse runs, the setpoint buffer matches the final counts, and the last
			// rebuild sees MultiBOutput already cleared.
			block.TotalBands = bands;
			// Single-output mode shows Y and hides every numbered pin.
			block.MultiBOutput = false;
			block.Daily = daily;
			block.TotalHolidays = 0;
			block.TotalFestivities = 0;

			// Only band 0 of each used day is given the full-day range 00:00 to 23:59 and marked
			// active. Other bands stay at zero.
			OnOffProgram p = new OnOffProgram();
			// create at least one day
			for (int i=0; i<(block.Daily?1:7); i++)
			{
				p.StartTime[i,0].Hours   = 0;
				p.StartTime[i,0].Minutes = 0;
				p.StopTime[i,0].Hours    = 23;
				p.StopTime[i,0].Minutes  = 59;
				p.Active[i]				 = true;
			}
			// Writes the default program into the freshly sized setpoint buffer.
			Parse (block, p);

			// Recomputes the shape from the final mode and band count.
			block.Reshape(); // reshape the block have correct pins

			return block;
		}

        #region Schedulable Code

        /// <summary>
        /// define this function if this block needs to generate specific values
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Fills the output part of the configuration from the current pins. Multi-output mode
            // writes one address and mask slot per band, so the buffer must hold 12 + 3*TotalBands
            // bytes. All outputs share the single NegateY bit, so the last pin's shape decides it.
            this.QuantumTime = 0; //no 10ms lost
            RalroVio.Controls.Pin pin;
            if (this.MultiBOutput)
            {
                for (int i = 1; i <= TotalBands; i++)
                {
                    pin = GetPin("Y" + i.ToString());
                    SetAddressY(i - 1, pin.AbsoluteAddress);
                    SetMaskY(i - 1, pin.Bit);
                    // Output negation follows whether the pin has Input shape.
                    NegateY = pin.Shape == RalroVio.Controls.Pin.PinType.Input;
                }
            }
            else
            {
                // Single-output mode uses the Y pin's address at bytes 12 and 13 and its bit mask
                // at byte 14.
                pin = this.GetPin("Y");
                this.AddressY = pin.AbsoluteAddress;
                this.MaskY = pin.Bit;
                NegateY = pin.Shape == RalroVio.Controls.Pin.PinType.Input;
            }
        }
        #endregion

		/// <summary>
		/// Holds one schedule in plain form: band times indexed [day, band] for up to 7 days and 8
		/// bands, festival dates, holiday start and stop dates, and per-day active flags. Days is 1
		/// in daily mode and 7 in weekly mode, and MaxBands is how many band columns are in use.
		/// </summary>
		public class OnOffProgram
		{
			public TimeHHMM[,] StartTime;
			public TimeHHMM[,] StopTime;
			public RalroVio.Controls.Date[] SpecialDate;
			public RalroVio.Controls.Date[] StartDate;
			public RalroVio.Controls.Date[] StopDate;
			public bool[] Active;
			public int MaxBands;
			public int Days;

			/// <summary>
			/// The default sizes, 24 special dates and 5 holiday intervals, match the fixed counts
			/// GenerateHMINode2 exposes.
			/// </summary>
			public OnOffProgram()
			{
				StartTime	= new TimeHHMM[7, 8];
				StopTime	= new TimeHHMM[7, 8];
				SpecialDate	= new RalroVio.Controls.Date[24];
				StartDate	= new RalroVio.Controls.Date[5];
				StopDate	= new RalroVio.Controls.Date[5];
				Active		= new bool[7];
			}

			/// <summary>
			/// Replaces the date arrays with 16 entries each, enough for any count the 4-bit
			/// festivity field or the 3-bit holiday field can hold.
			/// </summary>
			public static OnOffProgram CreateOnOffProgramSA()
			{
				OnOffProgram program = new OnOffProgram();
				program.StartTime	= new TimeHHMM[7, 8];
				program.StopTime	= new TimeHHMM[7, 8];
				program.SpecialDate	= new RalroVio.Controls.Date[16];
				program.StartDate	= new RalroVio.Controls.Date[16];
				program.StopDate	= new RalroVio.Controls.Date[16];
				program.Active		= new bool[7];
				return program;
			}
		}

		/// <summary>
		/// Sub codes for the nodes under the block's UniqueID.
		/// </summary>
		public enum PONOFF_SUBIDS : int
		{
			CODE_Y = 1,
			CODE_MONDAY = 2,
			CODE_TUESDAY = 3,
			CODE_WENESDAY = 4,
			CODE_THURSDAY = 5,
			CODE_FRIDAY = 6,
			CODE_SATURDAY = 7,
			CODE_SUNDAY = 8,
			CODE_DAY_STATES = 9,
			CODE_MONDAY_STATE = 10,
			CODE_TUESDAY_STATE = 11,
			CODE_WENESDAY_STATE = 12,
			CODE_THURSDAY_STATE = 13,
			CODE_FRIDAY_STATE = 14,
			CODE_SATURDAY_STATE = 15,
			CODE_SUNDAY_STATE = 16,
			CODE_HOLIDAY = 17,
			CODE_FESTIVITY = 18,
			CODE_ALL = 19,
			/// <summary>
			/// The four per-byte bases leave room for 56 entries each (7 days × 8 bands, index j +
			/// day*8). For example, HH_START covers 20 to 75, and MM_STOP ends at 245, just below
			/// CODE_Y1.
			/// </summary>
			CODE_F1_MON_HH_START = 20,
			CODE_F1_MON_HH_STOP = 78,
			CODE_F1_MON_MM_START = 134,
			CODE_F1_MON_MM_STOP = 190,
			/// <summary>
			/// Per-band output codes start here, so at most 9 bands fit in a byte (247 to 255).
			/// </summary>
			CODE_Y1 = 247,
		}

		/// <summary>
		/// One time of day as two bytes. The setpoint buffer stores minutes first, then hours.
		/// </summary>
		public struct TimeHHMM
		{
			public byte Hours;
			public byte Minutes;
		}
    }
}
