/*
 * Configures a 16-bit counter block whose 25-byte configuration buffer holds a flag byte at offset
 * 8. After the flag byte come two-byte pin addresses, each followed where needed by a one-byte bit
 * mask. CreateForLibrary builds the pin set and then chooses the counter type, which hides or
 * shows the UP and DW pins and sets the down flag. AnalyzePinAndFillCfgBuffer copies each pin's
 * address and bit into the buffer and uses the dummy-true address for hidden inputs. In the same
 * slot it stores either the PR pin's address or the internal setpoint.
 */
using System;

namespace PLCSketch {
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class Counter16BlockSA: CodeBlock {

		const int CONFIG_BUFFER = 25;
		
		/// <summary>
		/// Used in place of an address when the PR pin is hidden: AnalyzePinAndFillCfgBuffer writes
		/// its value into bytes 9 and 10, so on a little-endian machine 500 is stored as 0xF4,
		/// 0x01.
		/// </summary>
		[LorleLor.Serialization.BinSerializable(300)]
		public ushort Setpoint;//valor predeterminado del contador

		/// <summary>
		/// Bit 0x08 of byte 8. Clearing uses 0xF7, so the down flag 0x04 and the other bits stay as
		/// they are.
		/// </summary>
		public bool SPinternal {
			get {
				return (PrimitiveModule.ConfigurationBuffer[8] & 0x08) != 0;
			}
			set {
				if (value) PrimitiveModule.ConfigurationBuffer[8] |= 0x08;
				else PrimitiveModule.ConfigurationBuffer[8] &= 0xF7;
			}
		}
		
		/// <summary>
		/// The getter depends on both the buffer and the pins: a set down flag gives DOWN;
		/// otherwise a hidden DW pin means UP and a visible one means UPDOWN. The setter therefore
		/// needs the UP and DW pins to exist. It sets pins, flag and image together, so the getter
		/// reads back what was set.
		/// </summary>
		public CounterTypes CounterType {
			get {
				if ((PrimitiveModule.ConfigurationBuffer[8] & 0x04) != 0) {
					return CounterTypes.DOWN;
				} else {
					if (GetPin("DW").Hide) { //DN
						return CounterTypes.UP;
					} else {
						return CounterTypes.UPDOWN;
					}
				}
			}
			set {
				if (value == CounterTypes.DOWN) {
					GetPin("UP").Hide = true;
					GetPin("DW").Hide = false; //DN
					PrimitiveModule.ConfigurationBuffer[8] |= 0x04;
					ImageResource = "IMG_COUNTER_DOWN";
				} else {
					if (value == CounterTypes.UP) {
						ImageResource = "IMG_COUNTER_UP";
						GetPin("DW").Hide = true; //DN
					} else {
						ImageResource = "IMG_COUNTER_UPDOWN";
						GetPin("DW").Hide = false; //DN
					}
					GetPin("UP").Hide = false;
					PrimitiveModule.ConfigurationBuffer[8] &= 0xFB;
				}
			}
		}

		/// <summary>
		/// Only the low two bytes of the address are stored, at 17 and 18; higher bytes are
		/// dropped.
		/// </summary>
		public int AddressDOWN {
			set {
				int ind = 17;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			}
		}

		/// <summary>
		/// Stores a one-hot mask built from a bit number, e.g. bit 3 becomes 0x08; a bit number
		/// from 8 to 31 yields 0 after the cast to byte.
		/// </summary>
		public byte MaskDOWN {
			set {
				PrimitiveModule.ConfigurationBuffer[19] = (byte)(1 << value);
			}
		}

		public int AddressUP {
			set {
				int ind = 14;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			}
		}

		public byte MaskUP {
			set {
				PrimitiveModule.ConfigurationBuffer[16] = (byte)(1 << value);
			}
		}

		public int AddressSP {
			set {
				int ind = 9;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			}
		}

		/// <summary>
		/// Reset address at bytes 11 and 12, with its mask at 13.
		/// </summary>
		public int AddressReset {
			set {
				int	ind = 11;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			}
		}

		public byte MaskReset {
			set {
				PrimitiveModule.ConfigurationBuffer[13] = (byte)(1 << value);
			}
		}

		public int AddressS {
			set {
				int ind = 20;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			}
		}

		public byte MaskS {
			set {
				PrimitiveModule.ConfigurationBuffer[22] = (byte)(1 << value);
			}
		}

		/// <summary>
		/// OUT gets an address only, with no mask byte after it; its bytes 23 and 24 end the
		/// 25-byte buffer.
		/// </summary>
		public int AddressOut {
			set {
				int ind = 23;
				byte[] calc;
				calc = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[ind] = calc[0];
				PrimitiveModule.ConfigurationBuffer[ind + 1] = calc[1];
			}
		}
		
		/// <summary>
		/// Allocates the buffer first, so the property writes that follow land in the 25-byte
		/// array.
		/// </summary>
		public Counter16BlockSA():base() {
			//nuevo buffer configuracion
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

			PrimitiveModule.ISC = 11;
			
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
			Help1 = "intro_counters.htm";
			Help2 = "configuration_counters.htm";
			Help3 = "";
		}
		
		/// <summary>
		/// Pins must be added before CounterType is set, because its setter looks them up by name.
		/// The UP and DW inputs react to rising edges, and RESET is drawn negated.
		/// </summary>
		public static Counter16BlockSA CreateForLibrary(CounterTypes type) {
			Counter16BlockSA csa = new Counter16BlockSA();
			csa.Pins = new System.Collections.ArrayList();
			csa.Pins.Clear();
			csa.Pins.Add(new RalroVio.Controls.Pin("UP", RalroVio.Controls.Pin.Types.Boolean, false, 0, 0, RalroVio.Controls.Pin.PinType.RisingEdge));
			csa.Pins.Add(new RalroVio.Controls.Pin("DW", RalroVio.Controls.Pin.Types.Boolean, false, 1, 0, RalroVio.Controls.Pin.PinType.RisingEdge));
			csa.Pins.Add(new RalroVio.Controls.Pin("RESET", RalroVio.Controls.Pin.Types.Boolean, false, 4, 0, RalroVio.Controls.Pin.PinType.Negated));
			csa.Pins.Add(new RalroVio.Controls.Pin("PR", RalroVio.Controls.Pin.Types.WordImm, false, 3, 0, RalroVio.Controls.Pin.PinType.Default));
			csa.Pins.Add(new RalroVio.Controls.Pin("S", RalroVio.Controls.Pin.Types.Boolean, true, 4, 4, RalroVio.Controls.Pin.PinType.Default));
			csa.Pins.Add(new RalroVio.Controls.Pin("OUT", RalroVio.Controls.Pin.Types.WordImm, true, 1, 4, RalroVio.Controls.Pin.PinType.Default));
			csa.CounterType = type;
			csa.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Counter;
			csa.Name = "Counter?";
			return csa;
		}
		
		/// <summary>
		/// Hidden UP, DW and RESET inputs are given the dummy-true address and bit instead of a pin
		/// address. A hidden PR pin turns on the internal-setpoint flag and puts Setpoint in the
		/// address slot; a visible PR pin puts its own address there.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer() {
			RalroVio.Controls.Pin pin = GetPin("UP");
			if (!pin.Hide) {
				AddressUP = pin.AbsoluteAddress;
				MaskUP = pin.Bit;
			} else {
				AddressUP = DummyTrueAddress;
				MaskUP = DummyTrueBit;
			}

			pin = GetPin("DW");
			if (!pin.Hide) {
				AddressDOWN = pin.AbsoluteAddress;
				MaskDOWN = pin.Bit;
			} else {
				AddressDOWN = DummyTrueAddress;
				MaskDOWN = DummyTrueBit;
			}
			pin = GetPin("OUT");
			AddressOut = pin.AbsoluteAddress;
			pin = GetPin("S");
			AddressS = pin.AbsoluteAddress;
			MaskS = pin.Bit;
			
			// Writes UP again with the pin address only when the pin is shown, keeping the
			// dummy-true values written above for a hidden pin.
			pin = GetPin("UP");
			if (!pin.Hide) {
				AddressUP = pin.AbsoluteAddress;
				MaskUP = pin.Bit;
			}

			pin = GetPin("PR");
			SPinternal = pin.Hide;
			if (SPinternal)
				AddressSP = Setpoint;
			else
				AddressSP = pin.AbsoluteAddress;
			
			pin = GetPin("RESET");
			if (!pin.Hide) {
				AddressReset = pin.AbsoluteAddress;
				MaskReset = pin.Bit;
			} else {
				AddressReset = DummyTrueAddress;
				MaskReset = DummyTrueBit;
			}
		}
		
		public enum CounterTypes { UPDOWN, DOWN, UP }

	}
}
