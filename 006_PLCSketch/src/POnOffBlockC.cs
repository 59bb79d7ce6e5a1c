/*
 * Models a time-band on/off block for a PLC program. It packs its mode flags,
 * band/festivity/holiday counts, setpoint address and output pin addresses into
 * `PrimitiveModule.ConfigurationBuffer`, and keeps `PrimitiveModule.DefaultSetpointBuffer` sized
 * to the schedule that those counts imply. Each property setter that changes a count or mode
 * rewrites the packed bits and then calls `Reshape` and/or `RebuildBuffers`, so the shape, pins
 * and both buffers follow the new settings. The two static `Parse` overloads move an
 * `OnOffProgram` into and out of the setpoint buffer, using the same band-record layout that the
 * panel and HMI generators address: 4 bytes per band, laid out day after day.
 * `GenerateNodeforDisplay`, `GenerateHMINode1` and `GenerateHMINode2` build panel and HMI node
 * trees whose subcodes and addresses point into that layout. `CreateForLibrary` shows the call
 * order that a new instance needs: create the pins, set the counts and modes, load a default
 * program, and then reshape.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Windows;
using System.Text;

using RalroVio.Controls;
using LorleLor.Serialization;
using SelriVo.Designer;

namespace PLCSketch
{
	/// <summary>
	/// Serializable on/off scheduling block. The serialized fields keep the shape and limits, while
	/// every count and flag is kept in the configuration bytes.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class POnOffBlockC : CodeBlockc
	{
		#region Variabili di confvista
		/////////////////////////////////////////////////////////////////////////////
		/// Variabili serializzate
		///

		[BinSerializable(300)]
		public int VarRows;

		/// <summary>
		/// Serialized copy of `Columns`. `Reshape` refreshes it, and `AfterDeserialize` copies it
		/// back.
		/// </summary>
		[BinSerializable(301)]
		public int VarColumns;

		/// <summary>
		/// Passed to the HMI XAML as a "True"/"False" text in `GenerateHMINode1`. Nothing else in
		/// this class reads it.
		/// </summary>
		[BinSerializable(302)]
		public bool CheckBandOverlapping;

		/// <summary>
		/// Display names of the bands. The `TotalBands` setter resizes this array to exactly
		/// `TotalBands` entries and keeps the existing names as a prefix. `GenerateHMINode1` joins
		/// the names with commas.
		/// </summary>
		[BinSerializable(303)]
		public string[] BandNames;

		/// <summary>
		/// Upper limit checked by the `TotalBands` setter. It is also the number of Y1..Yn pins
		/// whose visibility `MultiBOutput` and `TotalBands` toggle, so every pin
		/// "Y1".."Y{MaxBands}" must exist before either setter runs. The constructor sets it to 8.
		/// </summary>
		[BinSerializable(304)]
		public int MaxBands;

		/// <summary>
		/// Limit for the `TotalFestivities` setter. The constructor sets it to 15, which is also
		/// the largest value the 4-bit field can hold.
		/// </summary>
		[BinSerializable(305)]
		public int MaxFestivities;

		/// <summary>
		/// Limit for the `TotalHolidays` setter. The constructor sets it to 7, which is the largest
		/// value of the 3-bit field.
		/// </summary>
		[BinSerializable(306)]
		public int MaxHolidays;
		#endregion

		#region Variabili di localvista
		/// <summary>
		/// Initial length of the configuration buffer in the constructor. `CreateOnOffProgramC`
		/// also uses it as the length of its date arrays.
		/// </summary>
		protected const int CONFIG_BUFFER = 16;
		protected const int SETPOINTS_BUFFER_DAILY = 32;
		protected const int SETPOINTS_BUFFER_YEAR = 293;
		#endregion

		/// <summary>
		/// Runs after the serialized fields are loaded. The grid size comes back from
		/// `VarColumns`/`VarRows`, and then the shape is rebuilt to match it.
		/// </summary>
		public override void AfterDeserialize ()
		{
			Columns = VarColumns;
			Rows = VarRows;
			CreateCompatibleShape ();
		}

		#region Configuration Bytes
		/////////////////////////////////////////////////////////////////////////////
		///	CFG BUFFER BYTE[0]:
		///	BIT   | FUNZIONE
		///	8     | Giornaliero.
		///	16    | Negate (Inverti Uscita Fischer).
		///	32    | Uscita Multipla.
		///	64    | Uscita Multipla.
		///	N Vacanze valore&7
		/// CFG BUFFER BYTE[1]:
		///	N Bande (valore&15)+1
		///	CFG BUFFER BYTE[1]:
		///	N Festività valore>>4
		public int TotalBands {
			// The low nibble holds the band count minus one, so the stored range 0..15 reads back
			// as 1..16. A freshly zeroed buffer therefore reports 1 band.
			get
			{
				return 1 + (PrimitiveModule.ConfigurationBuffer [1] & 0x0F);
			}
			// Order matters here. The nibble is written first, so the later reads of `TotalBands`
			// (array size, `Reshape`, `RebuildBuffers`) already see the new count.
			set
			{
				// Values above `MaxBands` are silently ignored. A value of 0 passes this check
				// and, because it is masked as -1 & 0x0F, stores 15, so the getter then reports
				// 16.
				if (value > MaxBands)
					return;
				string [] bands;
				PrimitiveModule.ConfigurationBuffer [1] = (byte)(PrimitiveModule.ConfigurationBuffer [1] & ~0x0F);
				PrimitiveModule.ConfigurationBuffer [1] |= (byte)((value - 1) & 0x0F);
				// In multi-output mode, pins Y1..Y{value} are shown and the rest up to `MaxBands`
				// are hidden. For example, value 3 with `MaxBands` 8 shows Y1–Y3 and hides Y4–Y8
				// and the single Y.
				if (MultiBOutput) {
					for (int i=0; i<MaxBands; i++) {
						string name = "Y"+(i+1);
						if (value >= (i+1)) {
							GetPin (name).Hide = false;
						} else {
							GetPin (name).Hide = true;
						}
					}
					GetPin ("Y").Hide = true;
				} else { // variabile logica
					for (int i=0; i<MaxBands; i++) {
						GetPin ("Y"+(i+1)).Hide = true;
					}
					GetPin ("Y").Hide = false;
				}
				// gestione nomi delle bande
				bands = new string[TotalBands];
				for (int i=0; i < TotalBands; i++) {
					bands [i] = "F" + (i+1);
				}
				if (BandNames != null) {
					if (bands.Length >= BandNames.Length) {
						Array.Copy (BandNames, bands, BandNames.Length);
					} else {
						Array.Copy (BandNames, bands, bands.Length);
					}
				}
				BandNames = bands;
				// `Reshape` uses `TotalBands` for the row count. `RebuildBuffers` resizes both
				// buffers for the new band count.
				Reshape ();
				RebuildBuffers ();
			}
		}
		/// <summary>
		/// Variable work buffer Masked
		/// </summary>
		/// <returns></returns>
		public override bool VariableWorkBuffer ()
		{
			// Tells the caller that this block has a variable work buffer. Its length comes from
			// `LenVariableWorkBuffer`.
			return true;
		}

		/// <summary>
		/// Variable Work backup buffer  masked
		/// </summary>
		/// <returns></returns>
		public override bool VariableBackupWorkBuffer ()
		{
			return true;
		}

		/// <summary>
		/// Len Work backup buffer  masked
		/// </summary>
		/// <returns></returns>
		public override int LenVariableWorkBuffer ()
		{
			// Fixed 2-byte work buffer, whatever the configuration.
			return 2;
		}

		/// <summary>
		/// Len Work Backup buffer masked
		/// </summary>
		/// <returns></returns>
		public override int LenVariableBackupWorkBuffer ()
		{
			// The backup work buffer has no length, even though `VariableBackupWorkBuffer` returns
			// true.
			return 0;
		}

		/// <summary>
		/// Sets the on/off block shape and the grid size. `Rows` only changes in multi-output mode,
		/// where it becomes one row per band plus two: 3 bands give 5 rows. The assignments of 4
		/// and 3 to `VarColumns` and `VarRows` are overwritten a few lines later by the current
		/// `Columns` and `Rows`.
		/// </summary>
		private void Reshape()
		{
			BlockShape = RalroVio.Controls.Drawable.BlockShapes.BLOCK_ONOFF;
			VarColumns = 4;
			VarRows = 3;
			if (MultiBOutput) {
				Rows = TotalBands + 2;
			}
			VarColumns = Columns;
			VarRows = Rows;
			CreateCompatibleShape ();
		}

		/// <summary>
		/// The festivity count sits in the high nibble of configuration byte 1, next to the band
		/// count in the low nibble.
		/// </summary>
		public int TotalFestivities {
			get
			{
				// Masks the high nibble and shifts it down. For example, byte 0x3A gives 3
				// festivities, and its low nibble 0xA gives 11 bands.
				return (PrimitiveModule.ConfigurationBuffer[1] & 0xF0)>>4;
			}
			set
			{
				if (value > MaxFestivities)
					return;

				// Clears only the high nibble, so the band-count nibble is kept. The new count is
				// then shifted in. Values above `MaxFestivities` return without any change.
				PrimitiveModule.ConfigurationBuffer[1] &= 0x0F;
				PrimitiveModule.ConfigurationBuffer[1] |= (byte)((value & 0x0F)<<4);
				RebuildBuffers();
			}
		}
		/// <summary>
		/// The holiday count is stored in bits 0–2 of configuration byte 0, so it ranges from 0 to
		/// 7.
		/// </summary>
		public int TotalHolidays {
			get
			{
				return (PrimitiveModule.ConfigurationBuffer[0] & 0x07);
			}
			set
			{
				if (value > MaxHolidays)
					return;
				// The mask 0xF8 keeps the Daily, Negate and multi-output flag bits (0x08, 0x10,
				// 0x20, 0x40) that share this byte.
				PrimitiveModule.ConfigurationBuffer[0] &= 0xF8;
				PrimitiveModule.ConfigurationBuffer[0] |= (byte)(value & 0x07);
				RebuildBuffers();
			}
		}

		/// <summary>
		/// Resizes both buffers to what the current flags and counts need, copying the old contents
		/// as a prefix and zero-filling the rest. Callers must have written the new counts and
		/// flags into the configuration bytes first, because the sizes are computed from them.
		/// </summary>
		void RebuildBuffers()
		{
			int setup_size=0;
			if(Daily)
			{
				// Daily layout: 4 bytes per band, 2 more bytes, 2 per festivity and 4 per holiday.
				// For example, 2 bands, 3 festivities and 1 holiday give 8 + 2 + 6 + 4 = 20 bytes.
				setup_size = TotalBands * 4 + 2 +
					TotalFestivities * 2 +
						TotalHolidays * 4;
			}
			else
			{
				// Weekly layout: the band table is repeated for 7 days. With the same counts this
				// is 2·4·7 + 2 + 6 + 4 = 68 bytes.
				setup_size = TotalBands * 4
					* 7 + 2 +
						TotalFestivities * 2 +
							TotalHolidays * 4;
			}

			byte [] buffer = new byte[setup_size];
			// If there is no previous setpoint buffer, the new buffer stays all zeros. Otherwise
			// only the first `setup_size` bytes are kept.
			if(PrimitiveModule.DefaultSetpointBuffer != null)
			{
				for(int i=0; i<setup_size; i++)
					if(i<PrimitiveModule.DefaultSetpointBuffer.Length)
						buffer[i]=PrimitiveModule.DefaultSetpointBuffer[i];
			}
			PrimitiveModule.DefaultSetpointBuffer=buffer;

			// Configuration size: 4 header bytes plus 3 bytes (a 2-byte address and a mask) per
			// band output in multi-output mode, or a fixed 7 bytes for the single output. For
			// example, 3 bands give 13 bytes. Both sizes keep bytes 0 and 1, so the counts read
			// above are not lost.
			if (MultiBOutput) {
				setup_size = 4 + TotalBands * 3;
			} else { // logical variable
				setup_size = 7;
			}
			buffer = new byte [setup_size];
			if (PrimitiveModule.ConfigurationBuffer != null) {
				for (int i = 0; i<setup_size; i++) {
					if (i < PrimitiveModule.ConfigurationBuffer.Length) {
						buffer [i] = PrimitiveModule.ConfigurationBuffer [i];
					}
				}
			}
			PrimitiveModule.ConfigurationBuffer = buffer;
		}

		/// <summary>
		/// A 16-bit value taken from configuration bytes 2 and 3. Two zero bytes are appended
		/// before the conversion to int, so the result stays in 0..65535. On a little-endian
		/// machine, bytes 0x10 and 0x02 read as 0x0210 = 528.
		/// </summary>
		public override int SetpointAddress {
			get {
				int posS=2;
				return BitConverter.ToInt32(new byte[] {PrimitiveModule.ConfigurationBuffer[posS],
					PrimitiveModule.ConfigurationBuffer[posS+1],0,0},0);
			}
			set { //2 bytes solo per 32k elementi di buffer
				byte [] b;
				int posS=2;
				// Only the two low bytes of the int are stored. A value of 70000 (0x11170) is
				// therefore saved as 0x1170 and reads back as 4464.
				b=BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[posS]=b[0];
				PrimitiveModule.ConfigurationBuffer[posS+1]=b[1];
			}
		}

		/// <summary>
		/// Bit 0x20 of byte 0 decides the mode when it is read. The setter sets or clears 0x40 and
		/// 0x20 together.
		/// </summary>
		public bool MultiBOutput {
			get { return ((PrimitiveModule.ConfigurationBuffer [0] & 0x20) == 0x20); }
			set
			{
				// Showing or hiding pins here assumes Y and Y1..Y{MaxBands} already exist. The
				// buffers are rebuilt here as well, so the configuration size follows the new
				// mode.
				if (value==true) { //multiuscita
					PrimitiveModule.ConfigurationBuffer [0] |= 0x40;
					PrimitiveModule.ConfigurationBuffer [0] |= 0x20;
					GetPin ("Y").Hide = true;
					for (int i=0; i<MaxBands; i++) {
						GetPin ("Y"+(i+1)).Hide = false;
					}
				} else { //uscita logica
					// 0xBF clears bit 0x40 and 0xDF clears bit 0x20, leaving the holiday count and
					// the other flags unchanged.
					PrimitiveModule.ConfigurationBuffer [0] &= 0xBF;
					PrimitiveModule.ConfigurationBuffer [0] &= 0xDF;
					GetPin ("Y").Hide = false;
					for (int i=0; i<MaxBands; i++) {
						GetPin ("Y"+(i+1)).Hide = true;
					}
				}
				// Reshaping changes the row count to match the visible outputs. Rebuilding resizes
				// the configuration buffer to 4 + 3·bands or to 7 bytes for the new mode.
				Reshape ();
				RebuildBuffers ();
			}
		}

		/// <summary>
		/// Bit 0x08 of byte 0 selects a single-day schedule. When it is clear, the schedule holds
		/// seven days of band records plus a day-state byte.
		/// </summary>
		public bool Daily {
			get { return (PrimitiveModule.ConfigurationBuffer [0] & 0x08) == 0x08; }
			set
			{
				if (value==true) { // Giornaliero
					PrimitiveModule.ConfigurationBuffer [0] |= 0x08;
					ImageResource = "IMG_PONOFFDAILY";
					// The setpoint buffer size depends on this flag (bands·4 versus bands·28), so
					// the buffers are rebuilt on every change.
					RebuildBuffers ();
				} else { // Settimanale
					PrimitiveModule.ConfigurationBuffer [0] &= 0xF7;
					ImageResource = "IMG_PONOFF";
					RebuildBuffers ();
				}
			}
		}

		/// <summary>
		/// Write-only flag at bit 0x10 of byte 0. `AnalyzePinAndFillCfgBuffer` sets it from the
		/// output pin's NEGATED shape.
		/// </summary>
		public bool NegateY {
			set {
				if (value==true) {
					PrimitiveModule.ConfigurationBuffer [0] |= 0x10;
				} else {
					PrimitiveModule.ConfigurationBuffer [0] &= 0xEF;
				}
			}
		}

		/// <summary>
		/// Write-only address of the single output. Its two low bytes go into configuration bytes 4
		/// and 5, the same position that `SetAddressY(0, …)` uses.
		/// </summary>
		public int AddressY
		{
			set
			{
				byte [] b;
				int posS=4;
				b=BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[posS]=b[0];
				PrimitiveModule.ConfigurationBuffer[posS+1]=b[1];
			}
		}
		/// <summary>
		/// Stores a one-hot mask built from a bit index in byte 6. For example, bit 3 gives 0x08,
		/// while an index of 8 or more shifts past the byte and stores 0.
		/// </summary>
		public byte MaskY
		{
			set { PrimitiveModule.ConfigurationBuffer[6]=(byte)(1<<value); }
		}

		/// <summary>
		/// Each multi-output band takes a 3-byte slot starting at byte 4: address low, address
		/// high, mask. For example, index 2 writes bytes 10 and 11. The configuration buffer must
		/// be large enough, as `RebuildBuffers` makes it (4 + 3·bands) in multi-output mode.
		/// </summary>
		public void SetAddressY(int index, int value) {
			byte [] b;
			int posS=4+index*3;
			b=BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[posS]=b[0];
			PrimitiveModule.ConfigurationBuffer[posS+1]=b[1];
		}
		/// <summary>
		/// Mask byte of slot `index`, at 6 + 3·index. For example, index 1 writes byte 9.
		/// </summary>
		public void SetMaskY(int index, byte value) {
			PrimitiveModule.ConfigurationBuffer[6+index*3]=(byte)(1<<value);
		}
		#endregion

		/// <summary>
		/// Builds the panel tree for this block. It holds the output-state nodes, then either one
		/// group of editable band times (daily) or seven day groups, each with its bands and a
		/// day-disable bit. Every node ID is made of the PLC code, a block code and a subcode.
		/// </summary>
		public override GroupNode GenerateNodeforDisplay (PLC plc)
		{
			GroupNode pnode = new GroupNode ();
			// The group label is the remark when there is one, and the block name otherwise.
			if (Remark != "") {
				pnode.SetDisplayString (Remark, false);
			} else {
				pnode.String = Name;
			}
			BaseNode.Panel_SetPLCCode (ref pnode.ID, plc.UniqueID);
			BaseNode.Panel_SetBlockCode (ref pnode.ID, UniqueID);
			BaseNode.Panel_SetSubCode (ref pnode.ID, 0);
			pnode.Category = BaseNode.Categories.PONOFF_NODE;
			VariablesNode node;
			PanelVariable variable;
			Pin pin;
			string pinname = "";

			// Single output: one read-only node on pin Y with subcode `CODE_Y`. Multi-output: one
			// node per band on pins Y1..Yn with subcodes `CODE_Y1`+i, that is 247, 248, and so on.
			if(!MultiBOutput) {
				node = new VariablesNode ();
				variable = new PanelVariable ();
				node.Variables.Add (variable);
				BaseNode.Panel_SetPLCCode (ref node.ID, plc.UniqueID);
				BaseNode.Panel_SetBlockCode (ref node.ID, UniqueID);
				pinname = "Y";
				BaseNode.Panel_SetSubCode (ref node.ID, (int)PONOFF_SUBIDS.CODE_Y);
				node.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_Y");
				node.Name = pinname;
				node.String = "Stato";
				node.Export = true;

				variable.AccessRights = HMI.AccessRights.READABLE;
				variable.Code = plc.Code;
				variable.OneText = "On";
				variable.ZeroText = "Off";
				variable.RightAlign = true;
				pin = GetPin (pinname);
				FillDigitalNode (ref variable, ref pin);
				// Right-aligns the value in the 24-character panel line by starting it at 24 minus
				// the display string's length.
				variable.StartData = 24 - variable.GetStandardEUDisplayString (variable.Type).Length;
				pnode.AddNode (node);
			} else {
				for (int i=0; i < TotalBands; i++) {
					node = new VariablesNode ();
					variable = new PanelVariable ();
					node.Variables.Add (variable);
					BaseNode.Panel_SetPLCCode (ref node.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode (ref node.ID, UniqueID);
					pinname = "Y";
					node.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_Y");
					// `pinname` ends the loop as "Y{TotalBands}". The weekly day-state nodes below
					// assign this last value to their `Name`.
					pinname = "Y" + (i + 1);
					BaseNode.Panel_SetSubCode (ref node.ID, (byte)(PONOFF_SUBIDS.CODE_Y1 + i));
					node.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_Y");
					node.Name = pinname;
					node.String = "Stato Fascia " + (i + 1);
					node.Export = true;
					variable.AccessRights = HMI.AccessRights.READABLE;
					variable.Code = plc.Code;
					variable.OneText = "On";
					variable.ZeroText = "Off";
					variable.RightAlign = true;
					pin = GetPin (pinname);
					FillDigitalNode (ref variable, ref pin);
					variable.StartData = 24 - variable.GetStandardEUDisplayString (variable.Type).Length;
					pnode.AddNode (node);
				}
			}

			// Parallel arrays indexed by weekday, with Monday at index 0. The day name, variable
			// code and state subcode for day i are all read at position i.
			string [] weeknames = {"Lunedi", "Martedi", "Mercoledi", "Giovedi", "Venerdi", "Sabato", "Domenica"};
			string [] variablecode = { "MonState", "TueState", "WenState", "ThuState",
				"FriState", "SatState", "SunState" };
			int [] subcode = {(int)PONOFF_SUBIDS.CODE_MONDAY_STATE,
				(int)PONOFF_SUBIDS.CODE_TUESDAY_STATE,
				(int)PONOFF_SUBIDS.CODE_WENESDAY_STATE,
				(int)PONOFF_SUBIDS.CODE_THURSDAY_STATE,
				(int)PONOFF_SUBIDS.CODE_FRIDAY_STATE,
				(int)PONOFF_SUBIDS.CODE_SATURDAY_STATE,
				(int)PONOFF_SUBIDS.CODE_SUNDAY_STATE };
			if (Daily) { // gestione del giornaliero
				// One node per configured band, holding four byte variables: start hour, start
				// minute, stop hour and stop minute.
				for (int i = 0; i<TotalBands; i++) { //gruppo variabili
					node = new VariablesNode ();
					node.VariablesCompare = 1;
					PanelVariable variable1 = new PanelVariable ();
					PanelVariable variable2 = new PanelVariable ();
					PanelVariable variable3 = new PanelVariable ();
					PanelVariable variable4 = new PanelVariable ();
					node.AccessLevel = 1;
					node.Variables.Add (variable1);
					node.Variables.Add (variable2);
					node.Variables.Add (variable3);
					node.Variables.Add (variable4);
					// The label is padded to 24 characters, with ':' at columns 14 and 20 as
					// hour:minute separators. The fields then start at columns 13, 16, 19 and 22.
					StringBuilder sb = new StringBuilder (("Fascia " + (i+1)).PadRight (24, ' '));
					sb [14] = ':';
					sb [20] = ':';
					node.String = sb.ToString ();
					node.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
					BaseNode.Panel_SetPLCCode (ref node.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode (ref node.ID, UniqueID + (int)BlockBaseID.PONOFF_DAY);
					BaseNode.Panel_SetSubCode (ref node.ID, (byte)i);
					variable1.CyclicMode = true;
					variable2.CyclicMode = true;
					variable3.CyclicMode = true;
					variable4.CyclicMode = true;
					variable1.EnterMode = true;
					variable2.EnterMode = true;
					variable3.EnterMode = true;
					variable4.EnterMode = true;
					variable1.StartData = 13;
					variable2.StartData = 16;
					variable3.StartData = 19;
					variable4.StartData = 22;
					variable1.Code = plc.Code;
					variable1.EUCode = 1;
					variable1.AccessRights = HMI.AccessRights.WRITEABLE;
					variable1.Type = Pin.Types.BYTE;
					variable1.Len = 1;
					variable1.MinValue = 0;
					variable1.MaxValue = 23;
					variable1.BinaryFormat = true;
					variable1.Base = 10;
					variable1.Digits = 0;
					variable1.RightAlign = false;
					// Each band record is 4 bytes in the order start minute, start hour, stop
					// minute, stop hour, so the hour fields sit at +1 and +3. For example, band 2
					// (i = 1) has its start hour at base + 5.
					variable1.Address = PrimitiveModule.SetpointsBufferAddress + i * 4 + 1;
					variable2.Code = plc.Code;
					variable2.EUCode = 0;
					variable2.AccessRights = HMI.AccessRights.WRITEABLE;
					variable2.Type = Pin.Types.BYTE;
					variable2.Len = 1;
					variable2.MinValue = 0;
					variable2.MaxValue = 59;
					variable2.BinaryFormat = true;
					variable2.Base = 10;
					variable2.Digits = 0;
					variable2.RightAlign = false;
					variable2.Address = PrimitiveModule.SetpointsBufferAddress + i * 4;
					variable3.Code = plc.Code;
					variable3.EUCode = 1;
					variable3.AccessRights = HMI.AccessRights.WRITEABLE;
					variable3.Type = Pin.Types.BYTE;
					variable3.Len = 1;
					variable3.MinValue = 0;
					variable3.MaxValue = 23;
					variable3.BinaryFormat = true;
					variable3.Base = 10;
					variable3.Digits = 0;
					variable3.RightAlign = false;
					variable3.Address = PrimitiveModule.SetpointsBufferAddress + i * 4 + 3;
					variable4.Code = plc.Code;
					variable4.EUCode = 0;
					variable4.AccessRights = HMI.AccessRights.WRITEABLE;
					variable4.Type = Pin.Types.BYTE;
					variable4.Len = 1;
					variable4.MinValue = 0;
					variable4.MaxValue = 59;
					variable4.BinaryFormat = true;
					variable4.Base = 10;
					variable4.Digits = 0;
					variable4.RightAlign = false;
					variable4.Address = PrimitiveModule.SetpointsBufferAddress + i * 4 + 2;
					pnode.AddNode (node);
				}
			} else { // gestiobe senesttinanle
				// In weekly mode, seven day groups get subcodes 245..251. Each group holds the
				// day's bands and a day-state bit.
				for (int i=0; i < 7; i++) {
					GroupNode daynode = new GroupNode (Name);
					BaseNode.Panel_SetPLCCode (ref daynode.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode (ref daynode.ID, UniqueID + (int)BlockBaseID.PONOFF_DAY);
					BaseNode.Panel_SetSubCode (ref daynode.ID, (byte)(245 + i));
					daynode.String = weeknames[i];
					pnode.AddNode (daynode);
					for (int j = 0; j<TotalBands; j++) { //gruppo variabili
						node = new VariablesNode ();
						node.VariablesCompare = 1;
						node.AccessLevel = 1;
						// Bands at or beyond the compiling panel's `PONOFFBands` limit are created
						// but not exported.
						if(j < PanelCompiler.CompilingPanel.PONOFFBands ) {
							node.Export = true;
						} else {
							node.Export = false;
						}
						PanelVariable variable1 = new PanelVariable ();
						PanelVariable variable2 = new PanelVariable ();
						PanelVariable variable3 = new PanelVariable ();
						PanelVariable variable4 = new PanelVariable ();
						node.Variables.Add (variable1);
						node.Variables.Add (variable2);
						node.Variables.Add (variable3);
						node.Variables.Add (variable4);
						StringBuilder sb = new StringBuilder (("Fascia " + (j+1)).PadRight (24, ' '));
						sb [14] = ':';
						sb [20] = ':';
						node.String = sb.ToString ();
						node.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
						BaseNode.Panel_SetPLCCode (ref node.ID, plc.UniqueID);
						BaseNode.Panel_SetBlockCode (ref node.ID, UniqueID + (int)BlockBaseID.PONOFF_DAY);
						// The subcode runs through days and bands in order: day i, band j gives
						// i·`TotalBands` + j. With 3 bands, Wednesday band 2 is 2·3 + 1 = 7.
						BaseNode.Panel_SetSubCode (ref node.ID, (byte)(i * TotalBands + j));
						variable1.CyclicMode = true;
						variable2.CyclicMode = true;
						variable3.CyclicMode = true;
						variable4.CyclicMode = true;
						variable1.EnterMode = true;
						variable2.EnterMode = true;
						variable3.EnterMode = true;
						variable4.EnterMode = true;
						variable1.StartData = 13;
						variable2.StartData = 16;
						variable3.StartData = 19;
						variable4.StartData = 22;
						variable1.Code = plc.Code;
						variable1.EUCode = 1;
						variable1.AccessRights = HMI.AccessRights.WRITEABLE;
						variable1.Type = Pin.Types.BYTE;
						variable1.Len = 1;
						variable1.MinValue = 0;
						variable1.MaxValue = 23;
						variable1.BinaryFormat = true;
						variable1.Base = 10;
						variable1.Digits = 0;
						// Day i's records start i·`TotalBands`·4 bytes into the table. With 3
						// bands, Wednesday (i = 2) band 2 (j = 1) starts at 24 + 4 = 28, so its
						// start hour is at 29.
						variable1.Address = PrimitiveModule.SetpointsBufferAddress + i * TotalBands * 4 + j * 4 + 1;
						variable2.Code = plc.Code;
						variable2.EUCode = 0;
						variable2.AccessRights = HMI.AccessRights.WRITEABLE;
						variable2.Type = Pin.Types.BYTE;
						variable2.Len = 1;
						variable2.MinValue = 0;
						variable2.MaxValue = 59;
						variable2.BinaryFormat = true;
						variable2.Base = 10;
						variable2.Digits = 0;
						variable2.Address = PrimitiveModule.SetpointsBufferAddress + i * TotalBands * 4 + j * 4;
						variable3.Code = plc.Code;
						variable3.EUCode = 1;
						variable3.AccessRights = HMI.AccessRights.WRITEABLE;
						variable3.Type = Pin.Types.BYTE;
						variable3.Len = 1;
						variable3.MinValue = 0;
						variable3.MaxValue = 23;
						variable3.BinaryFormat = true;
						variable3.Base = 10;
						variable3.Digits = 0;
						variable3.Address = PrimitiveModule.SetpointsBufferAddress + i * TotalBands * 4 + j * 4 + 3;
						variable4.Code = plc.Code;
						variable4.EUCode = 0;
						variable4.AccessRights = HMI.AccessRights.WRITEABLE;
						variable4.Type = Pin.Types.BYTE;
						variable4.Len = 1;
						variable4.MinValue = 0;
						variable4.MaxValue = 59;
						variable4.BinaryFormat = true;
						variable4.Base = 10;
						variable4.Digits = 0;
						variable4.Address = PrimitiveModule.SetpointsBufferAddress + i * TotalBands * 4 + j * 4 + 2;
						daynode.AddNode (node);
					}
					node = new VariablesNode ();
					variable = new PanelVariable ();
					node.Variables.Add (variable);
					BaseNode.Panel_SetPLCCode (ref node.ID, plc.UniqueID);
					BaseNode.Panel_SetBlockCode (ref node.ID, UniqueID);
					// `String` and `Name` are each assigned twice. The values that remain are
					// "Disattiva Giorno" and `pinname`.
					node.String = pinname;
					node.Name = variablecode [i];
					BaseNode.Panel_SetSubCode (ref node.ID, (byte)subcode [i]);
					// Day i is bit i of the day-state byte that follows the 7-day band table. This
					// address is based on `SetpointAddress` (configuration bytes 2–3), not on
					// `SetpointsBufferAddress`.
					variable.Bit = i;
					node.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_DAYSTATE");
					node.Name = pinname;
					node.Export = true;
					node.String = "Disattiva Giorno";

					variable.AccessRights = HMI.AccessRights.WRITEABLE;
					variable.Code = plc.Code;
					variable.Type = Pin.Types.BIT;
					variable.Len = 1;
					variable.Address = this.SetpointAddress + 4 * TotalBands * 7;
					// A clear bit is shown as "SI" under the "Disattiva Giorno" label, and a set
					// bit as "NO". This matches `Parse`, which sets the bit for an active day.
					variable.ZeroText = "SI";
					variable.OneText = "NO";
					variable.StartData = 24 - variable.GetStandardEUDisplayString (variable.Type).Length;
					daynode.AddNode (node);
				}
			}
			return pnode;
		}

		/// <summary>
		/// The DISPLAY export type gets the per-field display tree. Every other export type gets
		/// the compact buffer-based tree.
		/// </summary>
		public override HMINodeGroup GenerateHMINode (PLC plc, bool page, HMI.ExportTypes type)	{
			if (type == HMI.ExportTypes.DISPLAY) {
				return GenerateHMINode2 (plc);
			}
			return GenerateHMINode1 (plc, page);
		}
		/// <summary>
		/// Builds the display HMI tree. It always contains a single Y node, then either 8 daily
		/// band groups or the weekly day states, 7×8 band groups, 12 festivity groups and 5 holiday
		/// groups. The counts are fixed, and export flags limit how many are published.
		/// </summary>
		public HMINodeGroup GenerateHMINode2(PLC plc)
		{
			HMIAnalogNode analog;
			HMINodeGroup hmignode = new HMINodeGroup (Name);
			HMINode.HMIID_SetPLCCode (ref hmignode.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref hmignode.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode (ref hmignode.HMIID, 0);
			hmignode.Category = HMI.Categories.PONOFF_NODE;
			hmignode.Syncronize = true;
			hmignode.DisplayString=HMI.CreateDisplayString(Name, Name,HMINode.DisplayViewTypes.ITEMLIST);
			// Sampling time is 50 scheduling periods. For example, a 20 ms schedule gives 1000.
			int samplingTIme = ((Program)Diagram.Parent).SchedulingMilliseconds () * 50;
			hmignode.Info="0";
			// Info carries the mode to the consumer: "0" for daily, "1" for weekly.
			if(Daily) {
				hmignode.Info="0";
			}
			else {
				hmignode.Info="1";
			}
			// ONOFF BLOCK
			HMIDigitalNode dinode;
			Pin pin=GetPin("Y");
			dinode = new HMIDigitalNode ();
			HMINode.HMIID_SetPLCCode (ref dinode.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref dinode.HMIID,  UniqueID);
			HMINode.HMIID_SetSubCode (ref dinode.HMIID, 1);
			dinode.Export=true;
			dinode.Name = "Y";
			dinode.AccessRights = HMI.AccessRights.READABLE;
			dinode.Remark = Remark;
			dinode.SamplingTime = samplingTIme;
			dinode.Code = plc.Code;
			dinode.DisplayString=dinode.Name;
			FillDigitalNode(ref dinode, ref pin);
			dinode.OneText = "ON";
			dinode.ZeroText="OFF";
			hmignode.AddNode (dinode);
			// The value starts at column 20 minus the standard display length, which right-aligns
			// it in a 20-character line.
			dinode.StartData1=20-dinode.GetStandardDisplayString().Length;
			bool export=true;
			if(Daily) {
				// Always 8 band groups, whatever `TotalBands` is. Only the first two (i < 2) are
				// exported.
				for (int i=0; i < 8; i++) {
					#region Gruppo per fascia
					if(i<2) {
						export=true;
					}
					else {
						export=false;
					}
					HMINodeGroup bandnode = new HMINodeGroup (string.Format("F{0}",i+1));
					HMINode.HMIID_SetPLCCode (ref bandnode.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref bandnode.HMIID,UniqueID + (int)BlockBaseID.PONOFF_DAY);
					HMINode.HMIID_SetSubCode (ref bandnode.HMIID, (byte)i);
					hmignode.AddNode (bandnode);
					bandnode.Export=export;
					bandnode.DisplayViewType=HMINode.DisplayViewTypes.AGGREGATION;
					// The template has ':' separators. The four values start at columns 4, 7, 10
					// and 13: start hour, start minute, stop hour, stop minute.
					bandnode.DisplayString="F"+(i+1)+"   :     :";
					bandnode.StartData1=4;
					bandnode.StartData2 = 7;
					bandnode.StartData3 = 10;
					bandnode.StartData4 = 13;
					#region Tempi
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID );
					// The four time fields use separate subcode ranges (`HH_START`, `MM_START`,
					// `HH_STOP`, `MM_STOP`) offset by the band index, so each field of each band
					// has its own subcode.
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_START + i));
					analog.Export=export;
					analog.Name = string.Format("F{0}_HH_Start",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
					analog.Code = plc.Code;
					analog.eucode = 3;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 23;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					// Same 4-byte record order as the panel tree: start hour at +1, start minute
					// at +0, stop hour at +3, stop minute at +2.
					analog.Address = PrimitiveModule.SetpointsBufferAddress + i*4+1;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_START + i));
					analog.Export=export;
					analog.Name = string.Format("F{0}_MM_Start",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
					analog.Code = plc.Code;
					analog.eucode = 2;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 59;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.SamplingTime=samplingTIme;
					analog.Address = PrimitiveModule.SetpointsBufferAddress+i*4;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_STOP + i));
					analog.Export=export;
					analog.Name = string.Format("F{0}_HH_Stop",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
					analog.Code = plc.Code;
					analog.eucode = 3;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 23;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.Address = PrimitiveModule.SetpointsBufferAddress + i*4+3;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_STOP + i));
					analog.Export=export;
					analog.Name = string.Format("F{0}_MM_Stop",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
					analog.Code = plc.Code;
					analog.eucode = 2;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 59;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.Address = PrimitiveModule.SetpointsBufferAddress + i * 4 + 2;
					analog.SamplingTime=samplingTIme;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					#endregion
					#endregion
				}
			}
			else {
				string[] days={"Lun","Mar","Mer","Gio","Ven","Sab","Dom"};
				#region Stato Dei Giorni
				// Seven writable day-state bits share one byte after the 7-day table. Day i is bit
				// i, and the subcodes are 10..16.
				for(int i=0;i<7;i++) {
					dinode=new HMIDigitalNode ();
					HMINode.HMIID_SetPLCCode (ref dinode.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref dinode.HMIID, UniqueID);
					HMINode.HMIID_SetSubCode (ref dinode.HMIID, (byte)(PONOFF_SUBIDS.CODE_MONDAY_STATE + i));
					dinode.Export = true;
					dinode.Name = days[i];
					dinode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					dinode.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_DAYSTATE");
					dinode.SamplingTime=samplingTIme;
					dinode.Code = plc.Code;
					dinode.Type = Pin.Types.BIT;
					dinode.Len = 1;
					dinode.CanonicalType = Pin.Types.BIT;
					dinode.Address = SetpointAddress + 4 * TotalBands * 7;
					dinode.Bit = i;
					dinode.ZeroText="OFF";
					dinode.OneText="ON";
					dinode.DisplayString=days[i];
					hmignode.AddNode (dinode);
					dinode.StartData1=20-dinode.GetStandardDisplayString().Length;
				}
				#endregion
				#region Gruppi Giorni
				// The 8 band groups for each day are addressed with a stride of TotalBands bands,
				// so the offset is j*TotalBands*4 + i*4. Subcodes are i + j*8, which
				// gives 0..55.
				for(int j=0;j<7;j++) {
					for (int i=0; i < 8; i++) {
						#region Gruppo per fascia
						if(i<2) {
							export=true;
						}
						else {
							export=false;
						}
						HMINodeGroup bandnode = new HMINodeGroup (string.Format("F{0} {1}",i+1, days[j]));
						HMINode.HMIID_SetPLCCode (ref bandnode.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode (ref bandnode.HMIID,UniqueID + (int)BlockBaseID.PONOFF_DAY);
						HMINode.HMIID_SetSubCode (ref bandnode.HMIID, (byte)(i+j*8));
						hmignode.AddNode (bandnode);
						bandnode.Export=export;
						bandnode.DisplayViewType=HMINode.DisplayViewTypes.AGGREGATION;
						bandnode.DisplayString="F"+(i+1)+" "+days[j]+"    :     :";
						bandnode.StartData1=9;
						bandnode.StartData2=12;
						bandnode.StartData3=15;
						bandnode.StartData4=18;
						#region Tempi
						analog = new HMIAnalogNode ();
						HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID );
						// With i + j·8 running from 0 to 55, the subcode ranges are `HH_START`
						// 20..75, `HH_STOP` 78..133, `MM_START` 134..189 and `MM_STOP` 190..245.
						// None of them overlap, and all stay below `CODE_Y1` (247).
						HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_START + i+j*8));
						analog.Export=export;
						analog.Name = string.Format("F{0}_HH_Start",i+1);
						analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
						analog.Code = plc.Code;
						analog.eucode =3;
						analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
						analog.Type = Pin.Types.BYTE;
						analog.CanonicalType = Pin.Types.BYTE;
						analog.Len = 1;
						analog.EU = "";
						analog.MinValue = 0;
						analog.MaxValue = 23;
						analog.Formula = "";
						analog.InvFormula = "";
						analog.Digits = 0;
						analog.Deadband = 0;
						// With 3 bands, day 2 (j = 1), band 1 (i = 0) resolves to offset
						// 12 + 0 + 1 = 13 for its start hour.
						analog.Address = PrimitiveModule.SetpointsBufferAddress + j*TotalBands*4+i*4+1;
						analog.SamplingTime=samplingTIme;
						bandnode.AddNode (analog);
						analog = new HMIAnalogNode ();
						HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID);
						HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_START + i+j*8));
						analog.Export=export;
						analog.Name = string.Format("F{0}_MM_Start",i+1);
						analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
						analog.Code = plc.Code;
						analog.eucode = 2;
						analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
						analog.Type = Pin.Types.BYTE;
						analog.CanonicalType = Pin.Types.BYTE;
						analog.Len = 1;
						analog.EU = "";
						analog.MinValue = 0;
						analog.MaxValue = 59;
						analog.Formula = "";
						analog.InvFormula = "";
						analog.Digits = 0;
						analog.Deadband = 0;
						analog.SamplingTime=samplingTIme;
						analog.Address =  PrimitiveModule.SetpointsBufferAddress+j*TotalBands*4+i*4;
						analog.SamplingTime=samplingTIme;
						bandnode.AddNode (analog);
						analog = new HMIAnalogNode ();
						HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID);
						HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_HH_STOP + i+j*8));
						analog.Export=export;
						analog.Name = string.Format("F{0}_HH_Stop",i+1);
						analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
						analog.Code = plc.Code;
						analog.eucode = 3;
						analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
						analog.Type = Pin.Types.BYTE;
						analog.CanonicalType = Pin.Types.BYTE;
						analog.Len = 1;
						analog.EU = "";
						analog.MinValue = 0;
						analog.MaxValue = 23;
						analog.Formula = "";
						analog.InvFormula = "";
						analog.Digits = 0;
						analog.Deadband = 0;
						analog.Address =  PrimitiveModule.SetpointsBufferAddress+ j*TotalBands*4+i*4+3;
						analog.SamplingTime=samplingTIme;
						bandnode.AddNode (analog);
						analog = new HMIAnalogNode ();
						HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
						HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID);
						HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(PONOFF_SUBIDS.CODE_F1_MON_MM_STOP + i+j*8));
						analog.Export=export;
						analog.Name = string.Format("F{0}_MM_Stop",i+1);
						analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FASCIA");
						analog.Code = plc.Code;
						analog.eucode =2;
						analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
						analog.Type = Pin.Types.BYTE;
						analog.CanonicalType = Pin.Types.BYTE;
						analog.Len = 1;
						analog.EU = "";
						analog.MinValue = 0;
						analog.MaxValue = 59;
						analog.Formula = "";
						analog.InvFormula = "";
						analog.Digits = 0;
						analog.Deadband = 0;
						analog.Address =  PrimitiveModule.SetpointsBufferAddress + j*TotalBands*4 +i*4+2;
						analog.SamplingTime=samplingTIme;
						analog.SamplingTime=samplingTIme;
						bandnode.AddNode (analog);
						#endregion
						#endregion
					}
				}
				#endregion
				#region Festivity
				// i steps by 2 from 0 to 22, giving 12 groups of two dates each, 24 dates in all.
				// Only the first two groups (i < 4) are exported.
				for(int i = 0; i < 24; i+=2) {
					if(i<4) {
						export=true;
					}
					else {
						export=false;
					}
					HMINodeGroup bandnode = new HMINodeGroup (string.Format("Day{0}_{1}", i+1, i+2));
					HMINode.HMIID_SetPLCCode (ref bandnode.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref bandnode.HMIID,UniqueID + (int)BlockBaseID.PONOFF_DAY);
					// Group subcodes are i + 80, the even values 80..102. The four date fields use
					// i·4 + 0..3 (0..91) under the `PONOFF_CONF` block code.
					HMINode.HMIID_SetSubCode (ref bandnode.HMIID, (byte)(i + 80));
					hmignode.AddNode (bandnode);
					bandnode.Export=export;
					bandnode.DisplayViewType=HMINode.DisplayViewTypes.AGGREGATION;
					// Builds a label such as "D01   -   D02   -". The day and month values go in
					// at columns 5, 8, 15 and 18.
					bandnode.DisplayString="D"+((i+1).ToString()).PadLeft(2,'0')+"   -   D"+((i+2).ToString()).PadLeft(2,'0')+"   -";
					bandnode.StartData1=5;
					bandnode.StartData2=8;
					bandnode.StartData3=15;
					bandnode.StartData4=18;

					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i * 4));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Day",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FESTIVITY");
					analog.Code = plc.Code;
					analog.eucode = 4;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 31;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					// Festivities begin 2 bytes after the weekly band table. Each date is 2 bytes,
					// so date i sits at i*2 and consecutive groups are 4 bytes apart.
					analog.Address = PrimitiveModule.SetpointsBufferAddress + 4*TotalBands*7+2+i*2;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);

					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i *4+ 1));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Month",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FESTIVITY");
					analog.Code = plc.Code;
					analog.eucode = 5;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 12;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.SamplingTime=samplingTIme;
					// Each date is a day byte followed by a month byte. With 2 bands and i = 2,
					// the fields are at offsets 62, 63, 64 and 65.
					analog.Address = PrimitiveModule.SetpointsBufferAddress + 4*TotalBands*7+2+i*2+1;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID, UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i*4 + 2));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Day",i+2);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FESTIVITY");
					analog.Code = plc.Code;
					analog.eucode =4;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 31;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.Address = PrimitiveModule.SetpointsBufferAddress + 4*TotalBands*7+2+i*2+2;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i*4  + 3));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Month",i+2);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FESTIVITY");
					analog.Code = plc.Code;
					analog.eucode = 5;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 12;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.SamplingTime=samplingTIme;
					analog.Address = PrimitiveModule.SetpointsBufferAddress + 4*TotalBands*7+2+i*2+3;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
				}
				#endregion
				#region Holiday
				// Five holiday intervals, of which only the first is exported. Group subcodes are
				// 128..132, and field subcodes are 144 + i·4 + 0..3, that is 144..163.
				for(int i = 0; i < 5; i ++) {
					if(i<1) {
						export=true;
					}
					else {
						export=false;
					}
					HMINodeGroup bandnode = new HMINodeGroup (string.Format("Holiday{0}",i+1));
					HMINode.HMIID_SetPLCCode (ref bandnode.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref bandnode.HMIID,UniqueID + (int)BlockBaseID.PONOFF_DAY);
					HMINode.HMIID_SetSubCode (ref bandnode.HMIID, (byte)(i + 128));
					hmignode.AddNode (bandnode);
					bandnode.Export=export;
					bandnode.DisplayViewType=HMINode.DisplayViewTypes.AGGREGATION;
					bandnode.DisplayString="Int"+(i+1)+"   -   to   -";
					bandnode.StartData1=6;
					bandnode.StartData2=9;
					bandnode.StartData3=15;
					bandnode.StartData4=18;

					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i *4+ 144));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Day",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_HOLIDAY");
					analog.Code = plc.Code;
					analog.eucode = 4;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 31;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					// Holidays follow the festivity dates, each with 4 bytes: start day, start
					// month, stop day, stop month. With 2 bands, 3 festivities and i = 1, the
					// start day is at 6 + 56 + 2 + 4 = 68.
					analog.Address = PrimitiveModule.SetpointsBufferAddress+TotalFestivities*2+4*TotalBands*7+2+i*4;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);

					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i *4+ 144 + 1));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Month",i+1);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_HOLIDAY");
					analog.Code = plc.Code;
					analog.eucode = 5;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 12;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.SamplingTime=samplingTIme;
					analog.Address = PrimitiveModule.SetpointsBufferAddress+TotalFestivities*2+4*TotalBands*7+2+i*4+1;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i *4+ 144 + 2));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Day",i+2);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_HOLIDAY");
					analog.Code = plc.Code;
					analog.eucode = 4;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 31;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.Address = PrimitiveModule.SetpointsBufferAddress+TotalFestivities*2+4*TotalBands*7+2+i*4+2;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
					analog = new HMIAnalogNode ();
					HMINode.HMIID_SetPLCCode (ref analog.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref analog.HMIID,UniqueID + (int)BlockBaseID.PONOFF_CONF);
					HMINode.HMIID_SetSubCode (ref analog.HMIID, (byte)(i*4  + 144 + 3));
					analog.Export=export;
					analog.Name = string.Format("F{0}_Month",i+2);
					analog.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_HOLIDAY");
					analog.Code = plc.Code;
					analog.eucode = 5;
					analog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
					analog.Type = Pin.Types.BYTE;
					analog.CanonicalType = Pin.Types.BYTE;
					analog.Len = 1;
					analog.EU = "";
					analog.MinValue = 0;
					analog.MaxValue = 12;
					analog.Formula = "";
					analog.InvFormula = "";
					analog.Digits = 0;
					analog.Deadband = 0;
					analog.SamplingTime=samplingTIme;
					analog.Address = PrimitiveModule.SetpointsBufferAddress+TotalFestivities*2+4*TotalBands*7+2+i*4+3;
					analog.SamplingTime=samplingTIme;
					bandnode.AddNode (analog);
				}
				#endregion
			}
			// Commento
			hmignode.Remark = Remark;
			// The group label falls back to the block name when there is no remark.
			if(hmignode.Remark=="") {
				hmignode.SetDisplayString(hmignode.Name, false);
			}
			else {
				hmignode.SetDisplayString(hmignode.Remark, false);
			}
			return hmignode;
		}
		/// <summary>
		/// Builds the compact HMI tree. It holds a XAML description of the block, the output nodes,
		/// and whole-buffer nodes for the program, the day states, the festivities and the
		/// holidays.
		/// </summary>
		public HMINodeGroup GenerateHMINode1(PLC plc, bool page)
		{
			HMINodeGroup hmignode = new HMINodeGroup (Name);
			HMINode.HMIID_SetPLCCode (ref hmignode.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref hmignode.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode (ref hmignode.HMIID, 0);
			hmignode.Category=HMI.Categories.PONOFFSA_NODE;
			hmignode.Syncronize=true;
			int samplingTIme = ((Program)Diagram.Parent).SchedulingMilliseconds () * 50;
			hmignode.Info="0";
			if(Daily) {
				hmignode.Info="0";
			}
			else {
				hmignode.Info="1";
			}
			// ONOFF BLOCK
			HMIDigitalNode dinode;
			// Joins the band names with commas, for example "F1,F2,Morning". It stays empty when
			// `BandNames` is null or empty.
			string bandNames = "";
			if (BandNames != null) {
				if (BandNames.Length > 0) {
					for (int j = 0; j<BandNames.Length; j++) {
						bandNames += BandNames [j];
						if (j < BandNames.Length - 1) {
							bandNames += ",";
						}
					}
				} 
			}
			// The result of this first assignment is replaced in both branches below. The template
			// that is kept depends on the output mode.
			hmignode.Xaml=
				SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PONOFF,Remark);
			if(MultiBOutput) {
				hmignode.Xaml = 
					SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PONOFFMULTIOUT,Remark);
			}
			else {
				hmignode.Xaml = 
					SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.PONOFF,Remark);
			}
			// Takes the negated state from the shape of the first pin in `Pins`. In
			// `CreateForLibrary` that pin is "Y".
			bool isfischer = (((Pins[0] as Pin).Shape == Pin.PinType.NEGATED)?true:false);

			// Fills placeholders {1}..{8} with mode, counts, names and flags. {0} is replaced by
			// "{0}" itself, so a later `string.Format` can still fill it.
			hmignode.Xaml=string.Format(hmignode.Xaml,
				"{0}",(Daily==true)?"True":"False",TotalBands,TotalFestivities,TotalHolidays,(MultiBOutput==true)?"True":"False",
				bandNames,(CheckBandOverlapping==true)?"True":"False",(isfischer==true)?"True":"False");
			Pin pin = null;
			if(MultiBOutput) {
				#region Multi-Output
				for(int i=0; i < TotalBands; i++) {
					pin=GetPin("Y"+(i+1));
					dinode = new HMIDigitalNode ();
					HMINode.HMIID_SetPLCCode (ref dinode.HMIID, plc.UniqueID);
					HMINode.HMIID_SetBlockCode (ref dinode.HMIID,  UniqueID);
					HMINode.HMIID_SetSubCode (ref dinode.HMIID, (byte)(PONOFF_SUBIDS.CODE_Y1 + i));
					dinode.Export=true;
					dinode.Name = "Y"+(i+1);
					dinode.AccessRights = HMI.AccessRights.READABLE;
					dinode.Remark = Remark;
					dinode.SamplingTime = samplingTIme;
					dinode.Code = plc.Code;
					FillDigitalNode(ref dinode, ref pin);
					FillBlockDigitalNodeXaml(dinode,HMI.ExportTypes.OPC_DATABASETELE, this);
					hmignode.AddNode (dinode);
				}
				#endregion
			} else {
				#region Uscita logica
				pin=GetPin("Y");
				dinode = new HMIDigitalNode ();
				HMINode.HMIID_SetPLCCode (ref dinode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dinode.HMIID,  UniqueID);
				HMINode.HMIID_SetSubCode (ref dinode.HMIID, 1);
				dinode.Export=true;
				dinode.Name = "Y";
				dinode.AccessRights = HMI.AccessRights.READABLE;
				dinode.Remark = Remark;
				dinode.SamplingTime = samplingTIme;
				dinode.Code = plc.Code;
				FillDigitalNode(ref dinode, ref pin);
				FillBlockDigitalNodeXaml(dinode,HMI.ExportTypes.OPC_DATABASETELE, this);
				hmignode.AddNode (dinode);
				#endregion
			}
			// SetpointsBuffer
			if(Daily) {
				HMIBufferNode programnode= new HMIBufferNode ();
				HMINode.HMIID_SetPLCCode (ref programnode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref programnode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode (ref programnode.HMIID, (int)PONOFF_SUBIDS.CODE_ALL);
				programnode.Export=true;
				programnode.Name = "Program";
				// The daily program is `TotalBands` 4-byte records.
				programnode.Len = 4*TotalBands; 
				programnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				programnode.Remark = "";
				programnode.SamplingTime = 10000;
				programnode.Code = plc.Code;
				programnode.Type = Pin.Types.BUFFER | Pin.Types.BYTE;
				programnode.CanonicalType = Pin.Types.BUFFER | Pin.Types.BYTE;
				programnode.Address = SetpointAddress;
				hmignode.AddNode (programnode);
			}
			else {
				HMIBufferNode programnode= new HMIBufferNode ();
				HMINode.HMIID_SetPLCCode (ref programnode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref programnode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode (ref programnode.HMIID, (int)PONOFF_SUBIDS.CODE_ALL);
				programnode.Export=true;
				programnode.Name = "Program";
				// The weekly program is seven days of `TotalBands` records. The day-state byte
				// right after it is exposed as a separate 0..255 node.
				programnode.Len = 4 * TotalBands * 7;
				programnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				programnode.Remark = "";
				programnode.SamplingTime = 10000;
				programnode.Code = plc.Code;
				programnode.Type = Pin.Types.BUFFER | Pin.Types.BYTE;
				programnode.CanonicalType = Pin.Types.BUFFER | Pin.Types.BYTE;
				programnode.Address = SetpointAddress;
				hmignode.AddNode (programnode);
				HMIAnalogNode daystatusnode = new HMIAnalogNode ();
				HMINode.HMIID_SetPLCCode (ref daystatusnode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref daystatusnode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode (ref daystatusnode.HMIID, (int)PONOFF_SUBIDS.CODE_DAY_STATES);
				daystatusnode.Export = true;
				daystatusnode.Name = "DayStatus";
				daystatusnode.Len = 1;
				daystatusnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				daystatusnode.Remark = "";
				daystatusnode.Code = plc.Code;
				daystatusnode.Type = Pin.Types.BYTE;
				daystatusnode.CanonicalType = Pin.Types.BYTE;
				daystatusnode.SamplingTime = 10000;
				daystatusnode.MinValue = 0;
				daystatusnode.MaxValue = 255;
				daystatusnode.Address = SetpointAddress + 4 * TotalBands * 7;
				hmignode.AddNode (daystatusnode);
			}

			// Buffer nodes are only added when their count is non-zero.
			if(TotalFestivities>0) {
				HMIBufferNode festnode = new HMIBufferNode ();
				HMINode.HMIID_SetPLCCode (ref festnode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref festnode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode (ref festnode.HMIID, (int)PONOFF_SUBIDS.CODE_FESTIVITY);
				festnode.Export = true;
				festnode.Name = "Festivities";
				festnode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				festnode.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_FESTIVITY");
				festnode.SamplingTime = 10000;
				festnode.Code = plc.Code;
				festnode.Type = Pin.Types.BUFFER | Pin.Types.BYTE;
				festnode.CanonicalType = Pin.Types.BUFFER | Pin.Types.BYTE;
				// Weekly festivities start 2 bytes after the 7-day table. Daily festivities follow
				// the band records directly, as in `Parse`. For example, with 2 bands the offset
				// is +58 weekly or +8 daily.
				if(!Daily) {
					festnode.Address=SetpointAddress+7*TotalBands*4+2;
				}
				else {
					festnode.Address=SetpointAddress+4*TotalBands;
				}
				festnode.Len = TotalFestivities*2;
				hmignode.AddNode (festnode);
			}
			if(TotalHolidays>0) {
				HMIBufferNode holinode = new HMIBufferNode ();
				HMINode.HMIID_SetPLCCode (ref holinode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref holinode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode (ref holinode.HMIID, (int)PONOFF_SUBIDS.CODE_HOLIDAY);
				holinode.Export = true;
				holinode.Name = "Holidays";
				holinode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
				holinode.Remark = App.Resources.GetString ("STRING_BLOCK_PONOFF_HOLIDAY");
				holinode.SamplingTime = 10000;
				holinode.Code = plc.Code;
				holinode.Type = Pin.Types.BUFFER | Pin.Types.BYTE;
				holinode.CanonicalType = Pin.Types.BUFFER | Pin.Types.BYTE;
				// Holidays come after `TotalFestivities`·2 bytes of festivity dates and are 4
				// bytes each, so 3 holidays span 12 bytes.
				if(Daily) {
					holinode.Address=SetpointAddress+TotalFestivities*2+4*TotalBands;
				}
				else {
					holinode.Address=SetpointAddress+TotalFestivities*2+7*TotalBands*4+2;
				}
				holinode.Len = TotalHolidays*4;
				hmignode.AddNode (holinode);
			}
			hmignode.Remark = Remark;
			if(hmignode.Remark=="") {
				hmignode.SetDisplayString(hmignode.Name,page);
			}
			else {
				hmignode.SetDisplayString(hmignode.Remark,page);
			}
			// Each child's value column is set from its standard display length before
			// `DisplayString` is replaced by the node name. The line width is 40 on a page and 20
			// otherwise.
			foreach(HMINode node in hmignode.Nodes) {
				string display = node.GetStandardDisplayString ();
				node.DisplayString = node.Name;
				if (page) {
					node.StartData1 = 40 - display.Length;
				} else {
					node.StartData1 = 20 - display.Length;

				}
			}
			return hmignode;
		}


		/// <summary>
		/// Serializes a program into `DefaultSetpointBuffer`, zeroing it first. The buffer must
		/// already have the size that `RebuildBuffers` gives for the current counts, and `p`'s
		/// arrays must cover `TotalBands` bands, `TotalFestivities` dates and `TotalHolidays`
		/// intervals.
		/// </summary>
		public static void Parse(POnOffBlockC block, OnOffProgram p)
		{
			int position = 0;
			byte [] buf=block.PrimitiveModule.DefaultSetpointBuffer;
			// This offset is the end of a full 7-day band table; for example, 2 bands give 56. The
			// day-state byte is written here, and in weekly mode festivities are written from
			// here + 2; in daily mode they follow the band records.
			int posfestivita =block.TotalBands*4*7;

			System.Array.Clear(buf, 0, buf.Length);
			if(block.Daily) {
				p.Days=1;
			}
			else {
				buf[posfestivita]=0;
				p.Days=7;
			}
			// Daily mode writes only day 0. Weekly mode writes all seven days, and for each day it
			// sets or clears bit i of the day-state byte. For example, Monday and Tuesday active
			// with the rest inactive give 0x03.
			for(int i=0;i<p.Days;i++) {
				if(p.Days==7) { // Calcolo stato del giorno
					if(p.Active[i])
						buf[posfestivita]|=(byte)(1<<i);
					else
						buf[posfestivita]&=(byte)~(1<<i);
				}
				for(int j=0; j<block.TotalBands; j++) {
					// Record for day i, band j. Minutes come before hours, which is the byte order
					// that the panel and HMI addresses expect.
					int pos=j*4+i*block.TotalBands*4;
					buf[pos]=p.StartTime[i,j].Minutes;
					buf[pos+1]=p.StartTime[i,j].Hours;
					buf[pos+2]=p.StopTime[i,j].Minutes;
					buf[pos+3]=p.StopTime[i,j].Hours;
				}
			}
			if(block.Daily) {
				position=block.TotalBands*4;
			}
			else {
				// Festivity dates (day, month) are written first, and then holiday intervals
				// (start day, start month, stop day, stop month), each advancing `position`.
				position=posfestivita+2;
			}

			for(int i=0;i<block.TotalFestivities;i++) {
				buf[position++]=(byte)p.SpecialDate[i].Day;
				buf[position++]=(byte)p.SpecialDate[i].Month;
			}
			for(int i=0;i<block.TotalHolidays;i++) {
				buf[position++]=(byte)p.StartDate[i].Day;
				buf[position++]=(byte)p.StartDate[i].Month;
				buf[position++]=(byte)p.StopDate[i].Day;
				buf[position++]=(byte)p.StopDate[i].Month;
			}

		}

		/// <summary>
		/// Reads a program back from `DefaultSetpointBuffer` using the same offsets that the
		/// writing overload uses. It returns a new program with `MaxBands` set to `TotalBands`.
		/// </summary>
		public static OnOffProgram Parse(POnOffBlockC block)
		{
			int posfestivita;
			byte h=0 , m=0 , h1=0 , m1=0;
			byte [] buf=block.PrimitiveModule.DefaultSetpointBuffer;
			OnOffProgram ret=OnOffProgram.CreateOnOffProgramC();
			posfestivita = block.TotalBands*4*7;

			if(block.Daily) {
				ret.Days=1;
			}
			else {
				ret.Days=7;
			}
			int index;
			for(int i=0;i<ret.Days;i++) {
				if(ret.Days==7)
					ret.Active[i]=((buf[posfestivita]&(byte)(1<<i))==(byte)(1<<i));
				index=0;
				for(int j=0; j<block.TotalBands; j++) {
					int pos=j*4+i*block.TotalBands*4;
					m=buf[pos];
					h=buf[pos+1];
					m1=buf[pos+2];
					h1=buf[pos+3];
					// `index` counts the bands of the current day and always equals j + 1 at the
					// point where it is used.
					index++;
					ret.StartTime[i,index-1].Hours=h;
					ret.StartTime[i,index-1].Minutes=m;
					ret.StopTime[i,index-1].Hours=h1;
					ret.StopTime[i,index-1].Minutes=m1;
				}	
			}
			// The initial 9 is always overwritten by one of the branches below.
			int position=(9);
			if(block.Daily) {
				position=block.TotalBands*4;
			}
			else {
				position = block.TotalBands*4*7+2;
			}
			for(int i=0;i<block.TotalFestivities;i++) {
				int k = i*2+position;
				ret.SpecialDate[i].Day=buf[k];
				ret.SpecialDate[i].Month=buf[k+1];
			}
			for(int i=0;i<block.TotalHolidays;i++) {
				// Holidays begin after `TotalFestivities` 2-byte dates, which matches the order
				// that the writing overload uses.
				int j = i*4+position+block.TotalFestivities*2;
				ret.StartDate[i].Day=buf[j];
				ret.StartDate[i].Month=buf[j+1];
				ret.StopDate[i].Day=buf[j+2];
				ret.StopDate[i].Month=buf[j+3];
			}
			ret.MaxBands=block.TotalBands;
			return ret;	
		}

		/// <summary>
		/// Subcodes used in node IDs. The per-field time codes reserve gaps for up to 56 band
		/// groups each, so `CODE_F1_MON_HH_START` + 55 = 75 and `CODE_F1_MON_MM_STOP` + 55 = 245,
		/// both below `CODE_Y1`.
		/// </summary>
		public enum PONOFF_SUBIDS
		{
			CODE_Y=1,
			CODE_MONDAY=2,
			CODE_TUESDAY=3,
			CODE_WENESDAY=4,
			CODE_THURSDAY=5,
			CODE_FRIDAY=6,
			CODE_SATURDAY=7,
			CODE_SUNDAY=8,
			CODE_DAY_STATES=9,
			CODE_MONDAY_STATE=10,
			CODE_TUESDAY_STATE=11,
			CODE_WENESDAY_STATE=12,
			CODE_THURSDAY_STATE=13,
			CODE_FRIDAY_STATE=14,
			CODE_SATURDAY_STATE=15,
			CODE_SUNDAY_STATE=16,
			CODE_HOLIDAY=17,
			CODE_FESTIVITY=18,
			CODE_ALL=19,
			CODE_F1_MON_HH_START=20,
			CODE_F1_MON_HH_STOP=78,
			CODE_F1_MON_MM_START=134,
			CODE_F1_MON_MM_STOP=190,
			CODE_Y1=247
		};
		/// <summary>
		/// Sets the defaults: 8 bands, 15 festivities and 7 holidays as limits, and a 16-byte
		/// configuration buffer. Because its bytes are zero, the block starts as weekly, single
		/// output, 1 band, with no festivities or holidays.
		/// </summary>
		public POnOffBlockC ()
			: base()
		{
			MaxBands = 8;
			MaxFestivities = 15;
			MaxHolidays = 7;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
			TimeToRun=500;
			PrimitiveModule.ISC=8;
			Help1 = "intro_ponoff.htm";
			Help2 = "configuration_ponoff.htm";
			Help3 = "setpoints_ponoff.htm";
			BandNames = new string[1];
			BandNames [0] = "F1";
		}

		/// <summary>
		/// Builds a ready-to-use block. Pins are created first because the count and mode setters
		/// show and hide them by name. `MaxBands` is set before the Yn pins are added, so exactly
		/// that many exist.
		/// </summary>
		public static POnOffBlockC CreateForLibrary(int bands, int maxbands, bool daily)
		{
			POnOffBlockC pUC=new POnOffBlockC();
			pUC.Pins=new ArrayList();
			pUC.Pins.Clear();
			pUC.Name="P?";
			pUC.Pins.Add(new Pin("Y",Pin.Types.BIT,true,1,3,RalroVio.Controls.Pin.PinType.NORMAL));
			pUC.GetPin("Y").Hide=true;
			pUC.MaxBands = maxbands;
			for (int i = 0; i < pUC.MaxBands; i++) {
				pUC.Pins.Add (new Pin ("Y" + (i + 1), Pin.Types.BIT, true, 1 + i, 3, Pin.PinType.NORMAL));
			}
			// `TotalBands` is set before the modes and counts, and each setter rebuilds the
			// buffers. The `Daily` assignment leaves the setpoint buffer at the size that `Parse`
			// writes into. A value of `bands` above `maxbands` is ignored and the band count stays
			// 1.
			pUC.TotalBands = bands;
			pUC.MultiBOutput = false;
			pUC.Daily	= daily;
			pUC.TotalHolidays = 0;
			pUC.TotalFestivities=0;
			OnOffProgram p = new OnOffProgram ();
			// The default program gives every scheduled day one band from 00:00 to 23:59 and marks
			// each of those days active.
			for(int i=0; i<((pUC.Daily==true)?1:7); i++) {
				p.StartTime[i,0].Hours=0;
				p.StartTime[i,0].Minutes=0;
				p.StopTime[i,0].Hours=23;
				p.StopTime[i,0].Minutes=59;
				p.Active[i]=true;
			}
			POnOffBlockC.Parse (pUC, p);
			pUC.Reshape ();
			return pUC;
		}

		/// <summary>
		/// Copies each output pin's absolute address and bit into the configuration slots. In
		/// multi-output mode there is one 3-byte slot per band, and because `NegateY` is a single
		/// bit, the last band's pin decides it.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			QuantumTime=0;
			if (MultiBOutput) {
				for (int i = 1; i <= TotalBands; i++) {
					Pin out_pin = GetPin ("Y" + i);
					SetAddressY(i-1, out_pin.AbsoluteAddress);
					SetMaskY(i-1, out_pin.Bit);
					NegateY=(out_pin.Shape == Pin.PinType.NEGATED);
				}
			} else {
				Pin out_pin = GetPin ("Y");
				AddressY=out_pin.AbsoluteAddress;
				MaskY=out_pin.Bit;
				NegateY=(out_pin.Shape == Pin.PinType.NEGATED);
			}
		}
		#region Classi di appoggio

		/// <summary>
		/// Holds a schedule of up to 7 days by 8 bands. It also holds special dates and holiday
		/// intervals, which `Parse` copies to and from the setpoint buffer.
		/// </summary>
		public class OnOffProgram
		{
			public TimeHHMM[,] StartTime;
			public TimeHHMM[,] StopTime;
			public Date[] SpecialDate;
			public Date[] StartDate;
			public Date[] StopDate;
			public bool[] Active;

			public int MaxBands;
			public int Days;
			public OnOffProgram()
			{
				// Arrays sized for the full weekly table. The 24 special dates match the 12
				// two-date festivity groups in the HMI, and the 5 intervals match its 5 holiday
				// groups.
				StartTime=new TimeHHMM[7,8];
				StopTime=new TimeHHMM[7,8];
				SpecialDate=new Date[24];
				StartDate=new Date[5];
				StopDate=new Date[5];
				Active = new bool[7];
			}

			/// <summary>
			/// The object initializer replaces the arrays that the constructor created. The date
			/// arrays get `CONFIG_BUFFER` (16) entries each, which covers the 15 festivities and 7
			/// holidays that the counts can express.
			/// </summary>
			public	static OnOffProgram CreateOnOffProgramC()
			{
				return new OnOffProgram()
				{
					StartTime=new TimeHHMM[7,8],
					StopTime=new TimeHHMM[7,8],
					SpecialDate=new Date[CONFIG_BUFFER],
					StartDate=new Date[CONFIG_BUFFER],
					StopDate=new Date[CONFIG_BUFFER],
					Active = new bool[7]
				};
			}
		}

		/// <summary>
		/// Hour and minute as raw bytes. `Parse` stores them minutes first, and the HMI limits them
		/// to 0..23 and 0..59.
		/// </summary>
		public struct TimeHHMM
		{
			public byte Hours;
			public byte Minutes;
		}
		#endregion
	}
}
