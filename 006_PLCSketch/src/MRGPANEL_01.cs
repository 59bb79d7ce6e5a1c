/*
 * MRGPANEL_01 is a remote panel with two 0-10V analog inputs, two analog outputs, two digital
 * inputs and two digital outputs. Only its PLC constructor adds these channels, with slot mask
 * 0x50 and 75 mA of bus current. When the board is added to a PLC, CompleteAdd makes sure the
 * project has XIStruct and XOStruct. These are the same names MRCPUBoard uses. Whichever board
 * runs first creates the types, and the other finds them and adds nothing.
 */
using System;
using System.Xml.Serialization;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MRGPANEL_01 : MRGPANEL
    {
        
        /// <summary>
        /// This constructor sets only the name and remark. No channels, image or slot mask are set
        /// here.
        /// </summary>
        public MRGPANEL_01()
        {
            this.Name = "HMI-G01";
            this.Remark = "Ritaratore Ambiente";
        }

        /// <summary>
        /// plc itself is dereferenced, so it must not be null. A null Project is handled by
        /// CreateStructures, which returns at once.
        /// </summary>
        public override void CompleteAdd(PLC plc)
        {
            Project prj = plc.Project;
            CreateStructures(prj);
        }

        /// <summary>
        /// These names match MRCPUBoard's, so both boards share one pair of structure types in a
        /// project.
        /// </summary>
        public override string GetInStructure()
        {
            return "XIStruct";
        }

        public override string GetOutStructure()
        {
            return "XOStruct";
        }

        /// <summary>
        /// Each structure is created only when the project lacks one of that name, so calling this
        /// more than once adds nothing new.
        /// </summary>
        public override void CreateStructures (Project prj)
        {
            if (prj == null) return;

            if (prj.GetStructure(GetInStructure()) == null)
            {
                StructType stype = new StructType();
                stype.Name = GetInStructure();
                // Status and digital states come first as INT atoms, then the four REAL atoms
                // follow.
                stype.AddAtom("XIStatus", "Stato", RalroVio.Controls.Pin.Types.INT);
                stype.AddAtom("XDI", "Stati Digitali", RalroVio.Controls.Pin.Types.INT);       

                // Each REAL atom gets the range -32768 to 32767, the span of a signed 16-bit
                // integer.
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

                // The input type is added only after all six of its atoms are built.
                prj.Structures.Add(stype);
            }

            // The output type follows the same pattern, with XO names in place of XI.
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

                // This adds the output type to the same project list as the input type.
                prj.Structures.Add(stype);
            }
        }
        
        /// <summary>
        /// Unlike the parameterless constructor, this one sets the image, slot mask, message flags
        /// and bus current, and it adds the channels.
        /// </summary>
        public MRGPANEL_01(PLC plc) : base (plc)
        {
            Name = "HMI-G01";
            Remark = "Ritaratore Ambiente";
            Internal = false;
            Image = "IMG_PLC_PANELG";

            SlotMask = 0x50;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 75;
            Remote = true;

            // The ADCs are added first, so ADCs[0] and ADCs[1] exist when the sensor settings
            // below are applied.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDAC();
            AddDAC();
            AddDI();
            AddDI();
            AddDO();
            AddDO();
            
            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
           }
    }
}
