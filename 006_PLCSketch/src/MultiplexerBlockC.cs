/*
 * Models a PLC multiplexer/demultiplexer block whose settings all live in
 * PrimitiveModule.ConfigurationBuffer: byte 0 holds flag bits, a width code and the input count,
 * and every later 3-byte slot holds a pin's two address bytes plus a one-hot bit mask. The Type
 * setter retypes the data and selector pins and writes the width code. AnalyzePinAndFillCfgBuffer
 * copies each visible pin's address and bit into its slot. MultiplexBlockC adds an Inputs count
 * that hides unused pins and resizes the buffer, returns only the used prefix of the buffer, and
 * builds a preconfigured eight-input library instance. Pins must exist before the Type,
 * DecoderByte and Inputs setters run, since they look pins up by name.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch {
  /// <summary>
  /// Multiplexer.
  /// </summary>
  [FileVersion("CFG_V01")]
  public class MultiplexerBlockC : CodeBlockc {
    /// <summary>
    /// Chosen variant; it is serialized with tag 300 and read back through Type. Assigning this
    /// field directly skips the pin retyping that the Type setter performs.
    /// </summary>
    [BinSerializable(300)]
    public Types ExtendedType;

    /// <summary>
    /// Bit 6 (0x40) of byte 0; the setter clears it with 0xBF and then ORs it back only when true,
    /// leaving the other bits of byte 0 untouched.
    /// </summary>
    public bool Multiplex {
      get {
        return (this.PrimitiveModule.ConfigurationBuffer[0] & 0x40) != 0;
      }
      set {
        this.PrimitiveModule.ConfigurationBuffer[0] &= 0xBF;
        this.PrimitiveModule.ConfigurationBuffer[0] |= value ? (byte)0x40 : (byte)0x00;
      }
    }
    /// <summary>
    /// Bit 3 (0x08) of byte 0, set for the byte-selector variants. Setting it also reshapes the
    /// selector pins, so S0, S1 and S2 must already exist.
    /// </summary>
    public bool DecoderByte {
      get {
        return (this.PrimitiveModule.ConfigurationBuffer[0] & 0x8) != 0;
      }
      set {
        this.PrimitiveModule.ConfigurationBuffer[0] &= 0xF7;
        this.PrimitiveModule.ConfigurationBuffer[0] |= value ? (byte)0x8 : (byte)0x00;
        // With a byte selector, S0 carries the whole selector value and S1/S2 are hidden. Clearing
        // the flag only retypes S0 to Bool and leaves S1/S2 hidden; the Inputs setter decides when
        // they are shown again.
        if (value) {
          GetPin("S0").Type = Pin.Types.Byte;
          GetPin("S1").Hide = true;
          GetPin("S2").Hide = true;
        }
        else {
          GetPin("S0").Type = Pin.Types.Bool;
        }
      }
    }

    /// <summary>
    /// Bit 7 (0x80) of byte 0. The Inputs setter reads it to choose which selector pins to show for
    /// a given input count.
    /// </summary>
    public bool PosDecoder {
      get {
        return (this.PrimitiveModule.ConfigurationBuffer[0] & 0x80) != 0;
      }
      set {
        this.PrimitiveModule.ConfigurationBuffer[0] &= 0x7F;
        this.PrimitiveModule.ConfigurationBuffer[0] |= value ? (byte)0x80 : (byte)0x00;
      }
    }

    /// <summary>
    /// Selector slot 1 occupies bytes 1–3, slot 2 bytes 4–6 and slot 3 bytes 7–9. Each slot is two
    /// address bytes followed by a mask byte. The address setters are write-only.
    /// </summary>
    public int AddressSEL1 {
      set {
        byte[] buffer;
        int index = 1;
        // Only the first two of the four BitConverter bytes are stored, which are the low 16 bits
        // on a little-endian machine. For example, address 0x01234 stores 0x34 then 0x12, and
        // anything above 0xFFFF loses its upper bits.
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    /// <summary>
    /// The setter takes a bit number and stores a one-hot mask, so bit 5 stores 0x20. Bit numbers
    /// 8–31 shift past the byte and store 0. The getter returns the stored mask, not the bit
    /// number.
    /// </summary>
    public byte MaskSEL1 {
      get {
        return this.PrimitiveModule.ConfigurationBuffer[3];
      }
      set {
        this.PrimitiveModule.ConfigurationBuffer[3] = (byte)(1 << value);
      }
    }
    /// <summary>
    /// Raw access to the same byte 3 that MaskSEL1 uses. It stores the value unchanged, so it can
    /// hold a multi-bit mask.
    /// </summary>
    public byte MaskSELMaskBits {
      get {
        return this.PrimitiveModule.ConfigurationBuffer[3];
      }
      set {
        this.PrimitiveModule.ConfigurationBuffer[3] = value;
      }
    }
    /// <summary>
    /// Same encoding as AddressSEL1, written to bytes 4–5.
    /// </summary>
    public int AddressSEL2 {
      set {
        byte[] buffer;
        int index = 4;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskSEL2 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[6] = (byte)(1 << value);
      }
    }
    public int AddressSEL3 {
      set {
        byte[] buffer;
        int index = 7;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskSEL3 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(1 << value);
      }
    }

    /// <summary>
    /// Slot for the single side of the block (Y for a multiplexer, X for a demultiplexer): address
    /// in bytes 10–11, mask in byte 12.
    /// </summary>
    public int AddressXY {
      set {
        byte[] buffer;
        int index = 10;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY {
      set {
        this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(1 << value);
      }
    }

    /// <summary>
    /// Slots for the eight-wide side follow at 13 + 3·(k−1): X1/Y1 at 13–15, X2/Y2 at 16–18, and so
    /// on up to slot 8 at 34–36.
    /// </summary>
    public int AddressXY1 {
      set {
        byte[] buffer;
        int index = 13;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY1 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[15] = (byte)(1 << value);
      }
    }

    public int AddressXY2 {
      set {
        byte[] buffer;
        int index = 16;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY2 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[18] = (byte)(1 << value);
      }
    }

    public int AddressXY3 {
      set {
        byte[] buffer;
        int index = 19;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY3 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[21] = (byte)(1 << value);
      }
    }

    public int AddressXY4 {
      set {
        byte[] buffer;
        int index = 22;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY4 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[24] = (byte)(1 << value);
      }
    }

    public int AddressXY5 {
      set {
        byte[] buffer;
        int index = 25;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY5 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[27] = (byte)(1 << value);
      }
    }

    public int AddressXY6 {
      set {
        byte[] buffer;
        int index = 28;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY6 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[30] = (byte)(1 << value);
      }
    }

    public int AddressXY7 {
      set {
        byte[] buffer;
        int index = 31;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    public byte MaskXY7 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[33] = (byte)(1 << value);
      }
    }

    public int AddressXY8 {
      set {
        byte[] buffer;
        int index = 34;
        buffer = BitConverter.GetBytes(value);
        this.PrimitiveModule.ConfigurationBuffer[index] = buffer[0];
        this.PrimitiveModule.ConfigurationBuffer[index + 1] = buffer[1];
      }
    }
    /// <summary>
    /// Mask byte for slot 8 is byte 36.
    /// </summary>
    public byte MaskXY8 {
      set {
        this.PrimitiveModule.ConfigurationBuffer[36] = (byte)(1 << value);
      }
    }
    /// <summary>
    /// Initial buffer length used by the constructor. The MultiplexBlockC Inputs setter later
    /// replaces the buffer with one sized 13 + 3·count.
    /// </summary>
    protected int CONFIG_BUFFER = 36;
    /// <summary>
    /// Allocates the configuration buffer and zeroes the timing fields. Byte 0 therefore starts as
    /// 0, meaning all flags off and width code 0, the same code the Short/UShort variants use.
    /// </summary>
    public MultiplexerBlockC() {
      PrimitiveModule.ISC = 25;
      CONFIG_BUFFER = 36;
      PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
      TimeToRun = 300;
      Mask = 0;
      MaskAddress = 0;

      Cycles = 0;
      QuantumTime = 0;
      StackSegment = 0;

      TimeToRun = 300;

      Help1 = "intro_multiplex.htm";
      Help2 = "configuration_multiplex.htm";
      Help3 = "";
    }
    /// <summary>
    /// Assigning a variant retypes the data pins and writes the width code into bits 4–5 of byte 0.
    /// It then sets up the selector pins according to the _B suffix.
    /// </summary>
    public Types Type {
      get {
        return ExtendedType;
      }

      set {
        ExtendedType = value;
        Pin.Types type;
        // Multiplexer variants type X1–X8 and Y, while demultiplexer variants type Y1–Y8 and X.
        // Every name in the chosen group must resolve to a pin.
        switch (ExtendedType) {
          //
          // Multiplex blocks
          //
          case Types.MUX_BOOL_BOOL:
          case Types.MUX_BOOL_BOOL_B:
            type = Pin.Types.Bool;
            for (int i = 1; i < 9; i++) {
              GetPin("X" + i.ToString()).Type = type;
            }
            GetPin("Y").Type = type;
            // ~(3 << 4) as a byte is 0xCF, which clears bits 4–5 before the width code is ORed in.
            // Bool writes 3 (0x30), Byte and SByte write 2 (0x20), and Short and UShort leave 0.
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            this.PrimitiveModule.ConfigurationBuffer[0] |= 3 << 4;
            break;
          case Types.MUX_BYTE_BYTE:
          case Types.MUX_BYTE_BYTE_B:
            type = Pin.Types.Byte;
            for (int i = 1; i < 9; i++) {
              GetPin("X" + i.ToString()).Type = type;
            }
            GetPin("Y").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            this.PrimitiveModule.ConfigurationBuffer[0] |= 2 << 4;
            break;
          case Types.MUX_SBYTE_SBYTE:
          case Types.MUX_SBYTE_SBYTE_B:
            type = Pin.Types.SByte;
            for (int i = 1; i < 9; i++) {
              GetPin("X" + i.ToString()).Type = type;
            }
            GetPin("Y").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            this.PrimitiveModule.ConfigurationBuffer[0] |= 2 << 4;
            break;
          case Types.MUX_SHORT_SHORT:
          case Types.MUX_SHORT_SHORT_B:
            type = Pin.Types.Short;
            for (int i = 1; i < 9; i++) {
              GetPin("X" + i.ToString()).Type = type;
            }
            GetPin("Y").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            // No OR follows, so the width code stays 0 for 16-bit data.
            break;
          case Types.MUX_USHORT_USHORT:
          case Types.MUX_USHORT_USHORT_B:
            type = Pin.Types.UShort;
            for (int i = 1; i < 9; i++) {
              GetPin("X" + i.ToString()).Type = type;
            }
            GetPin("Y").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            break;

          //
          // Demultiplex blocks
          //
          case Types.DEMUX_BOOL_BOOL:
          // The demultiplex cases mirror the multiplex ones with the pin roles swapped, and they
          // write the same width codes.
          case Types.DEMUX_BOOL_BOOL_B:
            type = Pin.Types.Bool;
            for (int i = 1; i < 9; i++) {
              GetPin("Y" + i.ToString()).Type = type;
            }
            GetPin("X").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            this.PrimitiveModule.ConfigurationBuffer[0] |= 3 << 4;
            break;
          case Types.DEMUX_BYTE_BYTE:
          case Types.DEMUX_BYTE_BYTE_B:
            type = Pin.Types.Byte;
            for (int i = 1; i < 9; i++) {
              GetPin("Y" + i.ToString()).Type = type;
            }
            GetPin("X").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            this.PrimitiveModule.ConfigurationBuffer[0] |= 2 << 4;
            break;
          case Types.DEMUX_SBYTE_SBYTE:
          case Types.DEMUX_SBYTE_SBYTE_B:
            type = Pin.Types.SByte;
            for (int i = 1; i < 9; i++) {
              GetPin("Y" + i.ToString()).Type = type;
            }
            GetPin("X").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            this.PrimitiveModule.ConfigurationBuffer[0] |= 2 << 4;
            break;
          case Types.DEMUX_SHORT_SHORT:
          case Types.DEMUX_SHORT_SHORT_B:
            type = Pin.Types.Short;
            for (int i = 1; i < 9; i++) {
              GetPin("Y" + i.ToString()).Type = type;
            }
            GetPin("X").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            break;
          case Types.DEMUX_USHORT_USHORT:
          case Types.DEMUX_USHORT_USHORT_B:
            type = Pin.Types.UShort;
            for (int i = 1; i < 9; i++) {
              GetPin("Y" + i.ToString()).Type = type;
            }
            GetPin("X").Type = type;
            this.PrimitiveModule.ConfigurationBuffer[0] &= unchecked((byte)~(3 << 4));
            break;
        }
        // A second pass handles the selector independently of the data width. Each _B variant
        // switches to a single byte-typed S0.
        switch (ExtendedType) {
          case Types.MUX_BOOL_BOOL_B:
          case Types.MUX_SBYTE_SBYTE_B:
          case Types.MUX_BYTE_BYTE_B:
          case Types.MUX_SHORT_SHORT_B:
          case Types.MUX_USHORT_USHORT_B:
          case Types.DEMUX_BOOL_BOOL_B:
          case Types.DEMUX_SBYTE_SBYTE_B:
          case Types.DEMUX_BYTE_BYTE_B:
          case Types.DEMUX_SHORT_SHORT_B:
          case Types.DEMUX_USHORT_USHORT_B:
            GetPin("S0").Type = Pin.Types.Byte;
            GetPin("S1").Hide = true;
            GetPin("S2").Hide = true;
            // The DecoderByte setter repeats the S0 retype and the S1/S2 hiding while also setting
            // bit 3.
            DecoderByte = true;
            break;
          // Non-_B values, including any not listed, get three Bool selectors. This branch does
          // not unhide S1 or S2.
          default:
            GetPin("S0").Type = Pin.Types.Bool;
            GetPin("S1").Type = Pin.Types.Bool;
            GetPin("S2").Type = Pin.Types.Bool;
            DecoderByte = false;
            break;
        }
      }
    }
    /// <summary>
    /// Writes every pin binding into its slot. The Y (or X) pin goes to slot XY, the first Inputs
    /// (or Outputs) data pins go to XY1..XYn, and S0–S2 go to the three selector slots. Slots
    /// beyond the count are not touched.
    /// </summary>
    public override void AnalyzePinAndFillCfgBuffer() {
      Pin pin;
      if (this is MultiplexBlockC) {
        pin = GetPin("Y");
        // A pin that is missing or hidden gets address 0, and its mask setter is given bit 0.
        if ((pin != null) && (!pin.Hide)) {
          AddressXY = pin.AbsoluteAddress;
          MaskXY = pin.Bit;
        }
        else {
          AddressXY = 0;
          MaskXY = 0;
        }
        // With Inputs = 3, only X1–X3 are written, into bytes 13–21; bytes 22 and up keep whatever
        // they held.
        int inCount = (this as MultiplexBlockC).Inputs;
        if (inCount >= 1) {
          pin = GetPin("X1");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY1 = pin.AbsoluteAddress;
            MaskXY1 = pin.Bit;
          }
          else {
            AddressXY1 = 0;
            MaskXY1 = 0;
          }
        }
        if (inCount >= 2) {
          pin = GetPin("X2");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY2 = pin.AbsoluteAddress;
            MaskXY2 = pin.Bit;
          }
          else {
            AddressXY2 = 0;
            MaskXY2 = 0;
          }
        }
        if (inCount >= 3) {
          pin = GetPin("X3");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY3 = pin.AbsoluteAddress;
            MaskXY3 = pin.Bit;
          }
          else {
            AddressXY3 = 0;
            MaskXY3 = 0;
          }
        }
        if (inCount >= 4) {
          pin = GetPin("X4");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY4 = pin.AbsoluteAddress;
            MaskXY4 = pin.Bit;
          }
          else {
            AddressXY4 = 0;
            MaskXY4 = 0;
          }
        }
        if (inCount >= 5) {
          pin = GetPin("X5");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY5 = pin.AbsoluteAddress;
            MaskXY5 = pin.Bit;
          }
          else {
            AddressXY5 = 0;
            MaskXY5 = 0;
          }
        }
        if (inCount >= 6) {
          pin = GetPin("X6");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY6 = pin.AbsoluteAddress;
            MaskXY6 = pin.Bit;
          }
          else {
            AddressXY6 = 0;
            MaskXY6 = 0;
          }
        }
        if (inCount >= 7) {
          pin = GetPin("X7");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY7 = pin.AbsoluteAddress;
            MaskXY7 = pin.Bit;
          }
          else {
            AddressXY7 = 0;
            MaskXY7 = 0;
          }
        }
        if (inCount >= 8) {
          pin = GetPin("X8");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY8 = pin.AbsoluteAddress;
            MaskXY8 = pin.Bit;
          }
          else {
            AddressXY8 = 0;
            MaskXY8 = 0;
          }
        }
      }
      else if (this is DemultiplexBlockC) {
        // For a demultiplexer, the single input X takes slot XY and the outputs Y1..Yn take slots
        // XY1..XYn, so both block kinds share one layout.
        pin = GetPin("X");
        if ((pin != null) && (!pin.Hide)) {
          AddressXY = pin.AbsoluteAddress;
          MaskXY = pin.Bit;
        }
        else {
          AddressXY = 0;
          MaskXY = 0;
        }
        // The count comes from DemultiplexBlockC.Outputs and plays the same role as Inputs above.
        int outCount = (this as DemultiplexBlockC).Outputs;
        if (outCount >= 1) {
          pin = GetPin("Y1");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY1 = pin.AbsoluteAddress;
            MaskXY1 = pin.Bit;
          }
          else {
            AddressXY1 = 0;
            MaskXY1 = 0;
          }
        }
        if (outCount >= 2) {
          pin = GetPin("Y2");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY2 = pin.AbsoluteAddress;
            MaskXY2 = pin.Bit;
          }
          else {
            AddressXY2 = 0;
            MaskXY2 = 0;
          }
        }
        if (outCount >= 3) {
          pin = GetPin("Y3");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY3 = pin.AbsoluteAddress;
            MaskXY3 = pin.Bit;
          }
          else {
            AddressXY3 = 0;
            MaskXY3 = 0;
          }
        }
        if (outCount >= 4) {
          pin = GetPin("Y4");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY4 = pin.AbsoluteAddress;
            MaskXY4 = pin.Bit;
          }
          else {
            AddressXY4 = 0;
            MaskXY4 = 0;
          }
        }
        if (outCount >= 5) {
          pin = GetPin("Y5");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY5 = pin.AbsoluteAddress;
            MaskXY5 = pin.Bit;
          }
          else {
            AddressXY5 = 0;
            MaskXY5 = 0;
          }
        }
        if (outCount >= 6) {
          pin = GetPin("Y6");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY6 = pin.AbsoluteAddress;
            MaskXY6 = pin.Bit;
          }
          else {
            AddressXY6 = 0;
            MaskXY6 = 0;
          }
        }
        if (outCount >= 7) {
          pin = GetPin("Y7");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY7 = pin.AbsoluteAddress;
            MaskXY7 = pin.Bit;
          }
          else {
            AddressXY7 = 0;
            MaskXY7 = 0;
          }
        }
        if (outCount >= 8) {
          pin = GetPin("Y8");
          if ((pin != null) && (!pin.Hide)) {
            AddressXY8 = pin.AbsoluteAddress;
            MaskXY8 = pin.Bit;
          }
          else {
            AddressXY8 = 0;
            MaskXY8 = 0;
          }
        }
      }
      // The selector pins are processed for both block kinds. With a byte selector, S1 and S2 are
      // hidden and so get address 0.
      pin = GetPin("S0");
      if ((pin != null) && (!pin.Hide)) {
        AddressSEL1 = pin.AbsoluteAddress;
        MaskSEL1 = pin.Bit;
      }
      else {
        AddressSEL1 = 0;
        MaskSEL1 = 0;
      }
      pin = GetPin("S1");
      if ((pin != null) && (!pin.Hide)) {
        AddressSEL2 = pin.AbsoluteAddress;
        MaskSEL2 = pin.Bit;
      }
      else {
        AddressSEL2 = 0;
        MaskSEL2 = 0;
      }
      pin = GetPin("S2");
      if ((pin != null) && (!pin.Hide)) {
        AddressSEL3 = pin.AbsoluteAddress;
        MaskSEL3 = pin.Bit;
      }
      else {
        AddressSEL3 = 0;
        MaskSEL3 = 0;
      }
    }
    /// <summary>
    /// Bit 8 (+256) marks the byte-selector _B variants, and bit 12 (0x1000) marks demultiplexers.
    /// The low bits give the data width, so DEMUX_SHORT_SHORT_B is 0x1004 + 0x100 = 0x1104.
    /// </summary>
    public enum Types {
      MUX_BOOL_BOOL = 1,
      MUX_SBYTE_SBYTE = 2,
      MUX_BYTE_BYTE = 3,
      MUX_SHORT_SHORT = 4,
      MUX_USHORT_USHORT = 5,
      /// <summary>
      /// Each _B value is its base value plus 256; for example, MUX_BYTE_BYTE_B is 3 + 256 = 259.
      /// </summary>
      MUX_BOOL_BOOL_B = MUX_BOOL_BOOL + 256,
      MUX_SBYTE_SBYTE_B = MUX_SBYTE_SBYTE + 256,
      MUX_BYTE_BYTE_B = MUX_BYTE_BYTE + 256,
      MUX_SHORT_SHORT_B = MUX_SHORT_SHORT + 256,
      MUX_USHORT_USHORT_B = MUX_USHORT_USHORT + 256,

      /// <summary>
      /// The demultiplexer values repeat the multiplexer widths 1–5 offset by 0x1000.
      /// </summary>
      DEMUX_BOOL_BOOL = 0x1001,
      DEMUX_SBYTE_SBYTE = 0x1002,
      DEMUX_BYTE_BYTE = 0x1003,
      DEMUX_SHORT_SHORT = 0x1004,
      DEMUX_USHORT_USHORT = 0x1005,
      DEMUX_BOOL_BOOL_B = DEMUX_BOOL_BOOL + 256,
      DEMUX_SBYTE_SBYTE_B = DEMUX_SBYTE_SBYTE + 256,
      DEMUX_BYTE_BYTE_B = DEMUX_BYTE_BYTE + 256,
      DEMUX_SHORT_SHORT_B = DEMUX_SHORT_SHORT + 256,
      DEMUX_USHORT_USHORT_B = DEMUX_USHORT_USHORT + 256,
    }
  }

  /// <summary>
  /// Multiplex block.
  /// </summary>
  [FileVersion("CFG_V01")]
  public class MultiplexBlockC : MultiplexerBlockC {
    /// <summary>
    /// Returns only the used prefix: 13 bytes of flags, selectors and Y slot, plus 3 per input.
    /// With Inputs = 2 that is 19 bytes (byte 0, selectors 1–9, Y 10–12, X1 13–15, X2 16–18). The
    /// stored buffer must be at least that long.
    /// </summary>
    public override byte[] GetConfigurationBuffer() {
      int length = 13 + Inputs * 3;
      byte[] ret = new byte[length];
      Array.Copy(this.PrimitiveModule.ConfigurationBuffer, ret, length);
      return ret;
    }
    /// <summary>
    /// The input count is stored as count−1 in bits 0–2 of byte 0, so the range is 1–8.
    /// </summary>
    public int Inputs {
      get {
        // For example, low bits 7 read back as 8, and low bits 0 read back as 1.
        return (this.PrimitiveModule.ConfigurationBuffer[0] & 7) + 1;
      }
      set {
        // The count is raised to at least 2. Values above 8 wrap through the 3-bit field, so 9
        // stores 0 and reads back as 1.
        int val = Math.Max(2, value);
        // Since x & (x & ~7) equals x & ~7, this clears bits 0–2 and keeps every other bit of byte
        // 0.
        this.PrimitiveModule.ConfigurationBuffer[0] &= (byte)(this.PrimitiveModule.ConfigurationBuffer[0] & ~7);
        this.PrimitiveModule.ConfigurationBuffer[0] |= (byte)(val - 1 & 7);

        Pin pin1 = GetPin("X1");
        Pin pin2 = GetPin("X2");
        Pin pin3 = GetPin("X3");
        Pin pin4 = GetPin("X4");
        Pin pin5 = GetPin("X5");
        Pin pin6 = GetPin("X6");
        Pin pin7 = GetPin("X7");
        Pin pin8 = GetPin("X8");
        Pin pinS0 = GetPin("S0");
        Pin pinS1 = GetPin("S1");
        Pin pinS2 = GetPin("S2");

        // Every data and selector pin is hidden first, and the conditions below unhide what the
        // count needs. All eleven pins must exist, because each one is dereferenced here.
        bool hide = pin3.Hide = pin4.Hide = pin5.Hide = pin6.Hide = pin7.Hide = pin8.Hide = true;
        pin1.Hide = pin2.Hide = hide;
        pinS0.Hide = pinS1.Hide = pinS2.Hide = hide;

        // This test is always true because val is at least 2. X1, X2 and S0 are always shown, and
        // both branches do the same thing.
        if (val >= 0) {
          GetPin("X1").Hide = false;
          GetPin("X2").Hide = false;
          if (PosDecoder && !DecoderByte)
            GetPin("S0").Hide = false;
          else
            GetPin("S0").Hide = false;
        }
        // Three inputs need a second selector line unless S0 is a byte. With PosDecoder on and no
        // byte selector, S0 and S1 are shown.
        if (val >= 3) {
          GetPin("X3").Hide = false;
          if (PosDecoder && !DecoderByte) {
            GetPin("S0").Hide = false;
            GetPin("S1").Hide = false;
          }
          else if (!DecoderByte)
            GetPin("S1").Hide = false;
        }
        // With PosDecoder on and no byte selector, four inputs already show all three selector
        // pins. Otherwise S2 waits until there are five inputs.
        if (val >= 4) {
          GetPin("X4").Hide = false;
          if (PosDecoder && !DecoderByte) {
            GetPin("S0").Hide = false;
            GetPin("S1").Hide = false;
            GetPin("S2").Hide = false;
          }
        }
        // For a binary selector, 2 inputs show S0, 3–4 inputs show S0–S1, and 5–8 inputs show
        // S0–S2. So Inputs = 6 shows X1–X6 and S0–S2.
        if (val >= 5) {
          GetPin("X5").Hide = false;
          if (!DecoderByte)
            GetPin("S2").Hide = false;
        }
        if (val >= 6)
          GetPin("X6").Hide = false;

        if (val >= 7)
          GetPin("X7").Hide = false;

        if (val >= 8)
          GetPin("X8").Hide = false;

        // The buffer is reallocated to 13 + 3·count bytes, for example 37 bytes for 8 inputs. The
        // copy keeps the overlapping prefix, including byte 0 just written. Growing pads with
        // zeros, and shrinking drops the trailing slots.
        int newSize = 13 + val * 3;
        byte[] buffer = this.PrimitiveModule.ConfigurationBuffer;
        this.PrimitiveModule.ConfigurationBuffer = new byte[newSize];
        Array.Copy(buffer, this.PrimitiveModule.ConfigurationBuffer,
          Math.Min(this.PrimitiveModule.ConfigurationBuffer.Length, buffer.Length));
      }
    }
    /// <summary>
    /// Builds a default eight-input 16-bit multiplexer with a bit-wise selector. Pins are added
    /// before any setter that looks them up.
    /// </summary>
    public static MultiplexBlockC CreateForLibrary() {
      MultiplexBlockC ret = new MultiplexBlockC();
      // A fresh list replaces whatever the constructor left, so GetPin sees only the twelve pins
      // added here.
      ret.Pins = new ArrayList();
      ret.Pins.Clear();
      ret.Pins.Add(new Pin("X1", Pin.Types.Short, false, 1, 0));
      ret.Pins.Add(new Pin("X2", Pin.Types.Short, false, 2, 0));
      ret.Pins.Add(new Pin("X3", Pin.Types.Short, false, 3, 0));
      ret.Pins.Add(new Pin("X4", Pin.Types.Short, false, 4, 0));
      ret.Pins.Add(new Pin("X5", Pin.Types.Short, false, 5, 0));
      ret.Pins.Add(new Pin("X6", Pin.Types.Short, false, 6, 0));
      ret.Pins.Add(new Pin("X7", Pin.Types.Short, false, 7, 0));
      ret.Pins.Add(new Pin("X8", Pin.Types.Short, false, 8, 0));
      ret.Pins.Add(new Pin("S0", Pin.Types.Bool, false, 9, 5));
      ret.Pins.Add(new Pin("S1", Pin.Types.Bool, false, 9, 3));
      ret.Pins.Add(new Pin("S2", Pin.Types.Bool, false, 9, 1));
      ret.Pins.Add(new Pin("Y", Pin.Types.Short, true, 1, 6));
      // The flags are set before Inputs so that its visibility rules read PosDecoder = false and
      // DecoderByte = false. Setting DecoderByte to false also retypes S0 to Bool.
      ret.Multiplex = true;
      ret.PosDecoder = false;
      ret.DecoderByte = false;
      ret.BlockShape = BlockShapes.Multiplex;
      ret.Name = "Multiplex?";
      ret.ImageResource = "IMG_MUX";
      ret.Identifier = 127;
      // The field is assigned directly instead of through Type, so no pins are retyped. The pins
      // are already Short, and width code 0 in byte 0 already matches MUX_SHORT_SHORT.
      ret.ExtendedType = Types.MUX_SHORT_SHORT;
      // Runs last. It shows X1–X8 and S0–S2, leaves byte 0 as 0x40 | 0x07 = 0x47, and grows the
      // buffer to 37 bytes.
      ret.Inputs = 8;
      return ret;
    }

  }
}
