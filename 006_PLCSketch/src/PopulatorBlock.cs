/*
 * Builds the blocks that pack pin values into a structure or a byte and unpack them again, and
 * writes each block's configuration buffer from its pins. PopulatorBlock holds the shared
 * structure logic: ChangePinStructure in each subclass calls UpdateStructure to rebuild the
 * per-atom pins, and the base AnalyzePinAndFillCfgBuffer picks atomic or non-atomic mode and the
 * run time before each subclass writes its buffer. All four buffer writers use the same layout: a
 * flag byte at 8 (0x01 when building, 0x00 when splitting), the structure or byte pin's address at
 * bytes 9 to 11, and four-byte entries from byte 12.
 */
using LorleLor.Serialization;
using RalroVio.Controls;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace PLCSketch
{
    /// <summary>
    /// Mother class of CreateStructure and SplitStructure
    /// </summary>
    [FileVersion("CFG_V01")]
    public class PopulatorBlock : CodeBlock
    {
        /// <summary>
        /// Saved copy of Rows. UpdateStructure stores it after each rebuild and AfterDeserialize
        /// copies it back, so a loaded block keeps its pin grid size.
        /// </summary>
        [BinSerializable(300)]
        public int VarRows;
        /// <summary>
        /// Saved copy of Columns, handled the same way as VarRows.
        /// </summary>
        [BinSerializable(301)]
        public int VarColumns;
        /// <summary>
        /// 76 is 12 header bytes plus 16 entries of 4 bytes, the entries the structure subclasses
        /// write from offset 12. With 16 entries the write position ends exactly at 76.
        /// </summary>
        const int CONFIG_BUFFER = 76;
        /// <summary>
        /// AnalyzePinAndFillCfgBuffer recomputes this. When it is false, bit 0x02 is set in buffer
        /// byte 8 and MultipleRun becomes the atom count.
        /// </summary>
        public bool Atomic; // O sse dividerà la struttura in tanti piccoli moduli MVS o MSS, altrimenti ne userò tanti PVS e PSS

        /// <summary>
        /// These defaults match an empty block: 3 rows by 6 columns in atomic mode, the same size
        /// UpdateStructure uses when no structure is set.
        /// </summary>
        public PopulatorBlock()
        {
            PrimitiveModule.ISC = 22;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 104;
            VarRows = 3;
            VarColumns = 6;
            Atomic = true;
            Help1 = "intro_wm.htm";
            Help2 = "configuration_pwm.htm";
            Help3 = "";
        }
        /// <summary>
        /// Rows and Columns are rebuilt from the saved fields before the shape is made, so the
        /// shape fits the stored pin grid.
        /// </summary>
        public override void AfterDeserialize()
        {
            Columns = VarColumns;
            Rows = VarRows;
            CreateCompatibleShape();
        }
        /// <summary>
        /// Reads the structure name from the structure pin: X for a split block, Y for a create
        /// block. With no name, it only resets Atomic, and MultipleRun and TimeToRun keep their
        /// earlier values.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {

            string structname = "";
            if (this is SplitStructureBlock)
            { structname = GetPin("X").StructureName; }
            if (this is CreateStructureBlock)
            { structname = GetPin("Y").StructureName; }
            if (structname != "")
            {
                StructType st = App.CurrentProject.GetStructure(structname);
                Atomic = true;
                // Atomic mode needs at most 9 atoms and no atom longer than 4. For example, 10
                // atoms, or a single atom of length 8, switches to non-atomic.
                if (st.Atoms.Count > 9) { Atomic = false; }
                foreach (Atom atm in st.Atoms)
                { if (atm.Len() > 4) { Atomic = false; break; } }
                MultipleRun = 1;
                if (Atomic)
                {
                    // Example: 3 atoms with st.Len() of 6 gives 90 + 96 + 72 = 258.
                    TimeToRun = 90 + (st.Len() * 16) + (st.Atoms.Count * 24);
                }
                else
                {
                    // In non-atomic mode the block runs once per atom, and the time grows only
                    // with total length. A Len of 40 gives 170 + 120 = 290.
                    MultipleRun = st.Atoms.Count;
                    TimeToRun = 170 + (3 * st.Len());
                }
            }
            else
            { Atomic = true; }
        }
        /// <summary>
        /// Keeps the existing pins, and their connections, when the new structure has the same
        /// number of atoms with the same types in the same order; in that case only pin texts are
        /// renamed. Otherwise it rebuilds all atom pins. A null structure, or one with more than 16
        /// atoms, leaves the block with no structure.
        /// </summary>
        public void UpdateStructure(bool showdialog, StructType newstructtype)
        {
            bool stesso = true;
            StructType st = null;
            List<Pin> oldlist = new List<Pin>();
            // Collects only the atom pins: outputs on a split block, inputs on a create block. The
            // structure pin itself (input X or output Y) is never in this list.
            foreach (Pin p in Pins) { if ((this is SplitStructureBlock) && p.Output) { oldlist.Add(p); } if ((this is CreateStructureBlock) && !p.Output) { oldlist.Add(p); } }

                if (newstructtype != null)
                {
                    st = newstructtype;
                    // More than 16 atoms always forces a rebuild with no structure, in line with the
                    // 16 entries the configuration buffer can hold.
                    if (st.Atoms.Count > 16) { stesso = false; st = null; }
                    else if (st.Atoms.Count == oldlist.Count)
                    {
                        for (int i = 0; i < oldlist.Count; i++)
                        {
                            // Types are compared by position, so the same atoms in a different
                            // order count as a change.
                            if (((Atom)st.Atoms[i]).Type != oldlist[i].Type) { stesso = false; break; }
                        }
                        // Names do not force a rebuild. A pin whose atom was renamed just gets its
                        // text updated.
                        for (int i = 0; i < oldlist.Count; i++)
                        { if (((Atom)st.Atoms[i]).Name != oldlist[i].Text) { oldlist[i].Text = ((Atom)st.Atoms[i]).Name; } }
                    }
                    else
                    { stesso = false; }
                }
                else
                { stesso = false; }
            
            if (!stesso)
            {
                // Answering No leaves the pins and connections as they were.
                if (showdialog)
                    if (MessageBox.Show(App.Resources.GetString("QUESTION_STRUCTDISCONNECTBLOCK"), App.Resources.GetString("CAPTION_POPULATOR"),
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    {
                        return;
                    }
                // Connections are dropped before the old atom pins are removed from Pins.
                DisconnectAll();
                string maxsString = "";
                foreach (Pin p in oldlist)
                { Pins.Remove(p); }
                int pindex = 0;
                if (st != null)
                {
                    // One row per atom. Atom pins go on rows 0 to Count-1.
                    Rows = st.Atoms.Count;
                    foreach (Atom v in st.Atoms)
                    { if (v.Name.Length > maxsString.Length) { maxsString = v.Name; } }
                    if (this is SplitStructureBlock) { GetPin("X").StructureName = st.Name; }
                    if (this is CreateStructureBlock) { GetPin("Y").StructureName = st.Name; }
                }
                else
                {
                    if (this is SplitStructureBlock) { GetPin("X").StructureName = ""; }
                    if (this is CreateStructureBlock) { GetPin("Y").StructureName = ""; }
                    // With no structure the block falls back to the default 3-row size and the
                    // structure pin's name is cleared.
                    Rows = 3;
                }
                Columns = 6;
                // procedo alla aggiunta delle variabili!
                if (st != null)
                {
                    foreach (Atom v in st.Atoms)
                    {
                        // Split outputs go in the last column (5 for 6 columns). Create inputs use
                        // the Pin constructor's default column.
                        if (this is SplitStructureBlock) { Pins.Add(new Pin(v.Name, v.Type, true, pindex, Columns - 1)); }
                        else { Pins.Add(new Pin(v.Name, v.Type, false, pindex)); }
                        // The new pin is found again by name so the atom's display and scaling
                        // settings can be copied onto it.
                        Pin pp = GetPin(v.Name);
                        pp.Formula = v.Formula;
                        pp.EU = v.EU;
                        pp.Digits = v.Digits;
                        pp.Deadband = v.Deadband;
                        pp.InvFormula = v.InvFormula;
                        pp.MinValue = v.MinValue;
                        pp.MaxValue = v.MaxValue;
                        pp.OneText = v.OneText;
                        pp.ZeroText = v.ZeroText;
                        pp.Parent = this;
                        pindex++;
                    }
                    // Runs once, after all atom pins have been added.
                    LinkPins();
                }
                // Moves the create block's output to the last column, so it stays on the right
                // edge of the rebuilt grid.
                if (this is CreateStructureBlock) { GetPin("Y").Column = Columns - 1; }
                CreateCompatibleShape();
                // Stores the new size in the saved fields so AfterDeserialize can restore it.
                VarColumns = Columns;
                VarRows = Rows;
            }
        }
    }
    /// <summary>
    /// gets a structure and populates it
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CreateStructureBlock : PopulatorBlock
    {
        public CreateStructureBlock()
        {
            Help1 = "intro_createstructure.htm";
            Help2 = "configuration_createstructure.htm";
            Help3 = "";
        }
        /// <summary>
        /// An empty structure name is ignored. Otherwise the block is rebuilt silently, with no
        /// confirmation dialog.
        /// </summary>
        public override void ChangePinStructure(Pin pin)
        {
            if (pin.StructureName == "")
            { return; }
            UpdateStructure(false, App.CurrentProject.GetStructure(pin.StructureName));
        }
        /// <summary>
        /// Y starts at row 0, column 5, which is the last column of the default 6-column grid, and
        /// it must be connected. No atom inputs exist until a structure is set.
        /// </summary>
        public static CreateStructureBlock CreateForLibrary()
        {
            CreateStructureBlock conf = new CreateStructureBlock();
            conf.Pins = new ArrayList();
            conf.Pins.Clear();
            conf.Pins.Add(new Pin("Y", Pin.Types.Any, true, 0, 5));
            conf.GetPin("Y").HaveToConnect = true;
            conf.BlockShape = Drawable.BlockShapes.Populator;
            conf.Name = "CreateStruct?";
            conf.ImageResource = "";
            return conf;
        }
        /// <summary>
        /// The base call runs first because it sets Atomic, and Atomic decides bit 0x02 of byte 8.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            base.AnalyzePinAndFillCfgBuffer();
            byte[] pa;
            int atnum = 0;
            int pp = 9;
            PrimitiveModule.ConfigurationBuffer[8] = 0x01;
            if (!Atomic)
            {
                PrimitiveModule.ConfigurationBuffer[8] |= 0x02; // dato che iniziamo vediamo se siamo atomici o no
            }
            // Only the first three bytes from BitConverter are written, which is the low 24 bits
            // on a little-endian machine.
            pa = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[pp] = pa[0];
            PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[1];
            PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[2];
            pp = 12;
            // Entries follow the order of the pins in Pins, one per atom input: a length byte,
            // then three address bytes.
            foreach (Pin p in Pins)
            {
                if (!p.Output)
                {
                    pa = BitConverter.GetBytes(p.AbsoluteAddress);
                    // Length is capped at 255 so it fits in one byte. For example, a ByteLen of
                    // 300 is stored as 255.
                    PrimitiveModule.ConfigurationBuffer[pp] = (byte)Math.Min(255, p.ByteLen);
                    PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[0];
                    PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[1];
                    PrimitiveModule.ConfigurationBuffer[pp + 3] = pa[2];
                    pp += 4;
                    atnum++;
                }
            }
            // A zero length byte after the last entry ends the list. With 16 entries pp is already
            // 76, the buffer length, so no terminator is written.
            if (atnum < 16)
            {
                PrimitiveModule.ConfigurationBuffer[pp] = 0;
            }
        }
    }
    /// <summary>
    /// gets a structure and depopulates it
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SplitStructureBlock : PopulatorBlock
    {
        public SplitStructureBlock()
        {
            Help1 = "intro_splitstructure.htm";
            Help2 = "configuration_splitstructure.htm";
            Help3 = "";
        }
        public override void ChangePinStructure(Pin pin)
        {
            if (pin.StructureName == "")
            { return; }
            UpdateStructure(false, App.CurrentProject.GetStructure(pin.StructureName));
        }
        /// <summary>
        /// X starts at row 0, column 0, with no atom outputs until a structure is set.
        /// </summary>
        public static SplitStructureBlock CreateForLibrary()
        {
            SplitStructureBlock conf = new SplitStructureBlock();
            conf.Pins = new ArrayList();
            conf.Pins.Clear();
            conf.Pins.Add(new Pin("X", Pin.Types.Any, false, 0, 0));
            conf.BlockShape = Drawable.BlockShapes.Populator;
            conf.Name = "SplitStruct?";
            conf.ImageResource = "";
            return conf;
        }
        /// <summary>
        /// Same layout as the create block, but flag 0x00, X's address in bytes 9 to 11, and
        /// entries taken from the output pins.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            base.AnalyzePinAndFillCfgBuffer();
            byte[] pa;
            int atnum = 0;
            int pp = 9;
            PrimitiveModule.ConfigurationBuffer[8] = 0x00;
            if (!Atomic)
            {
                PrimitiveModule.ConfigurationBuffer[8] |= 0x02; // dato che iniziamo vediamo se siamo atomici o no
            }
            pa = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[pp] = pa[0];
            PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[1];
            PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[2];
            pp = 12;
            foreach (Pin p in Pins)
            {
                if (p.Output)
                {
                    pa = BitConverter.GetBytes(p.AbsoluteAddress);
                    PrimitiveModule.ConfigurationBuffer[pp] = (byte)Math.Min(255, p.ByteLen);
                    PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[0];
                    PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[1];
                    PrimitiveModule.ConfigurationBuffer[pp + 3] = pa[2];
                    pp += 4;
                    atnum++;
                }
            }
            if (atnum < 16)
            {
                PrimitiveModule.ConfigurationBuffer[pp] = 0;
            }
        }
    }
    /// <summary>
    /// sets a bit into a byte
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CreateByteBlock : BitManagerBlock
    {
        public CreateByteBlock()
        {
            Help1 = "intro_managebyte.htm";
            Help2 = "configuration_managebyte.htm";
            Help3 = "";
        }
        /// <summary>
        /// Y is at column 2, and the inputs B0 to B7 are on rows 0 to 7.
        /// </summary>
        public static CreateByteBlock CreateForLibrary()
        {
            CreateByteBlock block = new CreateByteBlock();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("Y", Pin.Types.Digital, true, 0, 2));
            block.Pins.Add(new Pin("B0", Pin.Types.Analog, false));
            block.Pins.Add(new Pin("B1", Pin.Types.Analog, false, 1));
            block.Pins.Add(new Pin("B2", Pin.Types.Analog, false, 2));
            block.Pins.Add(new Pin("B3", Pin.Types.Analog, false, 3));
            block.Pins.Add(new Pin("B4", Pin.Types.Analog, false, 4));
            block.Pins.Add(new Pin("B5", Pin.Types.Analog, false, 5));
            block.Pins.Add(new Pin("B6", Pin.Types.Analog, false, 6));
            block.Pins.Add(new Pin("B7", Pin.Types.Analog, false, 7));
            block.BlockShape = Drawable.BlockShapes.Analog;
            block.Name = "CreateByte?";
            block.ImageResource = "";
            return block;
        }
        /// <summary>
        /// The base is not called and no Atomic bit is set. Each entry is three address bytes
        /// followed by a one-bit mask, the reverse of the structure entries, which start with the
        /// length byte.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            byte[] pa;
            int pp = 9;
            PrimitiveModule.ConfigurationBuffer[8] = 0x01;
            pa = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[pp] = pa[0];
            PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[1];
            PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[2];
            pp = 12;
            foreach (Pin p in Pins)
            {
                if (!p.Output)
                {
                    pa = BitConverter.GetBytes(p.AbsoluteAddress);
                    PrimitiveModule.ConfigurationBuffer[pp] = pa[0];
                    PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[1];
                    PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[2];
                    // The mask has only the pin's bit set. For example, Bit 3 gives 1 << 3 = 0x08,
                    // and Bit 7 gives 0x80.
                    PrimitiveModule.ConfigurationBuffer[pp + 3] = (byte)(1 << (p.Bit));
                    pp += 4;
                }
            }
        }
    }
    /// <summary>
    /// gets a bit from a byte
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SplitByteBlock : BitManagerBlock
    {
        public SplitByteBlock()
        {
            Help1 = "intro_managebyte.htm";
            Help2 = "configuration_managebyte.htm";
            Help3 = "";
        }
        /// <summary>
        /// X is at column 0, and the outputs B0 to B7 are on rows 0 to 7 in column 2.
        /// </summary>
        public static SplitByteBlock CreateForLibrary()
        {
            SplitByteBlock block = new SplitByteBlock();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.Digital, false, 0, 0));
            block.Pins.Add(new Pin("B0", Pin.Types.Analog, true, 0, 2));
            block.Pins.Add(new Pin("B1", Pin.Types.Analog, true, 1, 2));
            block.Pins.Add(new Pin("B2", Pin.Types.Analog, true, 2, 2));
            block.Pins.Add(new Pin("B3", Pin.Types.Analog, true, 3, 2));
            block.Pins.Add(new Pin("B4", Pin.Types.Analog, true, 4, 2));
            block.Pins.Add(new Pin("B5", Pin.Types.Analog, true, 5, 2));
            block.Pins.Add(new Pin("B6", Pin.Types.Analog, true, 6, 2));
            block.Pins.Add(new Pin("B7", Pin.Types.Analog, true, 7, 2));
            block.BlockShape = Drawable.BlockShapes.Analog;
            block.Name = "SplitByte?";
            block.ImageResource = "";
            return block;
        }
        /// <summary>
        /// Mirror of CreateByteBlock: flag 0x00, X's address, then one address-and-mask entry per
        /// output pin.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            byte[] pa;
            int pp = 9;
            PrimitiveModule.ConfigurationBuffer[8] = 0x00;
            pa = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[pp] = pa[0];
            PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[1];
            PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[2];
            pp = 12;
            foreach (Pin p in Pins)
            {
                if (p.Output)
                {
                    pa = BitConverter.GetBytes(p.AbsoluteAddress);
                    PrimitiveModule.ConfigurationBuffer[pp] = pa[0];
                    PrimitiveModule.ConfigurationBuffer[pp + 1] = pa[1];
                    PrimitiveModule.ConfigurationBuffer[pp + 2] = pa[2];
                    PrimitiveModule.ConfigurationBuffer[pp + 3] = (byte)(1 << (p.Bit));
                    pp += 4;
                }
            }
        }
    }
}
