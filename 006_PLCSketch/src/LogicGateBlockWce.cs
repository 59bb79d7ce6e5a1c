/*
 * Builds the configuration buffer for bit logic blocks that extend CodeBlockWce, reusing its bytes
 * 0 to 19 and adding gate fields from byte 20. LogicGateBlockWce handles AND, OR and XOR gates of
 * one to eight inputs in a 72-byte buffer. Byte 20 packs the input count, gate type and
 * negated-output flag; byte 21 holds the output mode and byte 22 a negated-input bitmap; output Y
 * is at 24 to 28 and inputs X1 to X8 start at 32. NotBitBlockWce and MoveBitBlockWce shrink the
 * buffer to 36 bytes and override SetAddressX and SetMaskX to move the single input to bytes 29 to
 * 33. Each CreateForLibrary adds pins before setting the properties that look them up.
 */
using System;

namespace PLCSketch {
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class LogicGateBlockWce: CodeBlockWce {
		
		const int CONFIG_BUFFER = 72;
		
		/// <summary>
		/// Each input takes four bytes from offset 32, e.g. index 2 writes bytes 40 to 43 and index
		/// 7 writes 60 to 63, the last slot before the masks at 64.
		/// </summary>
		public virtual void SetAddressX(int index, int value) {
			//depende de los inputs
			int ind = 32 + (index * 4);
			byte[] calc;
			calc = BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
			PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
			PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
		}

		/// <summary>
		/// One mask byte per input from offset 64, holding 1 shifted by the bit number, so index 7
		/// with bit 5 writes 0x20 at byte 71.
		/// </summary>
		public virtual void SetMaskX(int index, int value) {//depende de los inputs
			PrimitiveModule.ConfigurationBuffer[64 + index] = (byte)(1 << value);
		}

		/// <summary>
		/// Output address at bytes 24 to 27, right after CodeBlockWce's last field, with its mask
		/// at 28.
		/// </summary>
		public int AddressY {
			set {
				int ind = 24;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
				PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
				PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
			}
		}

		public byte MaskY {
			set {
				PrimitiveModule.ConfigurationBuffer[28] = (byte)(1 << value);
			}
		}

		/// <summary>
		/// The gate type lives in bits 4 to 6 of byte 20: 0x00 is AND, 0x10 OR and 0x20 XOR, and
		/// any other pattern reads as AND. The setter clears only those bits with 0x8F, keeping the
		/// input count and the negated-output bit, e.g. 0x81 becomes 0x91 for OR. It also switches
		/// the drawn image.
		/// </summary>
		public virtual GateTypes GateType {
			get {
				if ((PrimitiveModule.ConfigurationBuffer[20] & 0x70) == 0) return GateTypes.AND;
				if ((PrimitiveModule.ConfigurationBuffer[20] & 0x70) == 0x10) return GateTypes.OR;
				if ((PrimitiveModule.ConfigurationBuffer[20] & 0x70) == 0x20) return GateTypes.XOR;
				return GateTypes.AND;
			}
			set {
				switch (value) {
					case GateTypes.AND: PrimitiveModule.ConfigurationBuffer[20] = (byte)((PrimitiveModule.ConfigurationBuffer[20] & 0x8F) | 0x00); ImageResource = "IMG_AND";  break;
					case GateTypes.OR: PrimitiveModule.ConfigurationBuffer[20] = (byte)((PrimitiveModule.ConfigurationBuffer[20] & 0x8F) | 0x10); ImageResource = "IMG_OR"; break;
					case GateTypes.XOR: PrimitiveModule.ConfigurationBuffer[20] = (byte)((PrimitiveModule.ConfigurationBuffer[20] & 0x8F) | 0x20); ImageResource = "IMG_XOR"; break;
				}
			}
		}

		/// <summary>
		/// The low nibble of byte 20 holds the count minus one, so a zeroed buffer reads as one
		/// input and a count of 8 is stored as 7. Values outside 1 to 8 are ignored and leave the
		/// buffer unchanged.
		/// </summary>
		public int NInputs {
			get {
				return (PrimitiveModule.ConfigurationBuffer[20] & 0x0F) + 1;
			}
			set {
				if (value >= 1 && value <= 8) {
					PrimitiveModule.ConfigurationBuffer[20] &= 0xF0;
					PrimitiveModule.ConfigurationBuffer[20] |= (byte)((byte)(value - 1) & 0x0F);
					// NOT and MOVE blocks have only pins X and Y, so the X1 to X8 lookups and
					// shape changes are skipped for them.
					if (!(this is MoveBitBlockWce || this is NotBitBlockWce)) {
						// Hides every input beyond the count, reading NInputs back after the write
						// above, e.g. with 3 inputs X4 to X8 are hidden.
						for (int i = 0; i < 8; i++) {
							GetPin($"X{i + 1}").Hide = (i + 1 > NInputs);
						}
						// A count of 1 leaves the current shape as it is.
						if (NInputs == 2) BlockShape = RalroVio.Controls.Drawable.BlockShapes.DoubleInputGate;
						if (NInputs == 3) BlockShape = RalroVio.Controls.Drawable.BlockShapes.Gate;
						if (NInputs == 4) BlockShape = RalroVio.Controls.Drawable.BlockShapes.TripleInputGate;
						if (NInputs == 5) BlockShape = RalroVio.Controls.Drawable.BlockShapes.QuadrupleInputGate;
						if (NInputs == 6) BlockShape = RalroVio.Controls.Drawable.BlockShapes.QuintupleInputGate;
						if (NInputs == 7) BlockShape = RalroVio.Controls.Drawable.BlockShapes.Gate7;
						if (NInputs == 8) BlockShape = RalroVio.Controls.Drawable.BlockShapes.VigInputGate;
					}
					
				}
			}
		}
		
		/// <summary>
		/// Output mode sits in the low two bits of byte 21. The setter keeps the upper six bits and
		/// ORs in the enum value 0 to 3, matching the order of OutputTypes.
		/// </summary>
		public OutputTypes OutputType {
			get {
				if ((PrimitiveModule.ConfigurationBuffer[21] & 0x03) == 0) return OutputTypes.NORMAL;
				if ((PrimitiveModule.ConfigurationBuffer[21] & 0x03) == 1) return OutputTypes.ONLYSET;
				if ((PrimitiveModule.ConfigurationBuffer[21] & 0x03) == 2) return OutputTypes.ONLYRESET;
				if ((PrimitiveModule.ConfigurationBuffer[21] & 0x03) == 3) return OutputTypes.ONLYCHANGE;
				return OutputTypes.NORMAL;
			}
			set {
				PrimitiveModule.ConfigurationBuffer[21] = (byte)((PrimitiveModule.ConfigurationBuffer[21] & 0xFC) | (int)value);
			}
		}


		/// <summary>
		/// The 72-byte buffer is allocated before the property writes, since each of them indexes
		/// into it. GateType is virtual, so in a NOT or MOVE block this call runs that class's
		/// override.
		/// </summary>
		public LogicGateBlockWce():base() {
			PrimitiveModule.ISC = 7;

			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			
			//inicializo la mascara y la direccion
			Mask = 0;



			MaskAddress = 0;
			
			//la cantidad de ciclos para ejecutar el cálculo
			Cycles = 0;
			OutputType = OutputTypes.NORMAL;
			GateType = GateTypes.AND;
			//tiempo de duración. A cero es hasta que termine
			QuantumTime = 0;
			TimeToRun = 100;
			
			//Página donde esta el comando STF
			StackSegment = 0;
			
			//la ayuda
			Help1 = "intro_logicoperators.htm";
			Help2 = "configuration_logicoperator.htm";
			Help3 = "";
		}
		
		#region código que no hace falta revisar
		/// <summary>
		/// Rebuilds the gate fields from the pins. Bytes 22 and 23 and the negated-output bit are
		/// cleared first, so flags from an earlier fill do not remain. Only the first NInputs
		/// inputs are written, and each negated input sets its bit in byte 22, e.g. negated X1 and
		/// X3 give 0x05.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer() {
			PrimitiveModule.ConfigurationBuffer[22] = 0;
			PrimitiveModule.ConfigurationBuffer[23] = 0;
			//la salida no está negada
			PrimitiveModule.ConfigurationBuffer[20] &= 0x7F;
			
			RalroVio.Controls.Pin pin;
			int mask = 1;
			for (int i = 0; i < this.NInputs; i++) {
				pin = GetPin($"X{i + 1}");
				SetAddressX(i, pin.AbsoluteAddress);
				SetMaskX(i, pin.Bit);
				if (pin.Shape == RalroVio.Controls.Pin.PinType.Negated) PrimitiveModule.ConfigurationBuffer[22] |= (byte)mask;
				mask <<= 1;
			}
			
			pin = GetPin("Y");
			AddressY = pin.AbsoluteAddress;
			MaskY = pin.Bit;
			//si es una y negada puedo indicarlo
			if (pin.Shape == RalroVio.Controls.Pin.PinType.Negated) PrimitiveModule.ConfigurationBuffer[20] |= 0x80;
		}

		/// <summary>
		/// All eight input pins are added before NInputs is set to 2, which hides X3 to X8. A
		/// negated Y is recorded on the pin and reaches byte 20 only when
		/// AnalyzePinAndFillCfgBuffer runs.
		/// </summary>
		public static LogicGateBlockWce CreateForLibrary(GateTypes gatetype, bool ynegate) {
			LogicGateBlockWce gate = new LogicGateBlockWce();
			gate.Pins = new System.Collections.ArrayList();
			gate.Pins.Clear();
			gate.Pins.Add(new RalroVio.Controls.Pin("X1", RalroVio.Controls.Pin.Types.Boolean, false, 0, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X2", RalroVio.Controls.Pin.Types.Boolean, false, 1, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X3", RalroVio.Controls.Pin.Types.Boolean, false, 2, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X4", RalroVio.Controls.Pin.Types.Boolean, false, 3, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X5", RalroVio.Controls.Pin.Types.Boolean, false, 4, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X6", RalroVio.Controls.Pin.Types.Boolean, false, 5, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X7", RalroVio.Controls.Pin.Types.Boolean, false, 6, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("X8", RalroVio.Controls.Pin.Types.Boolean, false, 7, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("Y", RalroVio.Controls.Pin.Types.Boolean, true, 1, 2, RalroVio.Controls.Pin.PinType.Default));
			if (ynegate) gate.GetPin("Y").Shape = RalroVio.Controls.Pin.PinType.Negated;
			gate.BlockShape = RalroVio.Controls.Drawable.BlockShapes.DoubleInputGate;
			gate.NInputs = 2;
			gate.Name = "Gate?";
			gate.GateType = gatetype;
			gate.OutputType = OutputTypes.NORMAL;
			return gate;
		}
#endregion
		
		public enum GateTypes { AND, OR, XOR }
		public enum OutputTypes { NORMAL, ONLYSET, ONLYRESET, ONLYCHANGE }
		
		
	}

	/// <summary>
	/// Single-input inverter that reuses the gate layout in a 36-byte buffer.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class NotBitBlockWce: LogicGateBlockWce {

		const int CONFIG_BUFFER = 36;
		
		/// <summary>
		/// The base constructor runs first with its 72-byte buffer and ISC 7, and this one replaces
		/// both. The fresh zeroed buffer reads as one input, while the IMG_NOT image set by the
		/// base constructor's GateType call stays.
		/// </summary>
		public NotBitBlockWce():base() {
			//señalo que este bloque es de tipo ocho
			PrimitiveModule.ISC = 8;

			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			
			//inicializo la mascara y la direccion
			Mask = 0;
			MaskAddress = 0;
			//la cantidad de ciclos para ejecutar el cálculo
			Cycles = 0;
			//tiempo de duración. A cero es hasta que termine
			QuantumTime = 0;
			
			//Página donde esta el comando STF
			StackSegment = 0;
		}
		
		/// <summary>
		/// Always reads as AND; the setter only clears the gate type bits and sets the NOT image.
		/// </summary>
		public override GateTypes GateType {
			get {
				return GateTypes.AND;
			}
			set {
				PrimitiveModule.ConfigurationBuffer[20] = (byte)((PrimitiveModule.ConfigurationBuffer[20] & 0x8F) | 0x00);
				ImageResource = "IMG_NOT";
			}
		}
		
		/// <summary>
		/// Works like the gate version but for the single pin X, whose address and mask go to bytes
		/// 29 to 33 through the overrides below. CreateForLibrary makes Y negated, so a block built
		/// there gets the 0x80 bit of byte 20 here.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer() {
			PrimitiveModule.ConfigurationBuffer[22] = 0;
			PrimitiveModule.ConfigurationBuffer[23] = 0;
			//la salida no está negada
			PrimitiveModule.ConfigurationBuffer[20] &= 0x7F;
			
			RalroVio.Controls.Pin pin;
			pin = GetPin("X");
			SetAddressX(0, pin.AbsoluteAddress);
			SetMaskX(0, pin.Bit);
			pin = GetPin("Y");
			AddressY = pin.AbsoluteAddress;
			MaskY = pin.Bit;
			//si es una y negada puedo indicarlo
			if (pin.Shape == RalroVio.Controls.Pin.PinType.Negated) PrimitiveModule.ConfigurationBuffer[20] |= 0x80;
		}
		
		/// <summary>
		/// Ignores index: the only input always goes to bytes 29 to 32, between the Y mask at 28
		/// and the X mask at 33.
		/// </summary>
		public override void SetAddressX(int index, int value) {
			int ind = 29;
			byte[] calc;
			calc = BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
			PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
			PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
		}

		public override void SetMaskX(int index, int value) {
			PrimitiveModule.ConfigurationBuffer[33] = (byte)(1 << value);
		}

		/// <summary>
		/// NInputs is not set, because the zeroed byte 20 already reads as one input.
		/// </summary>
		public static NotBitBlockWce CreateForLibrary() {
			NotBitBlockWce gate = new NotBitBlockWce();
			gate.Pins = new System.Collections.ArrayList();
			gate.Pins.Clear();
			gate.Pins.Add(new RalroVio.Controls.Pin("X", RalroVio.Controls.Pin.Types.Boolean, false, 1, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("Y", RalroVio.Controls.Pin.Types.Boolean, true, 1, 2, RalroVio.Controls.Pin.PinType.Negated));
			gate.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Gate;
			gate.Name = "Not?";
			gate.GateType = GateTypes.AND;
			return gate;
		}
	}

	/// <summary>
	/// Copies a single input bit to the output, using the same 36-byte layout as NotBitBlockWce.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MoveBitBlockWce: LogicGateBlockWce {

		const int CONFIG_BUFFER = 36;
		
		public override GateTypes GateType {
			get {
				return GateTypes.AND;
			}
			set {
				PrimitiveModule.ConfigurationBuffer[20] = (byte)((PrimitiveModule.ConfigurationBuffer[20] & 0x8F) | 0x00);
				ImageResource = "IMG_MOVE";
			}
		}

		public override void SetAddressX(int index, int value) {
			int ind = 29;
			byte[] calc;
			calc = BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
			PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			PrimitiveModule.ConfigurationBuffer[ind + 2] = calc[2];
			PrimitiveModule.ConfigurationBuffer[ind + 3] = calc[3];
		}

		public override void SetMaskX(int index, int value) {
			PrimitiveModule.ConfigurationBuffer[33] = (byte)(1 << value);
		}

		/// <summary>
		/// As with NotBitBlockWce, the base constructor's GateType call has already run this
		/// class's override and set IMG_MOVE before the buffer is replaced.
		/// </summary>
		public MoveBitBlockWce():base() {
			//señalo que este bloque es de tipo ocho
			PrimitiveModule.ISC = 8;

			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			
			//inicializo la mascara y la direccion
			Mask = 0;
			MaskAddress = 0;
			//la cantidad de ciclos para ejecutar el cálculo
			Cycles = 0;
			//tiempo de duración. A cero es hasta que termine
			QuantumTime = 0;
			
			//Página donde esta el comando STF
			StackSegment = 0;
			
			//la ayuda
			Help1 = "intro_move.htm";
			Help2 = "configuration_move.htm";
			Help3 = "";
		}
		
		/// <summary>
		/// Unlike NotBitBlockWce, it never sets the negated-output bit, so bit 7 of byte 20 stays
		/// cleared whatever Y's shape.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer() {
			PrimitiveModule.ConfigurationBuffer[22] = 0;
			PrimitiveModule.ConfigurationBuffer[23] = 0;
			//la salida no está negada
			PrimitiveModule.ConfigurationBuffer[20] &= 0x7F;
			
			RalroVio.Controls.Pin pin;
			pin = GetPin("X");
			SetAddressX(0, pin.AbsoluteAddress);
			SetMaskX(0, pin.Bit);
			pin = GetPin("Y");
			AddressY = pin.AbsoluteAddress;
			MaskY = pin.Bit;
		}

		/// <summary>
		/// Setting NInputs to 1 stores 0 in the low nibble of byte 20. The pin loop is skipped for
		/// this type, so no X1 to X8 lookups happen for a block that has only X and Y.
		/// </summary>
		public static MoveBitBlockWce CreateForLibrary() {
			MoveBitBlockWce gate = new MoveBitBlockWce();
			gate.Pins = new System.Collections.ArrayList();
			gate.Pins.Clear();
			gate.Pins.Add(new RalroVio.Controls.Pin("X", RalroVio.Controls.Pin.Types.Boolean, false, 1, 0, RalroVio.Controls.Pin.PinType.Default));
			gate.Pins.Add(new RalroVio.Controls.Pin("Y", RalroVio.Controls.Pin.Types.Boolean, true, 1, 2, RalroVio.Controls.Pin.PinType.Default));
			gate.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Gate;
			gate.Name = "Move?";
			gate.NInputs = 1;
			gate.ImageResource = "IMG_MOVE";
			return gate;
		}
	}
}
