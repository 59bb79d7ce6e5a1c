/*
 * Maps an inserter block's pins and options onto a flat byte configuration buffer. Byte 0 packs
 * the input count, the output count and four option flags. Bytes 1 to 9 hold the E address and
 * mask and the Ty, Tal and Tfi addresses. From byte 10, each output channel takes a 14-byte group
 * of Y, F, ALL, C and X fields. Setting Inputs or Outputs rewrites byte 0 and hides or shows the
 * matching pins; AnalyzePinAndFillCfgBuffer later copies pin addresses and bits into their slots,
 * and GetConfigurationBuffer returns only the prefix the counts use.
 */
using System;
using LorleLor;

namespace PLCSketch {

    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class InserterBlockc : CodeBlockc {
        /// <summary>
        /// Enable is held only in the E pin's visibility: true shows the pin, false hides it. A
        /// hidden E is later redirected to the dummy true address. The E pin must exist, because
        /// the GetPin result is dereferenced directly.
        /// </summary>
        public bool Enable {
            get {
                return !GetPin("E").Hide;
            } set {
                GetPin("E").Hide = !value;
            }
        }

        public override bool VariableWorkBuffer() { return true; }
        public override bool VariableBackupWorkBuffer() { return true; }
        /// <summary>
        /// Five fixed bytes plus two per output, so 4 outputs give 13 bytes and 1 output gives 7.
        /// It reads Outputs from byte 0, so it follows the current setting.
        /// </summary>
        public override int LenVariableWorkBuffer() { return 5 + (Outputs * 2); }
        public override int LenVariableBackupWorkBuffer() { return 0; }

        /// <summary>
        /// Default size only. Inserter1Blockc replaces it with 66 before allocating its own buffer.
        /// </summary>
        protected int CONFIG_BUFFER = 74;
          
        /// <summary>
        /// This constructor does not allocate ConfigurationBuffer. Inserter1Blockc allocates it in
        /// its own constructor, before any setter that indexes it runs.
        /// </summary>
        public InserterBlockc() {
            PrimitiveModule.ISC = 18;

            Mask = 0; MaskAddress = 0;
            // Add here the configuration parameters.
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 300;

            Help1 = "intro_inserterSA.htm";
            Help2 = "configuration_inserterSA.htm";
            Help3 = ""; 
        }
 
        /// <summary>
        /// Each Address setter keeps only the low 16 bits, taking the first two bytes from
        /// BitConverter.GetBytes. On a little-endian machine these come low byte first, so 0x1234
        /// writes 0x34 at offset 4 and 0x12 at offset 5. Higher bits are dropped without error.
        /// </summary>
        public int AddressTy {
            set {
                int i = 4;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public int AddressTal {
            set {
                int i = 6;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        /// <summary>
        /// Offsets 8-9 are filled from the Tf pin only for Inserter2Blockc; every other block
        /// writes zero here.
        /// </summary>
        public int AddressTfi {
            set {
                int i = 8;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }

        /// <summary>
        /// Channel 1's group runs from offset 10 to 23: Y1 at 10-12, F1 at 13-15, ALL1 at 16-18, C1
        /// at 19-20 and X1 at 21-23. Channels 2, 3 and 4 repeat the same layout 14 bytes further on
        /// each time, starting at 24, 38 and 52.
        /// </summary>
        public int AddressX1 {
            set {
                int i = 21;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        /// <summary>
        /// Each Mask setter takes a bit number, not a mask, and stores 1 &lt;&lt; value, so 0
        /// stores 0x01 and 3 stores 0x08. Only bit numbers 0 to 7 fit in the byte.
        /// </summary>
        public byte MaskX1 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[23] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Offsets 35-37 are the last three bytes of channel 2's group. GetConfigurationBuffer
        /// drops these bytes when Outputs is 2 and Inputs is 1.
        /// </summary>
        public int AddressX2 {
            set {
                int i = 35;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskX2 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[37] = (byte)(1 << value);
            }
        }
        public int AddressX3 {
            set {
                int i = 49;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskX3 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[51] = (byte)(1 << value);
            }
        }
        public int AddressX4 {
            set {
                int i = 63;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskX4 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[65] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// Y, ALL and F slots each pair a two-byte address with a mask byte placed right after it.
        /// </summary>
        public int AddressY1 {
            set {
                int i = 10;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskY1 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(1 << value);
            }
        }
        public int AddressY2 {
            set {
                int i = 24;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskY2 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[26] = (byte)(1 << value);
            }
        }
        public int AddressY3 {
            set {
                int i = 38;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskY3 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[40] = (byte)(1 << value);
            }
        }
        public int AddressY4 {
            set {
                int i = 52;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskY4 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[54] = (byte)(1 << value);
            }
        }
        /// <summary>
        /// E sits in the fixed header at offsets 1-3, before Ty at 4, so it is included in the
        /// returned buffer for every output count.
        /// </summary>
        public int AddressE {
            set {
                int i = 1;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskE {
            set {
                this.PrimitiveModule.ConfigurationBuffer[3] = (byte)(1 << value);
            }
        }

        public int AddressALL1 {
            set {
                int i = 16;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskALL1 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[18] = (byte)(1 << value);
            }
        }
        public int AddressALL2 {
            set {
                int i = 30;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskALL2 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[32] = (byte)(1 << value);
            }
        }
        public int AddressALL3 {
            set {
                int i = 44;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskALL3 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[46] = (byte)(1 << value);
            }
        }
        public int AddressALL4 {
            set {
                int i = 58;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskALL4 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[60] = (byte)(1 << value);
            }
        }
         
        /// <summary>
        /// C slots have no mask byte, only a two-byte address, so C1 at 19-20 is followed directly
        /// by X1 at 21.
        /// </summary>
        public int AddressC1 {
            set {
                int i = 19;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public int AddressC2 {
            set {
                int i = 33;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public int AddressC3 {
            set {
                int i = 47;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public int AddressC4 {
            set {
                int i = 61;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }

        /// <summary>
        /// The F slots hold the T pins for Inserter1Blockc and the F pins for Inserter2Blockc;
        /// AnalyzePinAndFillCfgBuffer chooses between them by type.
        /// </summary>
        public int AddressF1 {
            set {
                int i = 13;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskF1 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[15] = (byte)(1 << value);
            }
        }
        public int AddressF2 {
            set {
                int i = 27;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskF2 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[29] = (byte)(1 << value);
            }
        }
        public int AddressF3 {
            set {
                int i = 41;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskF3 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[43] = (byte)(1 << value);
            }
        }
        public int AddressF4 {
            set {
                int i = 55;
                var leadBytes = BitConverter.GetBytes(value);
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[0];
                this.PrimitiveModule.ConfigurationBuffer[i++] = leadBytes[1];
            }
        }
        public byte MaskF4 {
            set {
                this.PrimitiveModule.ConfigurationBuffer[57] = (byte)(1 << value);
            }
        }

        /// <summary>
        /// A two-bit field in bits 2-3 of byte 0, stored as the count minus 1, so the getter
        /// returns 1 to 4. The setter expects 1 to 4: masking with 0xF3 keeps every other bit, then
        /// (value - 1) &lt;&lt; 2 is ORed in, so 3 gives 0x08.
        /// </summary>
        public int Inputs {
            get {
                return ((this.PrimitiveModule.ConfigurationBuffer[0] & 12) >> 2) + 1;
            }
            set {
                this.PrimitiveModule.ConfigurationBuffer[0] &= 0xF3;
                this.PrimitiveModule.ConfigurationBuffer[0] |= (byte)((value - 1) << 2);

                // Pumps1Blockc and Pumps2Blockc instances skip the X pin updates, so for them only
                // byte 0 changes. For other blocks, X pins numbered up to value are shown and the
                // rest hidden. Each GetPin result is dereferenced, so all four X pins must exist.
                if (!(this is Pumps1Blockc) && !(this is Pumps2Blockc)) {
                    // Hide/Unhide Pin X1
                    if (value >= 1) GetPin("X1").Hide = false;
                    else GetPin("X1").Hide = true;

                    // Hide/Unhide Pin X2
                    if (value >= 2) GetPin("X2").Hide = false;
                    else GetPin("X2").Hide = true;

                    // Hide/Unhide Pin X3
                    if (value >= 3) GetPin("X3").Hide = false;
                    else GetPin("X3").Hide = true;

                    // Hide/Unhide Pin X4
                    if (value >= 4) GetPin("X4").Hide = false;
                    else GetPin("X4").Hide = true;
                }
            }
        }
        /// <summary>
        /// Bits 0-1 of byte 0, also stored as the count minus 1: value 4 writes 3 and value 1
        /// writes 0. This count also sizes GetConfigurationBuffer and LenVariableWorkBuffer.
        /// </summary>
        public int Outputs {
            get {
                return (this.PrimitiveModule.ConfigurationBuffer[0] & 3) + 1;
            }
            set {
                this.PrimitiveModule.ConfigurationBuffer[0] &= 0xFC;
                this.PrimitiveModule.ConfigurationBuffer[0] |= (byte)(value - 1);
                
                // Hide/Unhide Pin Y1
                if (value >= 1) GetPin("Y1").Hide = false;
                else GetPin("Y1").Hide = true;
                 
                // Hide/Unhide Pin Y2 
                if (value >= 2) GetPin("Y2").Hide = false;
                else GetPin("Y2").Hide = true;

                // Channels 1 and 2 are updated for every instance. Channels 3 and 4 are updated
                // only when the instance is neither Pumps1Blockc nor Pumps2Blockc; otherwise Y3,
                // Y4, ALL3, ALL4, C3 and C4 keep the visibility they already had.
                if(!(this is Pumps1Blockc) && !(this is Pumps2Blockc)) {
                    // Hide/Unhide Pin Y3
                    if (value >= 3) GetPin("Y3").Hide = false;
                    else GetPin("Y3").Hide = true;

                    // Hide/Unhide Pin Y4
                    if (value >= 4) GetPin("Y4").Hide = false;
                    else GetPin("Y4").Hide = true;
                }

                // Hide/Unhide Pin ALL1
                if (value >= 1) GetPin("ALL1").Hide = false;
                else GetPin("ALL1").Hide = true;

                // Hide/Unhide Pin ALL2
                if (value >= 2) GetPin("ALL2").Hide = false;
                else GetPin("ALL2").Hide = true;

                if (!(this is Pumps1Blockc) && !(this is Pumps2Blockc)) {
                    // Hide/Unhide Pin ALL3
                    if (value >= 3) GetPin("ALL3").Hide = false;
                    else GetPin("ALL3").Hide = true;

                    // Hide/Unhide Pin ALL4
                    if (value >= 4) GetPin("ALL4").Hide = false;
                    else GetPin("ALL4").Hide = true;
                }

                // Hide/Unhide Pin C1
                if (value >= 1) GetPin("C1").Hide = false;
                else GetPin("C1").Hide = true;

                // Hide/Unhide Pin C2
                if (value >= 2) GetPin("C2").Hide = false;
                else GetPin("C2").Hide = true;

                if (!(this is Pumps1Blockc) && !(this is Pumps2Blockc)) {
                    // Hide/Unhide Pin C3
                    if (value >= 3) GetPin("C3").Hide = false;
                    else GetPin("C3").Hide = true;

                    // Hide/Unhide Pin C4
                    if (value >= 4) GetPin("C4").Hide = false;
                    else GetPin("C4").Hide = true;
                }

                // Only Inserter1Blockc updates T pins and only Inserter2Blockc updates F pins, so
                // each variant needs only its own set, and a block of neither type touches
                // neither.
                if (this is Inserter1Blockc) {
                    if (value >= 1) GetPin("T1").Hide = false;
                    else GetPin("T1").Hide = true;

                    // Hide/Unhide Pin T2
                    if (value >= 2) GetPin("T2").Hide = false;
                    else GetPin("T2").Hide = true;

                    if (!(this is Pumps1Blockc) && !(this is Pumps2Blockc)) {
                        // Hide/Unhide Pin T3 
                        if (value >= 3) GetPin("T3").Hide = false;
                        else GetPin("T3").Hide = true;

                        // Hide/Unhide Pin T4
                        if (value >= 4) GetPin("T4").Hide = false;
                        else GetPin("T4").Hide = true;
                    }
                }
                else
                   if (this is Inserter2Blockc) {
                    if (value >= 1) GetPin("F1").Hide = false;
                    else GetPin("F1").Hide = true;

                    // Hide/Unhide Pin F2
                    if (value >= 2) GetPin("F2").Hide = false;
                    else GetPin("F2").Hide = true;

                    if (!(this is Pumps1Blockc) && !(this is Pumps2Blockc)) {
                        // Hide/Unhide Pin F3 
                        if (value >= 3) GetPin("F3").Hide = false;
                        else GetPin("F3").Hide = true;

                        // Hide/Unhide Pin F4
                        if (value >= 4) GetPin("F4").Hide = false;
                        else GetPin("F4").Hide = true;
                    }
                }
            }
        }

        /// <summary>
        /// The four option flags share byte 0 above the count fields: 0x10 here, 0x20
        /// AlarmFeedback, 0x40 CountEvents and 0x80 Auto3AM. Each setter clears its bit with the
        /// complement mask (0xEF for 0x10), so the counts and the other flags are kept.
        /// </summary>
        public bool OnlySetAlarms {
            get {
                if ((this.PrimitiveModule.ConfigurationBuffer[0] & 0x10) != 0) return true;
                return false;
            } set {
                if (value) this.PrimitiveModule.ConfigurationBuffer[0] |= 0x10;
                else this.PrimitiveModule.ConfigurationBuffer[0] &= 0xEF;
            }
        }
        public bool Auto3AM {
            get {
                if ((this.PrimitiveModule.ConfigurationBuffer[0] & 0x80) != 0) return true;
                return false;
            }
            set {
                if (value) this.PrimitiveModule.ConfigurationBuffer[0] |= 0x80;
                else this.PrimitiveModule.ConfigurationBuffer[0] &= 0x7F;
            }
        }

        public bool CountEvents {
            get {
                if ((this.PrimitiveModule.ConfigurationBuffer[0] & 0x40) != 0) return true;
                return false;
            } set {
                if (value) this.PrimitiveModule.ConfigurationBuffer[0] |= 0x40;
                else this.PrimitiveModule.ConfigurationBuffer[0] &= 0xBF;
            }
        }
        public bool AlarmFeedback {
            get {
                if ((this.PrimitiveModule.ConfigurationBuffer[0] & 0x20) != 0) return true;
                return false;
            }
            set {
                if (value) this.PrimitiveModule.ConfigurationBuffer[0] |= 0x20;
                else this.PrimitiveModule.ConfigurationBuffer[0] &= 0xDF;
            }
        }

        /// <summary>
        /// Tagged for binary serialization with ids 301, 302 and 303.
        /// </summary>
        [LorleLor.Serialization.BinSerializable(301)]
        public int Reserved10;
        [LorleLor.Serialization.BinSerializable(302)]
        public int Reserved11;
        [LorleLor.Serialization.BinSerializable(303)]
        public bool Reserved12;

        /// <summary>
        /// Copies pin absolute addresses and bits into their buffer slots. Visible pins give their
        /// own values; hidden or missing ones give address 0 and a mask call of 0, which stores
        /// 0x01. Ty and Tal are dereferenced without a null check, so those pins must exist.
        /// Compiler.CurrentCompilingPLC must be set when this runs, because its scheduling period
        /// is read at the end.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer() {
            int Inputs, Outputs;
            RalroVio.Controls.Pin pin;
            
            Inputs = this.Inputs;
            Outputs = this.Outputs;

            pin = GetPin("Ty");
            AddressTy = pin.AbsoluteAddress;
            pin = GetPin("Tal");
            AddressTal = pin.AbsoluteAddress;

            // Only Inserter2Blockc reads a Tf pin; every other block writes zero to offsets 8-9.
            if (this is Inserter2Blockc) {
                pin = GetPin("Tf");
                AddressTfi = pin.AbsoluteAddress;
            }
            else AddressTfi = 0;


            // The null check lets a block that lacks one of these pins still fill the slot with
            // zeros instead of throwing.
            pin = GetPin("X1");
            if (pin != null && !pin.Hide) { AddressX1 = pin.AbsoluteAddress; MaskX1 = pin.Bit; }
            else { AddressX1 = 0; MaskX1 = 0; }

            pin = GetPin("X2");
            if (pin != null && !pin.Hide) { AddressX2 = pin.AbsoluteAddress; MaskX2 = pin.Bit; }
            else { AddressX2 = 0; MaskX2 = 0; }

            pin = GetPin("X3");
            if (pin != null && !pin.Hide) { AddressX3 = pin.AbsoluteAddress; MaskX3 = pin.Bit; }
            else { AddressX3 = 0; MaskX3 = 0; }

            pin = GetPin("X4");
            if (pin != null && !pin.Hide) { AddressX4 = pin.AbsoluteAddress; MaskX4 = pin.Bit; }
            else { AddressX4 = 0; MaskX4 = 0; }

            pin = GetPin("Y1");
            if (pin != null && !pin.Hide) { AddressY1 = pin.AbsoluteAddress; MaskY1 = pin.Bit; }
            else { AddressY1 = 0; MaskY1 = 0; }

            pin = GetPin("Y2");
            if (pin != null && !pin.Hide) { AddressY2 = pin.AbsoluteAddress; MaskY2 = pin.Bit; }
            else { AddressY2 = 0; MaskY2 = 0; }

            pin = GetPin("Y3");
            if (pin != null && !pin.Hide) { AddressY3 = pin.AbsoluteAddress; MaskY3 = pin.Bit; }
            else { AddressY3 = 0; MaskY3 = 0; }

            pin = GetPin("Y4");
            if (pin != null && !pin.Hide) { AddressY4 = pin.AbsoluteAddress; MaskY4 = pin.Bit; }
            else { AddressY4 = 0; MaskY4 = 0; }

            pin = GetPin("ALL1");
            if (pin != null && !pin.Hide) { AddressALL1 = pin.AbsoluteAddress; MaskALL1 = pin.Bit; }
            else { AddressALL1 = 0; MaskALL1 = 0; }

            pin = GetPin("ALL2");
            if (pin != null && !pin.Hide) { AddressALL2 = pin.AbsoluteAddress; MaskALL2 = pin.Bit; }
            else { AddressALL2 = 0; MaskALL2 = 0; }

            pin = GetPin("ALL3");
            if (pin != null && !pin.Hide) { AddressALL3 = pin.AbsoluteAddress; MaskALL3 = pin.Bit; }
            else { AddressALL3 = 0; MaskALL3 = 0; }

            pin = GetPin("ALL4");
            if (pin != null && !pin.Hide) { AddressALL4 = pin.AbsoluteAddress; MaskALL4 = pin.Bit; }
            else { AddressALL4 = 0; MaskALL4 = 0; }

            // Inserter1Blockc's T1-T4 and Inserter2Blockc's F1-F4 share the F slots at offsets 13,
            // 27, 41 and 55. A block of neither type leaves those bytes as they were.
            if (this is Inserter1Blockc) {
                pin = GetPin("T1");
                if (pin != null && !pin.Hide) { AddressF1 = pin.AbsoluteAddress; MaskF1 = pin.Bit; }
                else { AddressF1 = 0; MaskF1 = 0; }

                pin = GetPin("T2");
                if (pin != null && !pin.Hide) { AddressF2 = pin.AbsoluteAddress; MaskF2 = pin.Bit; }
                else { AddressF2 = 0; MaskF2 = 0; }

                pin = GetPin("T3");
                if (pin != null && !pin.Hide) { AddressF3 = pin.AbsoluteAddress; MaskF3 = pin.Bit; }
                else { AddressF3 = 0; MaskF3 = 0; }

                pin = GetPin("T4");
                if (pin != null && !pin.Hide) { AddressF4 = pin.AbsoluteAddress; MaskF4 = pin.Bit; }
                else { AddressF4 = 0; MaskF4 = 0;}
            }
            else
                if (this is Inserter2Blockc) {
                pin = GetPin("F1");
                if (pin != null && !pin.Hide) { AddressF1 = pin.AbsoluteAddress; MaskF1 = pin.Bit; }
                else { AddressF1 = 0; MaskF1 = 0; }

                pin = GetPin("F2");
                if (pin != null && !pin.Hide) { AddressF2 = pin.AbsoluteAddress; MaskF2 = pin.Bit; }
                else { AddressF2 = 0; MaskF2 = 0; }

                pin = GetPin("F3");
                if (pin != null && !pin.Hide) { AddressF3 = pin.AbsoluteAddress; MaskF3 = pin.Bit; }
                else { AddressF3 = 0; MaskF3 = 0; }

                pin = GetPin("F4");
                if (pin != null && !pin.Hide) { AddressF4 = pin.AbsoluteAddress; MaskF4 = pin.Bit; }
                else { AddressF4 = 0; MaskF4 = 0; }
            }

            // C slots take an address only, so no mask is written here.
            pin = GetPin("C1");
            if (pin != null && !pin.Hide) { AddressC1 = pin.AbsoluteAddress; }
            else AddressC1 = 0;
            pin = GetPin("C2");
            if (pin != null && !pin.Hide) { AddressC2 = pin.AbsoluteAddress; }
            else AddressC2 = 0;
            pin = GetPin("C3");
            if (pin != null && !pin.Hide) { AddressC3 = pin.AbsoluteAddress; }
            else AddressC3 = 0;
            pin = GetPin("C4");
            if (pin != null && !pin.Hide) { AddressC4 = pin.AbsoluteAddress; }
            else AddressC4 = 0;


            // E is not null-checked, so the pin must exist. When it is hidden, the pin object
            // itself is rewritten to CodeBlock.DummyTrueAddress and DummyTrueBit, so the change
            // stays on the pin after this call and the buffer then receives those values.
            pin = GetPin("E");
            if (pin.Hide) {
                pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
                pin.Bit = CodeBlock.DummyTrueBit;
            } 
            AddressE = pin.AbsoluteAddress;
            MaskE = pin.Bit;

            // This runs after the earlier X1 step and overwrites its zero address and mask, so a
            // hidden or missing X1 ends up pointing at the dummy true address. Unlike E, only the
            // buffer changes here, not the pin.
            pin = GetPin("X1");
            if (pin == null || pin.Hide) {
                AddressX1 = CodeBlock.DummyTrueAddress;
                MaskX1 = CodeBlock.DummyTrueBit;
            }

            // Uses integer division: a 10 ms period gives 100 / 10 - 1 = 9, 30 ms gives 3 - 1 = 2,
            // and any period of 100 ms or more gives 0.
            if (Compiler.CurrentCompilingPLC.SchedulingMilliseconds() < 100)
                Cycles = (byte)(100 / Compiler.CurrentCompilingPLC.SchedulingMilliseconds() - 1);
            else Cycles = 0;
        }



        // Update to variable array
        public override byte[] GetConfigurationBuffer() {
            // A 10-byte header plus one 14-byte group per output, minus the last group's three X
            // bytes when there are fewer inputs than outputs. Outputs 4 with Inputs 4 gives 66.
            // Inputs 3 gives 63, dropping X4 at 63-65. Outputs 2 with Inputs 1 gives 35, dropping
            // X2 at 35-37.
            int len = 10 + (14 * Outputs) - (Inputs < Outputs ? 3 : 0);
            byte[] buffer = new byte[len];

            // Array.Copy throws ArgumentException if len exceeds the stored buffer's length. The
            // largest len, 66, matches the buffer Inserter1Blockc allocates.
            Array.Copy(this.PrimitiveModule.ConfigurationBuffer, buffer, len);
            return buffer;
        }
    }
}
