/*
 * These classes define PLC code blocks that fill a 108-byte configuration buffer with the
 * addresses of their pins. PopulatorBlockWce rebuilds its member pins from a project structure
 * type. It keeps its grid size in serialized fields so the shape can be rebuilt after loading.
 * CreateStructureBlockWce puts the members on inputs and SplitStructureBlockWce puts them on
 * outputs, and both write the same layout: byte 20 a direction flag, 24 the structure pin address,
 * 28 onward one 4-byte address per member, 92 onward one length byte per member.
 * CreateDataBlockWce writes that layout for its L and H inputs, and its Type property retypes
 * pins, so the pins from CreateForLibrary must exist before Type is set or the buffer is filled.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using CalvoRix.Lib;

namespace PLCSketch
{
    /// <summary>
    /// Base of the create and split structure blocks: member pins are replaced from a structure
    /// type, and the grid size is mirrored into serialized fields so that loading restores it.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class PopulatorBlockWce : CodeBlockWce
    {
        /// <summary>
        /// 108 bytes hold the layout exactly: 16 member addresses fill 28..91 (28 + 16*4 = 92) and
        /// 16 length bytes fill 92..107.
        /// </summary>
        const int CONFIG_BUFFER = 108;

        /// <summary>
        /// Persisted copy of Rows, written at the end of UpdateStructure and copied back into Rows
        /// by AfterDeserialize.
        /// </summary>
        [BinSerializable(300)]
        public int VarRows;

        [BinSerializable(301)]
        public int VarColumns;

        /// <summary>
        /// Defaults of 3 rows by 6 columns match the empty layout that UpdateStructure falls back
        /// to when no structure is set.
        /// </summary>
        public PopulatorBlockWce()
            : base()
        {
            PrimitiveModule.ISC = 0x0c;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 104;

            VarRows = 3;
            VarColumns = 6;

            Help1 = "intro_wm.htm";
            Help2 = "configuration_pwm.htm";
            Help3 = "";
        }

        /// <summary>
        /// Rows and Columns are restored from the serialized copies before CreateCompatibleShape,
        /// so the drawn block has the size that matched its pins when it was saved.
        /// </summary>
        public override void AfterDeserialize()
        {
            Columns = VarColumns;
            Rows = VarRows;
            CreateCompatibleShape();
        }

        /// <summary>
        /// Writes nothing here; the subclasses call this first and then fill the buffer themselves.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
        }

        /// <summary>
        /// Keeps the current pins when the new structure has at most 16 atoms, the same count as
        /// the current member pins, and the same types in the same order; only names are copied
        /// then, and connections survive. Anything else, null included, clears the member pins and
        /// connections (after an optional Yes/No prompt) and rebuilds them. Example: members
        /// U8,U8,U16 and atoms U8,U8,U16 keep their links; a fourth atom forces a rebuild.
        /// </summary>
        public void UpdateStructure(bool showdialog, StructType newstructtype)
        {
            bool boolstruct = true;
            StructType structtype = null;

            // Only member pins are collected: outputs on a split block, inputs on a create block,
            // so the structure pin itself (input X or output Y) is never in the list.
            List<Pin> oldlist = new List<Pin>();
            foreach (Pin p in Pins)
            {
                if (((this is SplitStructureBlockWce) == true) && (p.Output == true))
                {
                    oldlist.Add(p);
                }
                if (((this is CreateStructureBlockWce) == true) && (p.Output == false))
                {
                    oldlist.Add(p);
                }
            }

            if (newstructtype != null)
            {
                structtype = newstructtype;
                // The 16-atom limit matches the 16 address slots and 16 length bytes of the
                // buffer; a larger structure is dropped and the block is reset to its empty
                // layout.
                if (structtype.Atoms.Count > 16)
                {
                    boolstruct = false;
                    structtype = null;
                }
                else if (structtype.Atoms.Count == oldlist.Count)
                {
                    // Atoms and old pins are matched by index, so the same types in another order
                    // still force a rebuild.
                    for (int I = 0; I < oldlist.Count; I++)
                    {
                        if (((Atom)structtype.Atoms[I]).Type != oldlist[I].Type)
                        {
                            boolstruct = false;
                            break;
                        }
                    }

                    // Names are copied even when a type mismatch was found; in that case the
                    // rebuild below replaces these pins anyway.
                    for (int I = 0; I < oldlist.Count; I++)
                    {
                        if (((Atom)structtype.Atoms[I]).Name != oldlist[I].Text)
                        {
                            oldlist[I].Text = ((Atom)structtype.Atoms[I]).Name;
                        }
                    }
                }
                else
                {
                    boolstruct = false;
                }
            }
            else
            {
                // A null structure always rebuilds, leaving the block with no member pins.
                boolstruct = false;
            }

            if (boolstruct == false)
            {
                if (showdialog == true)
                {
                    // Answering No leaves pins, connections and grid untouched. The
                    // ChangePinStructure callers pass false, so they rebuild without asking.
                    if (MessageBox.Show(App.Resources.GetString("QUESTION_STRUCTDISCONNECTBLOCK"), App.Resources.GetString("CAPTION_POPULATOR"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                    {
                        return;
                    }
                }

                // Every connection of the block is dropped here, the structure pin's included, not
                // only the member pins' connections.
                this.DisconnectAll();
                string maxname = "";

                // Elimino tutti quelli vecchi
                foreach (Pin p in oldlist)
                {
                    Pins.Remove(p);
                }

                int cnt = 0;

                if (structtype != null)
                {
                    // One row per atom; for example, 5 atoms give a 5-row block.
                    Rows = structtype.Atoms.Count;
                    foreach (Atom atom in structtype.Atoms)
                    {
                        // cerco l'elemento atom che e' di lunghezza massima
                        if (atom.Name.Length > maxname.Length)
                        {
                            maxname = atom.Name;
                        }
                    }

                    // The structure pin takes the structure's name on either block kind, so the
                    // pin shows which structure it carries.
                    if ((this is SplitStructureBlockWce) == true)
                    {
                        GetPin("X").StructureName = structtype.Name;
                    }
                    if ((this is CreateStructureBlockWce) == true)
                    {
                        GetPin("Y").StructureName = structtype.Name;
                    }
                }
                else
                {
                    if ((this is SplitStructureBlockWce) == true)
                    {
                        GetPin("X").StructureName = "";
                    }
                    if ((this is CreateStructureBlockWce) == true)
                    {
                        GetPin("Y").StructureName = "";
                    }
                    // With no structure the block returns to its default 3 by 6 size and the
                    // structure pin loses its name.
                    Rows = 3;
                }
                // The width is always 6 after a rebuild, which puts split outputs and the create
                // block's Y in column 5.
                Columns = 6;

                // Aggiungo tutti i nuovi
                if (structtype != null)
                {
                    foreach (Atom atom in structtype.Atoms)
                    {
                        if ((this is SplitStructureBlockWce) == true)
                        {
                            // Row is the atom's index (cnt), so pins appear in atom order; split
                            // members sit in the last column as outputs, create members in column
                            // 0 as inputs.
                            Pins.Add(new Pin(atom.Name, atom.Type, true, cnt, Columns - 1, Pin.PinType.PIN_TYPE_RECTANGLE));
                        }
                        else
                        {
                            Pins.Add(new Pin(atom.Name, atom.Type, false, cnt, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
                        }

                        // Recupero da Atom le informazioni (secondarie ma potrebbero essere utili inmseguito tipo il commento ed eventuali info su Min/Max e/o subset di bit)
                        Pin NewPin = this.GetPin(atom.Name);
                        NewPin.Formula = atom.Formula;
                        NewPin.EU = atom.EU;
                        NewPin.Digits = atom.Digits;
                        NewPin.Deadband = atom.Deadband;
                        NewPin.InvFormula = atom.InvFormula;
                        NewPin.MinValue = atom.MinValue;
                        NewPin.MaxValue = atom.MaxValue;
                        NewPin.OneText = atom.OneText;
                        NewPin.ZeroText = atom.ZeroText;
                        NewPin.Parent = this;

                        cnt++;
                    }
                    this.LinkPins();
                }

                if ((this is CreateStructureBlockWce) == true)
                {
                    // Y is kept in the last column so it stays on the right edge whatever width
                    // the rebuild set.
                    GetPin("Y").Column = Columns - 1;
                }

                CreateCompatibleShape();

                // Saving the final size here is what lets AfterDeserialize rebuild the same shape
                // later.
                VarColumns = Columns;
                VarRows = Rows;
            }
        }
    }

    /// <summary>
    /// Block whose inputs are the structure members and whose single output Y is the assembled
    /// structure.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CreateStructureBlockWce : PopulatorBlockWce
    {
        public CreateStructureBlockWce()
            : base()
        {

            this.Help1 = "intro_createstructure.htm";
            this.Help2 = "configuration_createstructure.htm";
            this.Help3 = "";
        }

        /// <summary>
        /// A pin with no structure name is ignored; otherwise the structure is looked up in the
        /// current project and the block is rebuilt without a prompt.
        /// </summary>
        public override void ChangePinStructure(Pin pin)
        {
            if (pin.StructureName == "") return;
            UpdateStructure(false, App.CurrentProject.GetStructure(pin.StructureName));
        }

        /// <summary>
        /// The library instance has only Y, at row 0 column 5; member inputs are added once a
        /// structure is chosen through UpdateStructure.
        /// </summary>
        public static CreateStructureBlockWce CreateForLibrary()
        {
            CreateStructureBlockWce result = new CreateStructureBlockWce();

            result.Pins = new ArrayList();

            result.Pins.Clear();
            result.Pins.Add(new Pin("Y", Pin.Types.TYPE_VARSTRUC, true, 0, 5, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.GetPin("Y").HaveToConnect = true;

            result.BlockShape = BlockShapes.SHAPE_1x6;
            result.Name = "CreateStruct?";
            result.ImageResource = "";

            return result;
        }

        /// <summary>
        /// Layout: byte 20 = 1, Y address at 24..27, each input address at 28 + 4*i, each input
        /// length at 92 + i, then a zero after the last length.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            base.AnalyzePinAndFillCfgBuffer();

            byte[] TempBuf;
            int cnt = 0;
            int baseoffset = 24;

            // 1 marks the create direction; the split block writes 0 here.
            PrimitiveModule.ConfigurationBuffer[20] = 0x01;

            // BitConverter gives the four bytes of the int in the host byte order, and they are
            // copied one by one into 24..27.
            TempBuf = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[baseoffset + 0] = TempBuf[0];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 1] = TempBuf[1];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 2] = TempBuf[2];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 3] = TempBuf[3];

            // Member slots start after the structure address; the 16th member uses 88..91.
            baseoffset = 28;
            int cnt2 = 0;
            foreach (Pin p in Pins)
            {
                if (p.Output == false)
                {
                    TempBuf = BitConverter.GetBytes(p.AbsoluteAddress);
                    // The length byte is capped at 255 so a longer pin still fits in one byte.
                    this.PrimitiveModule.ConfigurationBuffer[(cnt2) + 92] = (byte)Math.Min(0xff, p.ByteLen);

                    PrimitiveModule.ConfigurationBuffer[baseoffset + 0] = TempBuf[0];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 1] = TempBuf[1];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 2] = TempBuf[2];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 3] = TempBuf[3];

                    baseoffset += 4;
                    cnt++;
                    cnt2++;
                }
            }

            // The zero marks the end of the length list. Example: 3 members put lengths at 92..94
            // and the zero at 95; with 16 members the index would be 108, one past the buffer, so
            // the check skips it.
            if (cnt < 16)
            {
                PrimitiveModule.ConfigurationBuffer[cnt2 + 92] = 0; // Viene messo uno zero per il prossimo
            }
        }
    }

    /// <summary>
    /// Block whose input X is a structure and whose outputs are its members.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SplitStructureBlockWce : PopulatorBlockWce
    {
        public SplitStructureBlockWce()
            : base()
        {

            this.Help1 = "intro_splitstructure.htm";
            this.Help2 = "configuration_splitstructure.htm";
            this.Help3 = "";
        }

        /// <summary>
        /// Same handling as on the create block: an empty structure name is ignored, otherwise the
        /// block is rebuilt from the project's structure.
        /// </summary>
        public override void ChangePinStructure(Pin pin)
        {
            if (pin.StructureName == "") return;
            UpdateStructure(false, App.CurrentProject.GetStructure(pin.StructureName));
        }

        /// <summary>
        /// The library instance has only input X at row 0 column 0; the outputs come from
        /// UpdateStructure.
        /// </summary>
        public static SplitStructureBlockWce CreateForLibrary()
        {
            SplitStructureBlockWce result = new SplitStructureBlockWce();

            result.Pins = new ArrayList();

            result.Pins.Clear();
            result.Pins.Add(new Pin("X", Pin.Types.TYPE_VARSTRUC, false, 0, 0, Pin.PinType.PIN_TYPE_RECTANGLE));

            result.BlockShape = BlockShapes.SHAPE_1x6;
            result.Name = "SplitStruct?";
            result.ImageResource = "";

            return result;
        }

        /// <summary>
        /// Same layout as the create block, but byte 20 is 0, offset 24 holds X, and the member
        /// list is built from the output pins.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            base.AnalyzePinAndFillCfgBuffer();

            byte[] TempBuf;
            int cnt = 0;
            int baseoffset = 24;

            PrimitiveModule.ConfigurationBuffer[20] = 0x00;

            TempBuf = BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[baseoffset + 0] = TempBuf[0];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 1] = TempBuf[1];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 2] = TempBuf[2];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 3] = TempBuf[3];

            baseoffset = 28;
            int cnt2 = 0;
            foreach (Pin p in Pins)
            {
                if (p.Output == true)
                {
                    TempBuf = BitConverter.GetBytes(p.AbsoluteAddress);
                    this.PrimitiveModule.ConfigurationBuffer[(cnt2) + 92] = (byte)Math.Min(0xff, p.ByteLen);

                    PrimitiveModule.ConfigurationBuffer[baseoffset + 0] = TempBuf[0];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 1] = TempBuf[1];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 2] = TempBuf[2];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 3] = TempBuf[3];

                    baseoffset += 4;
                    cnt++;
                    cnt2++;
                }
            }

            // Terminator after the last output length, skipped at 16 members because 92 + 16 is
            // past the buffer.
            if (cnt < 16)
            {
                PrimitiveModule.ConfigurationBuffer[cnt2 + 92] = 0; // Viene messo uno zero per il prossimo
            }
        }
    }

    /// <summary>
    /// Same buffer size and timing values as PopulatorBlockWce, but with no structure handling and
    /// no serialized grid size.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Populator2BlockWce : CodeBlockWce
    {
        const int CONFIG_BUFFER = 108;

        public Populator2BlockWce()
            : base()
        {
            PrimitiveModule.ISC = 0x0c;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 104;

            this.Help1 = "intro_wm.htm";
            this.Help2 = "configuration_pwm.htm";
            this.Help3 = "";
        }

        public override void AnalyzePinAndFillCfgBuffer()
        {
        }
    }

    /// <summary>
    /// Block that combines inputs L and H into output Y, with widths and signedness chosen through
    /// Type.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CreateDataBlockWce : Populator2BlockWce
    {
        public enum Types : int
        {
            CREATE_8u8u_16u = 0,
            CREATE_8u8u_16s = 1,
            CREATE_8s8s_16s = 2,
            CREATE_16u16u_32u = 3,
            CREATE_16u16u_32s = 4,
            CREATE_16s16s_32s = 5,
        }

        const int CONFIG_BUFFER = 108;

        /// <summary>
        /// Serialized value behind Type; writing this field directly does not retype the pins, only
        /// the Type setter does.
        /// </summary>
        [BinSerializable(300)]
        public Types ExtendedType;

        public Types Type
        {
            get
            {
                return ExtendedType;
            }
            set
            {
                ExtendedType = value;

                // The value is stored before the switch, so a number outside the six cases is kept
                // while the pin types stay as they were.
                switch (ExtendedType)
                {
                    case Types.CREATE_8u8u_16u:
                        GetPin("L").Type = Pin.Types.TYPE_U8;
                        GetPin("H").Type = Pin.Types.TYPE_U8;
                        GetPin("Y").Type = Pin.Types.TYPE_U16;
                        break;
                    case Types.CREATE_8u8u_16s:
                        GetPin("L").Type = Pin.Types.TYPE_U8;
                        GetPin("H").Type = Pin.Types.TYPE_U8;
                        GetPin("Y").Type = Pin.Types.TYPE_S16;
                        break;
                    case Types.CREATE_8s8s_16s:
                        GetPin("L").Type = Pin.Types.TYPE_S8;
                        GetPin("H").Type = Pin.Types.TYPE_S8;
                        GetPin("Y").Type = Pin.Types.TYPE_S16;
                        break;
                    case Types.CREATE_16u16u_32u:
                        GetPin("L").Type = Pin.Types.TYPE_U16;
                        GetPin("H").Type = Pin.Types.TYPE_U16;
                        GetPin("Y").Type = Pin.Types.TYPE_U32;
                        break;
                    case Types.CREATE_16u16u_32s:
                        GetPin("L").Type = Pin.Types.TYPE_U16;
                        GetPin("H").Type = Pin.Types.TYPE_U16;
                        GetPin("Y").Type = Pin.Types.TYPE_S32;
                        break;
                    case Types.CREATE_16s16s_32s:
                        GetPin("L").Type = Pin.Types.TYPE_S16;
                        GetPin("H").Type = Pin.Types.TYPE_S16;
                        GetPin("Y").Type = Pin.Types.TYPE_S32;
                        break;
                }
            }
        }

        public CreateDataBlockWce()
            : base()
        {
            this.Help1 = "intro_createtype.htm";
            this.Help2 = "configuration_createtype.htm";
            this.Help3 = "";
        }

        /// <summary>
        /// L at row 0 and H at row 2 on the left, Y at row 1 column 2 on the right, matching the
        /// 1x3 shape and the default U8, U8 to U16 pins.
        /// </summary>
        public static CreateDataBlockWce CreateForLibrary()
        {
            CreateDataBlockWce result = new CreateDataBlockWce();

            result.Pins = new ArrayList();

            result.Pins.Clear();
            result.Pins.Add(new Pin("L", Pin.Types.TYPE_U8, false, 0, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("H", Pin.Types.TYPE_U8, false, 2, 0, Pin.PinType.PIN_TYPE_RECTANGLE));
            result.Pins.Add(new Pin("Y", Pin.Types.TYPE_U16, true, 1, 2, Pin.PinType.PIN_TYPE_RECTANGLE));

            result.BlockShape = BlockShapes.SHAPE_1x3;
            result.Name = "CreateData?";
            result.ImageResource = "";

            return result;
        }

        /// <summary>
        /// Inputs are written in Pins order. With the library pins, L's address goes to 28..31, H's
        /// to 32..35, their lengths to 92 and 93, and the terminator to 94.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            base.AnalyzePinAndFillCfgBuffer();

            byte[] TempBuf;
            int cnt = 0;
            int baseoffset = 24;

            PrimitiveModule.ConfigurationBuffer[20] = 0x01;

            TempBuf = BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
            PrimitiveModule.ConfigurationBuffer[baseoffset + 0] = TempBuf[0];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 1] = TempBuf[1];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 2] = TempBuf[2];
            PrimitiveModule.ConfigurationBuffer[baseoffset + 3] = TempBuf[3];

            baseoffset = 28;
            int cnt2 = 0;
            foreach (Pin p in Pins)
            {
                if (p.Output == false)
                {
                    TempBuf = BitConverter.GetBytes(p.AbsoluteAddress);
                    this.PrimitiveModule.ConfigurationBuffer[(cnt2) + 92] = (byte)Math.Min(0xff, p.ByteLen);

                    PrimitiveModule.ConfigurationBuffer[baseoffset + 0] = TempBuf[0];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 1] = TempBuf[1];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 2] = TempBuf[2];
                    PrimitiveModule.ConfigurationBuffer[baseoffset + 3] = TempBuf[3];

                    baseoffset += 4;
                    cnt++;
                    cnt2++;
                }
            }

            if (cnt < 16)
            {
                PrimitiveModule.ConfigurationBuffer[cnt2 + 92] = 0; // Viene messo uno zero per il prossimo
            }
        }
    }
}
