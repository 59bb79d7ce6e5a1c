/*
 * Models one PLC board: a named card in a local or remote slot that holds ordered lists of analog
 * inputs (ADCs), analog outputs (DACs), digital inputs and outputs, plus I2C and RS485 message
 * lists. Fields tagged BinSerializable, numbered 0 to 16, are the serialized part, while the other
 * fields carry no tag. Add methods append a channel to the end of its list and RemoveLast methods
 * drop the tail, so a channel's place in its list is its position on the board. CopyIOData carries
 * remarks and hardware settings from another board onto channels with the same name. Subclasses
 * can override CompleteAdd, AddDI and the two buffer getters.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using LorleLor.Serialization;
using SelriVo.Designer;
using SelriVo.IO;


namespace PLCSketch
{
    public class Board
    {
        public enum GroupTypes
        {
            ADCs, DACs, IOs, Mix, ProgLocalSlaves, ProgRemoteSlaves, Others, ModbusRTUDevices, RemoteDevices
        }

        [BinSerializable(0)]
        public String Name;
        [BinSerializable(1)]
        public String Remark;
        [BinSerializable(2)]
        public int Slot;
        [BinSerializable(3)]
        public int RemoteSlot;
        [BinSerializable(4)]
        public bool Remote;
        [BinSerializable(5)]
        public bool Internal;
        [BinSerializable(6)]
        public ArrayList ADCs;
        [BinSerializable(7)]
        public ArrayList DACs;
        [BinSerializable(8)]
        public ArrayList DIs;
        [BinSerializable(9)]
        public ArrayList DOs;
        [BinSerializable(10)]
        public String LinkedDDC;
        [BinSerializable(11)]
        public ArrayList I2CMessages;
        [BinSerializable(12)]
        public ArrayList RS485Messages;

        [BinSerializable(13)]
        public string ReservedString1;
        [BinSerializable(14)]
        public string ReservedString2;

        /// <summary>
        /// Only bit 0 is used in this class, through NotTransferIO.
        /// </summary>
        [BinSerializable(15)]
        public int Flags;
        [BinSerializable(16)]
        public int SerialNumber;

        public int BusCurrentmA;

        public String Image;

        public List<XI> XIs;
        public List<XO> XOs;
        public List<XDI> XDIs;
        public List<XDO> XDOs;

        public PLC PLC;

        public bool ComGlobalStatus;
        public bool DiagnosticGlobalStatus;

        public bool IsSmartBoard;

        /// <summary>
        /// Unlike the PLC constructor, this one sets SerialNumber to 80000, BusCurrentmA to 25 and
        /// Flags to 0. It leaves PLC null, so AddADC skips FillVariableByEU until PLC is assigned.
        /// </summary>
        public Board()
        {
            ReservedString1 = "";
            ReservedString2 = "";

            LinkedDDC = "";
            ADCs = new ArrayList(8);
            DACs = new ArrayList(8);
            DIs = new ArrayList(8);
            DOs = new ArrayList(8);
            XIs = new List<XI>();
            XOs = new List<XO>();
            XDIs = new List<XDI>();
            XDOs = new List<XDO>();
            I2CMessages = new ArrayList(8);
            RS485Messages = new ArrayList(8);
            Name = "Board";
            Remark = "";
            Remote = false;
            Internal = false;
            SerialNumber = 80000;
            BusCurrentmA = 25;
            Flags = 0;

        }
        /// <summary>
        /// Empty hook that subclasses can override.
        /// </summary>
        public virtual void CompleteAdd(PLC plc)
        {
        }

        public byte LocalRemoteSlot
        {
            // Picks RemoteSlot when Remote is set and Slot otherwise; the byte cast keeps only the
            // low 8 bits, so a slot of 260 gives 4.
            get { return (Remote) ? (byte)RemoteSlot : (byte)Slot; }
        }
        public bool NotTransferIO
        {
            // Tests bit 0 only, whatever the other bits hold.
            get { return (Flags & 0x01) == 1; }
            set
            {
                // True ORs in bit 0; false masks Flags with 0xfe.
                if (value)
                    Flags |= 0x01;
                else
                    Flags &= 0xfe;
            }
        }
        /// <summary>
        /// Each source channel is compared with every local channel of the same kind by Name. Local
        /// channels with no match keep their values. If a name appears twice in the source, the
        /// later entry's Remark and Hardware win.
        /// </summary>
        public void CopyIOData(Board srcboard)
        {
            foreach (ADC adc in srcboard.ADCs)
                foreach (ADC ladc in ADCs)
                    if (ladc.Name == adc.Name)
                    {
                        ladc.Remark = adc.Remark;
                        ladc.Hardware = adc.Hardware;
                    }
            foreach (DAC dac in srcboard.DACs)
                foreach (DAC ldac in DACs)
                    if (ldac.Name == dac.Name)
                    {
                        ldac.Remark = dac.Remark;
                        ldac.Hardware = dac.Hardware;
                    }
            foreach (DI di in srcboard.DIs)
                foreach (DI ldi in DIs)
                    if (ldi.Name == di.Name)
                    {
                        ldi.Remark = di.Remark;
                        ldi.Hardware = di.Hardware;
                    }
            foreach (DO Do in srcboard.DOs)
                foreach (DO lDo in DOs)
                    if (lDo.Name == Do.Name)
                    {
                        lDo.Remark = Do.Remark;
                        lDo.Hardware = Do.Hardware;
                    }
        }

        /// <summary>
        /// Leaves SerialNumber, BusCurrentmA, Flags, Remote and Internal at their type defaults of
        /// 0 or false.
        /// </summary>
        public Board(PLC plc)
        {
            ReservedString1 = "";
            ReservedString2 = "";

            LinkedDDC = "";
            I2CMessages = new ArrayList(8);
            RS485Messages = new ArrayList(8);
            ADCs = new ArrayList(8);
            DACs = new ArrayList(8);
            DIs = new ArrayList(8);
            DOs = new ArrayList(8);
            XIs = new List<XI>();
            XOs = new List<XO>();
            XDIs = new List<XDI>();
            XDOs = new List<XDO>();
            Name = "Board";
            Remark = "";
            PLC = plc;
        }

        /// <summary>
        /// A board with Internal set counts as neither a bus board nor a bus remote board.
        /// </summary>
        public bool BusBoard { get { return (!Internal && !Remote); } }
        public bool BusRemoteBoard { get { return (!Internal && Remote); } }
        /// <summary>
        /// The base versions return null and leave messages and address unchanged.
        /// </summary>
        public virtual byte[] GetI2CBuffers(ref int messages, ref IOPointer address) { return null; }
        public virtual byte[] GetRS485Buffers(ref int messages, ref IOPointer address) { return null; }

        /// <summary>
        /// The channel is added to the list before its hardware type is set. Engineering-unit
        /// variables are filled only when a PLC is attached.
        /// </summary>
        public ADC AddADC(ADCSetting.ADCChannelType compatiblehardware)
        {
            ADC tadc = new ADC();
            ADCs.Add(tadc);
            tadc.CompatibleHardwareType = compatiblehardware;
            if (PLC != null)
                tadc.FillVariableByEU(PLC);
            return tadc;
        }

        /// <summary>
        /// Stores an ADCExtended but returns it typed as ADC.
        /// </summary>
        public ADC AddADCExtended(ADCSetting.ADCChannelType compatiblehardware)
        {
            ADCExtended tadc = new ADCExtended();
            ADCs.Add(tadc);
            tadc.CompatibleHardwareType = compatiblehardware;
            if (PLC != null)
                tadc.FillVariableByEU(PLC);
            return tadc;
            
        }
        /// <summary>
        /// On an empty list, Count - 1 is -1, and RemoveAt throws ArgumentOutOfRangeException.
        /// </summary>
        public void RemoveLastADC() { ADCs.RemoveAt(ADCs.Count - 1); }
        public void RemoveLastDAC() { DACs.RemoveAt(DACs.Count - 1); }
        public void RemoveLastDI() { DIs.RemoveAt(DIs.Count - 1); }
        public void RemoveLastDO() { DOs.RemoveAt(DOs.Count - 1); }
        /// <summary>
        /// Unlike the ADC methods, DACs and DOs are added without any PLC-based filling.
        /// </summary>
        public DAC AddDAC()
        {

            DAC tdac = new DAC();
            DACs.Add(tdac);
            return tdac;
        }

        public DO AddDO()
        {
            DO tDo = new DO();
            DOs.Add(tDo);
            return tDo;
        }

        /// <summary>
        /// This is the only virtual Add method, so a subclass override decides what object DIs
        /// receives.
        /// </summary>
        public virtual DI AddDI()
        {
            DI tdi = new DI();
            DIs.Add(tdi);
            return tdi;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
