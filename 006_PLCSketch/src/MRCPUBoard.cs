/*
 * MRCPUBoard is a remote board with a 0x21-byte configuration buffer. Both constructors set the
 * same fields. Because ReadMessage and WriteMessage are assigned a second time, both end up true.
 * CreateStructures adds two structure types to a project, XIStruct and XOStruct, and adds each
 * only if the project has none of that name yet. Each type holds two INT atoms and then four REAL
 * atoms.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;

using AnalogPoint = RalroVio.Controls.Pin;
using DigitalPoint = RalroVio.Controls.Pin;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MRCPUBoard : BoardBase
    {
        public MRCPUBoard()
        {
            this.CFGAddress = 0;
            this.ReadMessage = true;
            this.WriteMessage = false;
            // 0x21 gives a 33-byte configuration buffer.
            ConfigurationBuffer = new byte[0x21];
            SlotMask = 0x60;
            Name = "MR-CPU";
            Remark = "Scheda di Espansione Autonoma";

            Remote = true;
            Internal = false;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;

            Image = "IMG_PLC_CPUSA";
        }
        
        public MRCPUBoard (PLC plc) : base (plc)
        {
            this.CFGAddress = 0;
            this.ReadMessage = true;
            this.WriteMessage = false;
            this.ConfigurationBuffer = new byte[0x21];
            SlotMask = 0x60;
            Name = "MR-CPU";
            Remark = "Scheda di Espansione Autonoma";

            Remote = true;
            Internal = false;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;

            Image = "IMG_PLC_CPUSA";
        }

        /// <summary>
        /// The same name is used for the lookup and for the new type in CreateStructures, so a
        /// second call finds the structure it created before.
        /// </summary>
        public string GetInStructure()
        {
            return "XIStruct";
        }

        public string GetOutStructure()
        {
            return "XOStruct";
        }

        /// <summary>
        /// A null project does nothing. Each structure is added only when GetStructure returns
        /// null, so repeated calls add no duplicates and never replace an existing type of the same
        /// name.
        /// </summary>
        public void CreateStructures(Project prj)
        {
            if (prj == null) return;

            if (prj.GetStructure(GetInStructure()) == null)
            {
                StructType stype = new StructType();
                stype.Name = GetInStructure();
                // The two INT atoms are added before the REAL atoms, so the status and the digital
                // states come first in the atom order.
                stype.AddAtom("XIStatus", "Stato", RalroVio.Controls.Pin.Types.INT);
                stype.AddAtom("XDI", "Stati Digitali", RalroVio.Controls.Pin.Types.INT);

                // Each REAL atom is built field by field with the range -32768 to 32767, the span
                // of a signed 16-bit integer.
                Atom atom = new Atom();
                atom.EU = "";
                atom.Name = "XI1";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                atom = new Atom();
                atom.EU = "";
                atom.Name = "XI2";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                atom = new Atom();
                atom.EU = "";
                atom.Name = "XI3";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                atom = new Atom();
                atom.EU = "";
                atom.Name = "XI4";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                // The type is added to the project only after all six atoms are in place.
                prj.Structures.Add(stype);
            }

            // The output structure repeats the input pattern, with XO names in place of XI.
            if (prj.GetStructure(GetOutStructure()) == null)
            {
                StructType stype = new StructType();
                stype.Name = GetOutStructure();
                stype.AddAtom("XOStatus", "Stato", RalroVio.Controls.Pin.Types.INT);
                stype.AddAtom("XDO", "Stati Digitali", RalroVio.Controls.Pin.Types.INT);

                Atom atom = new Atom();
                atom.EU = "";
                atom.Name = "XO1";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                atom = new Atom();
                atom.EU = "";
                atom.Name = "XO2";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                atom = new Atom();
                atom.EU = "";
                atom.Name = "XO3";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                atom = new Atom();
                atom.EU = "";
                atom.Name = "XO4";
                atom.Remark = "";
                atom.Formula = "";
                atom.InvFormula = "";
                atom.MinValue = -32768;
                atom.MaxValue = 32767;
                atom.Type = RalroVio.Controls.Pin.Types.REAL;
                stype.Atoms.Add(atom);

                prj.Structures.Add(stype);
            }
        }
    }
}
