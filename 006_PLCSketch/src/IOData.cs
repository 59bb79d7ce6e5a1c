/*
 * Defines the board types for this PLC model and the containers that number and address their
 * inputs and outputs. Each MR_ board constructor fills a 33-byte configuration buffer and creates
 * its DI, DO, ADC or DAC channels. Its GetRS485Buffers emits fixed 10-byte message records and
 * advances a shared IOPointer, so boards called one after another get consecutive address blocks.
 * Boards keeps the ordered board list, renames every channel after each change, hands out free
 * slots, and flattens the channels into lists. The IOPointer variants, PowerEvent, Schedulated and
 * PLCCompilerSettings are plain state holders or small helpers used with them.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using SelriVo;
using LorleLor.Serialization;

namespace PLCSketch
{
    #region Boards
    [FileVersion("CFG_V01")]
    public class MR_OUT8 : MLBoard
    {
        /// <summary>
        /// Only sets the descriptive fields and the empty 33-byte buffer; unlike the PLC
        /// constructor it creates no DO channels and leaves the buffer all zero.
        /// </summary>
        public MR_OUT8() : base()
        {
            ConfigurationBuffer = new byte[33];
            Name = "MR-OUT8";
            Remark = "8 Uscite Digitali";
            Image = "IMG_PLC_OUT8";
            CFGAddress = 0;
            BusCurrentmA = 70;
            Remote = true;
        }

        /// <summary>
        /// Configura la scheda MR_OUT8
        /// </summary>
        /// <param name="plc">Plc Target</param>
        public MR_OUT8(PLC plc):base(plc)
        {
            //0x76 0x05 0x3F 0x02 0x09 0x09 0x00 0x00 0x00 0x00 0x20 0x00
            ConfigurationBuffer = new byte[33];
            // Only bytes 0 to 11 are set below, so bytes 12 to 32 of the 33-byte buffer stay zero.
            Array.Clear(ConfigurationBuffer, 0, ConfigurationBuffer.Length);

            ConfigurationBuffer[0] = 0x76;
            ConfigurationBuffer[1] = 0x05;
            ConfigurationBuffer[2] = 0x3F;
            ConfigurationBuffer[3] = 0x02;
            ConfigurationBuffer[4] = 0x09;
            ConfigurationBuffer[5] = 0x09;
            ConfigurationBuffer[6] = 0x00;
            ConfigurationBuffer[7] = 0x00;
            ConfigurationBuffer[8] = 0x00;
            ConfigurationBuffer[9] = 0x00;
            ConfigurationBuffer[10] = 0x20;
            ConfigurationBuffer[11] = 0x00;
            CFGAddress = 0;

            Name = "MR-OUT8";
            Remark = "8 Uscite Digitali";
            Image = "IMG_PLC_OUT8";
            Remote = true;
            Internal = false;
            BusCurrentmA = 70;

            // Eight AddDO calls make eight DO channels, matching the DOCount step of 8 in
            // GetRS485Buffers; Boards.AdjustName later names them by their order here.
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
            AddDO();
        }

        /// <summary>
        /// Builds one 10-byte message for the eight outputs and advances the caller's pointer, so a
        /// caller that passes the same messages counter and IOPointer to every board in turn gets
        /// each board's DO block right after the previous one.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] data = new byte[10];
            byte[] arrayea = new byte[4];

            //Messaggio 1
            //DO
            data[0] = 0x02;
            // The cast keeps only the low byte of RemoteSlot, so slots above 255 would wrap.
            data[1] = (byte)RemoteSlot;
            data[2] = 0x67;
            // Only the first three bytes that BitConverter returns are copied, and their order
            // follows the machine's byte order; on a little-endian machine these are the three
            // low-order bytes, lowest first.
            arrayea = BitConverter.GetBytes(0x00FF0100);
            data[3] = arrayea[0];
            data[4] = arrayea[1];
            data[5] = arrayea[2];
            data[6] = 0x01;
            // The DO address is sent as its three low-order bytes; for example, with DOAddress 5
            // on a little-endian machine bytes 7 to 9 become 0x05, 0x00, 0x00.
            arrayea = BitConverter.GetBytes(address.DOAddress);
            data[7] = arrayea[0];
            data[8] = arrayea[1];
            data[9] = arrayea[2];

            // One address unit per board covers all eight outputs, while DOCount steps by the
            // channel count, so with a fresh IOPointer (DOAddress 0, DOCount 1) this board leaves
            // DOAddress 1 and DOCount 9.
            address.DOAddress += 1;
            address.DOCount += 8;

            // One increment per 10-byte record, so messages times 10 matches the total bytes
            // returned across boards.
            messages++;

            return data;
        }
    }

    [FileVersion("CFG_V01")]
    public class MR_IO44 : MLBoard
    {
        /// <summary>
        /// Sets only the descriptive fields and an all-zero buffer; no channels are created here.
        /// </summary>
        public MR_IO44()
            : base()
        {
            ConfigurationBuffer = new byte[33];
            Name = "MR-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Image = "IMG_PLC_IO44";
            CFGAddress = 0;
            Remote = true;
            BusCurrentmA = 25;
        }

        /// <summary>
        /// Configura La scheda MR_IO44
        /// </summary>
        /// <param name="plc">Plc Target</param>
        public MR_IO44(PLC plc)
            : base(plc)
        {
            //0x76 0x05 0x3F 0x02 0x09 0x09 0x00 0x00 0x00 0x00 0x20 0x00
            ConfigurationBuffer = new byte[33];
            Array.Clear(ConfigurationBuffer, 0, ConfigurationBuffer.Length);

            ConfigurationBuffer[0] = 0x76;
            ConfigurationBuffer[1] = 0x05;
            ConfigurationBuffer[2] = 0x3F;
            ConfigurationBuffer[3] = 0x02;
            ConfigurationBuffer[4] = 0x09;
            ConfigurationBuffer[5] = 0x09;
            ConfigurationBuffer[6] = 0x00;
            ConfigurationBuffer[7] = 0x00;
            ConfigurationBuffer[8] = 0x00;
            ConfigurationBuffer[9] = 0x00;
            ConfigurationBuffer[10] = 0x20;
            ConfigurationBuffer[11] = 0x00;
            CFGAddress = 0;

            Name = "MR-IO44";
            Remark = "4 Input Digitali 4 Uscite Digitali";
            Image = "IMG_PLC_IO44";
            Remote = true;
            Internal = false;
            BusCurrentmA = 25;
            //Ingressi digitali
            AddDI();
            // Four DIs and then four DOs; AdjustName numbers each kind separately, so the order of
            // kinds does not affect the names.
            AddDI();
            AddDI();
            AddDI();

            //Uscite digitali
            AddDO();
            AddDO();
            AddDO();
            AddDO();

        }

        /// <summary>
        /// Returns two 10-byte records, first the DI record and then the DO record, and increments
        /// messages once for each.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] data = new byte[20];
            byte[] arrayea = new byte[4];

            //Messaggio 1
            data[0] = 0x08;
            data[1] = (byte)RemoteSlot;
            data[2] = 0x65;
            arrayea = BitConverter.GetBytes(0x00FF0000);
            data[3] = arrayea[0];
            data[4] = arrayea[1];
            data[5] = arrayea[2];
            data[6] = 0x01;
            // The DI address is read into arrayea before the pointer moves, so this record carries
            // the board's starting address and the next board starts one unit later.
            arrayea = BitConverter.GetBytes(address.DIAddress);
            address.DIAddress += 1;
            // DICount grows by 8 even though the board has four DIs, the same step as the DO
            // record below.
            address.DICount += 8;
            data[7] = arrayea[0];
            data[8] = arrayea[1];
            data[9] = arrayea[2];

            messages++;

            //Messaggio 2
            data[10] = 0x02;
            // The second record has the same layout as the first: command byte, slot, function
            // byte, three constant bytes, a length byte, then three address bytes.
            data[11] = (byte)RemoteSlot;
            data[12] = 0x67;
            arrayea = BitConverter.GetBytes(0x00FF0100);
            data[13] = arrayea[0];
            data[14] = arrayea[1];
            data[15] = arrayea[2];
            data[16] = 0x01;
            arrayea = BitConverter.GetBytes(address.DOAddress);
            data[17] = arrayea[0];
            data[18] = arrayea[1];
            data[19] = arrayea[2];

            address.DOAddress += 1;
            address.DOCount += 8;

            messages++;

            return data;
        }
    }

    /// <summary>
    /// Analog board with four ADC inputs and four DAC outputs; the derived MR_AA44_ variants below
    /// only change the ADC sensor settings after this constructor runs.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class MR_AA44 : MLADCBoard
    {
        /// <summary>
        /// Sets only the descriptive fields and fixed addresses; no ADC or DAC channels are created
        /// and ConfigurationBuffer is not assigned here.
        /// </summary>
        public MR_AA44()
        {
            Name = "MR-AA";
            Remark = "";
            Image = "IMG_PLC_RAA44";
            CFGAddress = 0;
            ADCAddress = 0x30;
            TableAddress = 0x21;
            DiagnosticAddress = 0x130;

            Remote = true;
        }

        /// <summary>
        /// Configura la scheda MR_AA44
        /// </summary>
        /// <param name="plc">Plc Target</param>
        public MR_AA44(PLC plc)
            : base(plc)
        {
            //0x76 0x05 0x3F 0x02 0x09 0x09 0x00 0x00 0x00 0x00 0x20 0x00
            Array.Clear(ConfigurationBuffer, 0, ConfigurationBuffer.Length);

            // This constructor does not allocate ConfigurationBuffer and writes straight into it,
            // so the MLADCBoard(plc) constructor must already have created an array of at least 12
            // bytes.
            ConfigurationBuffer[0] = 0x76;
            ConfigurationBuffer[1] = 0x05;
            ConfigurationBuffer[2] = 0x3F;
            ConfigurationBuffer[3] = 0x02;
            ConfigurationBuffer[4] = 0x09;
            ConfigurationBuffer[5] = 0x09;
            ConfigurationBuffer[6] = 0x00;
            ConfigurationBuffer[7] = 0x00;
            ConfigurationBuffer[8] = 0x00;
            ConfigurationBuffer[9] = 0x00;
            ConfigurationBuffer[10] = 0x20;
            ConfigurationBuffer[11] = 0x00;
            CFGAddress = 0;
            ADCAddress = 0x30;
            TableAddress = 0x21;
            DiagnosticAddress = 0x130;

            Name = "MR-AA";
            Remark = "";
            Remote = true;
            Internal = false;
            Image = "IMG_PLC_RAA44";

            //adc
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            // All four inputs start as INPUT_010V; the R1700 and 420MA variants overwrite the type
            // on indexes 0 to 3, which depends on these four AddADC calls coming first.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);

            //dac
            AddDAC();
            AddDAC();
            AddDAC();
            AddDAC();
        }

        /// <summary>
        /// Returns two 10-byte records, analog inputs first and analog outputs second; each
        /// advances its address by 8 units for four channels.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] data = new byte[20];
            byte[] arrayea = new byte[4];

            //Messaggio 1
            data[0] = 0x08;
            data[1] = (byte)RemoteSlot;
            data[2] = 0x65;
            // Cast to UInt32 so BitConverter takes the four-byte overload; only the first three
            // bytes are copied into the record.
            arrayea = BitConverter.GetBytes((UInt32)0x27000030);
            data[3] = arrayea[0];
            data[4] = arrayea[1];
            data[5] = arrayea[2];
            data[6] = 0x08;
            arrayea = BitConverter.GetBytes(address.AIAddress);
            // The AI address moves 8 units while AICount moves by 4 channels, so from a fresh
            // IOPointer this board leaves AIAddress 8 and AICount 5.
            address.AIAddress += 0x08;
            address.AICount += 4;
            data[7] = arrayea[0];
            data[8] = arrayea[1];
            data[9] = arrayea[2];

            messages++;

            //Messaggio 2
            data[10] = 0x02;
            data[11] = (byte)RemoteSlot;
            data[12] = 0x67;
            arrayea = BitConverter.GetBytes((UInt32)0x27000020);
            data[13] = arrayea[0];
            data[14] = arrayea[1];
            data[15] = arrayea[2];
            data[16] = 0x08;
            arrayea = BitConverter.GetBytes(address.AOAddress);
            data[17] = arrayea[0];
            data[18] = arrayea[1];
            data[19] = arrayea[2];

            // Same step as the inputs: AOAddress grows by 8 and AOCount by 4 channels.
            address.AOAddress += 0x08;
            address.AOCount += 4;

            messages++;

            return data;
        }
    }

    [FileVersion("CFG_V01")]
    public class MR_AA44_010V : MR_AA44
    {
        /// <summary>
        /// Runs the parameterless MR_AA44 constructor first, so Name "MR-AA" is replaced here and
        /// no ADCs exist to adjust.
        /// </summary>
        public MR_AA44_010V()
        {
            Remote = true;
            Name = "MR-AA44-010V";
            Remark = "Scheda remota - 4 ingressi analogici 0-10V 4 uscite 0-10V";
        }

        /// <summary>
        /// Runs after MR_AA44(plc) has added four ADCs, then sets SensorID 0 and type INPUT_010V on
        /// each of them; a base constructor with fewer than four ADCs would make the index casts
        /// throw.
        /// </summary>
        public MR_AA44_010V(PLC plc) : base(plc)
        {
            Remote = true;
            Name = "MR-AA44-010V";
            Remark = "Scheda remota - 4 ingressi analogici 0-10V 4 uscite 0-10V";
            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
            ((ADC)ADCs[2]).SensorID = 0;
            ((ADC)ADCs[3]).SensorID = 0;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
    }

    [FileVersion("CFG_V01")]
    public class MR_AA44_R1700 : MR_AA44
    {
        public MR_AA44_R1700()
        {
            Remote = true;
            Name = "MR-AA44-R1700";
            Remark = "Scheda remota - 4 ingressi analogici 0-1700 Ohm 4 uscite 0-10V";
        }

        /// <summary>
        /// Same pattern as the 0-10V variant, but sets SensorID 0x17 and INPUT_R1700 on all four
        /// inputs created by the base constructor.
        /// </summary>
        public MR_AA44_R1700(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-AA44-R1700";
            Remark = "Scheda remota - 4 ingressi analogici 0-1700 Ohm 4 uscite 0-10V";
            ((ADC)ADCs[0]).SensorID = 0x17;
            ((ADC)ADCs[1]).SensorID = 0x17;
            ((ADC)ADCs[2]).SensorID = 0x17;
            ((ADC)ADCs[3]).SensorID = 0x17;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
        }
    }

    [FileVersion("CFG_V01")]
    public class MR_AA44_420MA : MR_AA44
    {
        public MR_AA44_420MA()
        {
            Remote = true;
            Name = "MR-AA44-420MA";
            Remark = "Scheda remota - 4 ingressi analogici 4-20mA 4 uscite 0-10V";
        }

        /// <summary>
        /// Same pattern again with SensorID 0x3C and INPUT_420mA; the four DAC outputs are left as
        /// the base created them.
        /// </summary>
        public MR_AA44_420MA(PLC plc)
            : base(plc)
        {
            Remote = true;
            Name = "MR-AA44-420MA";
            Remark = "Scheda remota - 4 ingressi analogici 4-20mA 4 uscite 0-10V";
            ((ADC)ADCs[0]).SensorID = 0x3C;
            ((ADC)ADCs[1]).SensorID = 0x3C;
            ((ADC)ADCs[2]).SensorID = 0x3C;
            ((ADC)ADCs[3]).SensorID = 0x3C;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
            ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_420mA;
        }

    }
    #endregion // Boards

    /// <summary>
    /// Ordered board collection; the list order decides slot numbers in AdjustSlot and channel
    /// names in AdjustName, and enumerating it yields the boards in that order.
    /// </summary>
    public class Boards : IEnumerable
    {
        /// <summary>
        /// The only field with a BinSerializable index; everything else is derived from the boards
        /// it holds.
        /// </summary>
        [BinSerializable(0)]
        public ArrayList boardslist;

        public Boards()
        {
            boardslist = new ArrayList();
        }

        /// <summary>
        /// Ritorna il numero di schede inserite
        /// </summary>
        public int Count
        {
            get { return boardslist.Count; }
        }

        /// <summary>
        /// Each change to the list (Add, Insert, Remove) ends with AdjustName, so channel names
        /// always follow the current order; slots are not recomputed automatically.
        /// </summary>
        public void Add(Board board)
        {
            boardslist.Add(board);

            AdjustName();
        }

        /// <summary>
        /// Inserting shifts every later board, so AdjustName renumbers their channels too: putting
        /// a 4-DI board at index 0 moves the old DI.1 to DI.5.
        /// </summary>
        public void Insert(int index, Board board)
        {
            boardslist.Insert(index, board);

            AdjustName();
        }

        public void Remove(Board board)
        {
            boardslist.Remove(board);

            AdjustName();
        }

        /// <summary>
        /// Uses ArrayList equality, which is reference equality unless Board overrides Equals;
        /// returns -1 when absent.
        /// </summary>
        public int IndexOf(Board board)
        {
            return boardslist.IndexOf(board);
        }

        /// <summary>
        /// Cerca il puntamento disponibile per Insertboard ritorna -1 se non trova nulla
        /// </summary>
        public int NextAvailableSlot(Board insertboard)
        {
            // Non-BoardBase boards fall back to the parameterless search over slots 0 to 63.
            if (insertboard is BoardBase)
            {
                bool trovato = false;

                // Tries the 15 slots just above the board's SlotMask; for example, with SlotMask
                // 0x10 and local boards of the same mask at slots 0x11 and 0x12, it returns 0x13,
                // and it returns -1 if 0x11 to 0x1F are all taken.
                for (int i = ((BoardBase)insertboard).SlotMask + 1; i < (((BoardBase)insertboard).SlotMask + 16); i++)
                {
                    trovato = false;
                    foreach (Board board in this)
                    {
                        // When the first board in the list belongs to a DDCCompact PLC it is
                        // ignored, so its slot never blocks a candidate.
                        if ((boardslist[0] == board) && (board.PLC is DDCCompact))
                        {
                            continue;
                        }

                        // Only local (non-remote) BoardBase boards sharing the same SlotMask count
                        // as occupying a slot.
                        if (board is BoardBase)
                            if ((((BoardBase)board).SlotMask == ((BoardBase)insertboard).SlotMask) && (!board.Remote))
                            {
                                if (board.Slot == i)
                                {
                                    trovato = true;
                                    break;
                                }
                            }
                    }
                    // The first candidate that no matching board uses is returned at once.
                    if (!trovato)
                        return i;
                }
                return -1;
            }
            else
                return NextAvailableSlot();
        }

        /// <summary>
        /// Cerca il puntamento di remoto disponibile
        /// </summary>
        public int NextAvailableRemoteSlot(Board insertboard)
        {
            // Same search as NextAvailableSlot(Board) but over RemoteSlot of remote boards with
            // the same SlotMask, and with no DDCCompact exception.
            if (insertboard is BoardBase)
            {
                bool trovato = false;

                // Candidate range is SlotMask+1 to SlotMask+15; -1 means all 15 are taken.
                for (int i = ((BoardBase)insertboard).SlotMask + 1; i < (((BoardBase)insertboard).SlotMask + 16); i++)
                {
                    trovato = false;
                    foreach (Board board in this)
                    {
                        if (board is BoardBase)
                            if ((((BoardBase)board).SlotMask == ((BoardBase)insertboard).SlotMask) && (board.Remote))
                            {
                                if (board.RemoteSlot == i)
                                {
                                    trovato = true;
                                    break;
                                }
                            }
                    }
                    if (!trovato)
                        return i;
                }
                return -1;

            }
            else
                return NextAvailableRemoteSlot();
        }

        /// <summary>
        /// Cerca il puntamento disponibile ritorna -1 se non trova nulla, anche se forse e' impossibile
        /// 64 posizioni sono minimo per una configurazione R2001
        /// </summary>
        public int NextAvailableSlot()
        {
            // Linear scan for the lowest free local slot from 0 to 63, checked against every
            // non-remote board regardless of type or mask; with local slots 0, 1 and 3 in use it
            // returns 2.
            bool trovato = false;

            for (int i = 0; i < 64; i++)
            {
                trovato = false;

                foreach (Board board in this)
                {
                    if (!board.Remote)
                    {
                        if (board.Slot == i)
                        {
                            trovato = true;
                            break;
                        }
                    }
                }
                if (!trovato)
                    return i;
            }


            return -1;
        }
        /// <summary>
        /// Cerca il puntamento disponibile ritorna -1 se non trova nulla, anche se forse e' impossibile
        /// 64 posizioni sono minimo per una configurazione R2001
        /// </summary>
        public int NextAvailableRemoteSlot()
        {
            // Mirror of the local search using RemoteSlot of remote boards; remote and local
            // numbers are tracked separately, so slot 0 can be used once in each space.
            bool trovato = false;

            for (int i = 0; i < 64; i++)
            {
                trovato = false;

                foreach (Board board in this)
                {
                    if (board.Remote)
                    {
                        if (board.RemoteSlot == i)
                        {
                            trovato = true;
                            break;
                        }
                    }
                }
                if (!trovato)
                    return i;
            }


            return -1;
        }

        /// <summary>
        /// Assegna ordinatamente i puntamenti dello slot
        /// </summary>
        public void AdjustSlot()
        {
            // Renumbers slots to follow list order, with local and remote bus boards counted
            // independently from 0; any existing Slot and RemoteSlot values are overwritten.
            int capslot = 0;
            int capremoteslot = 0;

            foreach (Board b in this)
            {
                // Order of the list decides numbering: local, remote, local bus boards get Slot 0,
                // RemoteSlot 0, Slot 1; boards with BusBoard false get Slot 0xFF instead, and
                // their RemoteSlot is left unchanged.
                if (b.BusBoard && !b.Remote)
                {
                    b.Slot = capslot;
                    capslot++;
                }
                else if (b.BusBoard && b.Remote)
                {
                    b.RemoteSlot = capremoteslot;
                    capremoteslot++;
                }
                else
                    b.Slot = 0xFF;
            }
        }

        /// <summary>
        /// Assegna ordinatamente i nomi degli ingressi e uscite presenti
        /// </summary>
        public void AdjustName()
        {
            // Each channel kind has its own 1-based counter running across all boards in list
            // order, so two 4-DI boards give DI.1 to DI.4 and DI.5 to DI.8.
            int capAI = 1;
            int capAO = 1;
            int capDI = 1;
            int capDO = 1;

            foreach (Board b in this)
            {
                foreach (ADC a in b.ADCs)
                {
                    // For inputs Name and Address are the same string, for example AI.3.
                    a.Name = a.Address = "AI." + capAI.ToString();
                    capAI++;
                }

                foreach (DAC d in b.DACs)
                {
                    d.Name = "AO." + capAO.ToString();
                    // Digital DACs keep Name "AO.n" but get Address "AOD.n", sharing the same
                    // counter, so AO.2 may have address AOD.2.
                    if (d.Digital)
                    {
                        d.Address = "AOD." + capAO.ToString();
                    }
                    else
                    {
                        d.Address = "AO." + capAO.ToString();
                    }
                    capAO++;
                }

                foreach (DI d in b.DIs)
                {
                    d.Name = "DI." + capDI.ToString();
                    d.Address = d.Name;
                    capDI++;
                }

                foreach (DO d in b.DOs)
                {
                    d.Name = "DO." + capDO.ToString();
                    d.Address = d.Name;
                    capDO++;
                }
            }
        }

        /// <summary>
        /// Builds a new list on each call in fixed kind order ADC, DAC, DI, DO; the X channel lists
        /// are not included, and each sub-call also refreshes the Board back-references.
        /// </summary>
        public ArrayList IOs
        {
            get
            {
                ArrayList iolist = new ArrayList();

                iolist.AddRange(ADCs);
                iolist.AddRange(DACs);
                iolist.AddRange(DIs);
                iolist.AddRange(DOs);

                return iolist;
            }
        }

        /// <summary>
        /// Each read builds a new list and, as a side effect, sets every ADC's Board to the board
        /// that holds it, so reading it after an insert also fixes those back-references.
        /// </summary>
        public ArrayList ADCs
        {
            get
            {
                ArrayList iolist = new ArrayList();

                foreach (Board board in this)
                {
                    foreach (ADC adc in board.ADCs)
                    {
                        // Board is written before the ADC is added, so every element returned
                        // points back to its owning board; DACs, DIs, DOs and the X lists below
                        // follow the same pattern.
                        adc.Board = board;
                        iolist.Add(adc);
                    }
                }

                return iolist;
            }
        }

        public ArrayList DACs
        {
            get
            {
                ArrayList iolist = new ArrayList();

                foreach (Board board in this)
                {
                    foreach (DAC dac in board.DACs)
                    {
                        dac.Board = board;
                        iolist.Add(dac);
                    }
                }

                return iolist;
            }
        }

        public ArrayList DIs
        {
            get
            {
                ArrayList iolist = new ArrayList();

                foreach (Board board in this)
                {
                    foreach (DI di in board.DIs)
                    {
                        di.Board = board;
                        iolist.Add(di);
                    }
                }

                return iolist;
            }
        }

        public ArrayList DOs
        {
            get
            {
                ArrayList iolist = new ArrayList();

                foreach (Board board in this)
                {
                    foreach (DO dor in board.DOs)
                    {
                        dor.Board = board;
                        iolist.Add(dor);
                    }
                }

                return iolist;
            }
        }

        /// <summary>
        /// Typed list instead of ArrayList; otherwise the same flattening and back-reference
        /// setting as ADCs.
        /// </summary>
        public List<XI> XIs
        {
            get
            {
                List<XI> iolist = new List<XI>();

                foreach (Board board in this)
                {
                    foreach (XI xi in board.XIs)
                    {
                        xi.Board = board;
                        iolist.Add(xi);
                    }
                }

                return iolist;
            }
        }

        public List<XO> XOs
        {
            get
            {
                List<XO> iolist = new List<XO>();

                foreach (Board board in this)
                {
                    foreach (XO xo in board.XOs)
                    {
                        xo.Board = board;
                        iolist.Add(xo);
                    }
                }

                return iolist;
            }
        }

        public List<XDI> XDIs
        {
            get
            {
                List<XDI> iolist = new List<XDI>();

                // Iterates boardslist directly, which visits the same boards in the same order as
                // the enumerator used by the other properties.
                foreach (Board board in this.boardslist)
                {
                    foreach (XDI xdi in board.XDIs)
                    {
                        xdi.Board = board;
                        iolist.Add(xdi);
                    }
                }

                return iolist;
            }
        }

        public List<XDO> XDOs
        {
            get
            {
                List<XDO> iolist = new List<XDO>();

                foreach (Board board in this)
                {
                    foreach (XDO xdo in board.XDOs)
                    {
                        xdo.Board = board;
                        iolist.Add(xdo);
                    }
                }

                return iolist;
            }
        }

        /// <summary>
        /// Compares exact runtime types, so Contains(typeof(MR_AA44)) is false when the list holds
        /// only MR_AA44_010V boards.
        /// </summary>
        public bool Contains(Type type)
        {
            foreach (object obj in this)
            {
                if (obj.GetType().Equals(type))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the first board whose runtime type is exactly type, or null when none matches;
        /// subclasses do not match.
        /// </summary>
        public Board Get(Type type)
        {
            foreach (object obj in this)
            {
                if (obj.GetType().Equals(type))
                    return (Board)obj;
            }
            return null;
        }

        public IEnumerator GetEnumerator()
        {
            return boardslist.GetEnumerator();
        }

    }

    /// <summary>
    /// Running address state shared by the GetRS485Buffers calls: each board reads the current
    /// addresses for its records and moves them past its own block.
    /// </summary>
    public class IOPointer
    {
        public int DIAddress;
        public int DIPackedAddress;
        public int DICount;

        public int DOAddress;
        public int DOPackedAddress;
        public int DOCount;



        public int AIAddress;
        public int AICount;

        public int AOAddress;
        public int AOCount;

        /// <summary>
        /// Addresses start at 0 but counts start at 1, so after one MR_OUT8 board DOCount is 9 for
        /// its eight outputs.
        /// </summary>
        public IOPointer()
        {
            DIAddress = DOAddress = AIAddress = AOAddress = 0;
            DICount = DOCount = AICount = AOCount = 1;
        }

    }

    /// <summary>
    /// Address state for bit-packed channels: DIBitCount and DOBitCount hold the next free bit
    /// within the current byte address, and counts start at 0 unlike IOPointer.
    /// </summary>
    public class IOPointerWce
    {
        public int DIAddress;
        public int DICount;

        public int DOAddress;
        public int DOCount;

        public int AIAddress;
        public int AICount;

        public int AOAddress;
        public int AOCount;

        //Datastruct per la gestione IO WinCE
        public int StartAIbinAddress;
        public int StartAIEUAddress;

        /// <summary>
        /// Both bit counters stay in the range 0 to 7 because every update takes the sum modulo 8.
        /// </summary>
        public byte DIBitCount, DOBitCount;

        public IOPointerWce()
        {
            DIAddress = DOAddress = AIAddress = AOAddress = 0;
            DICount = DOCount = AICount = AOCount = 0;
            DOBitCount = DIBitCount = 0;
        }

        /***********************************************/
        /* Metodi ausiliari relativi per la gestione   */
        /* della variazione di puntamento dell' IOPoin */
        /* ter                                         */
        /***********************************************/

        /// <summary>
        /// Legge i contatori dei bit e aggiorna le variabili per la mappatura dei bit
        /// </summary>
        /// <param name="naddedDOs">Numero di DO da aggiungere</param>
        /// <returns>byte Ritorna il contatore dei bit da usare</returns>
        internal byte ReadAndUpdateDOBitCount(byte naddedDOs)
        {
            // Returns the bit position before the update, which is where the first of the new DOs
            // goes; for example, with DOBitCount 6, adding 4 returns 6, moves DOAddress up by 1,
            // adds 4 to DOCount and leaves DOBitCount 2.
            byte temp = DOBitCount;

            // The address moves by at most one per call, since a single comparison with 8 is made.
            if ((DOBitCount + naddedDOs) >= 8)
                DOAddress++;
            DOCount += naddedDOs;
            DOBitCount = (byte)((DOBitCount + (naddedDOs)) % 8);

            return temp;
        }

        /// <summary>
        /// Legge i contatori dei bit e aggiorna le variabili per la mappatura dei bit
        /// </summary>
        /// <param name="naddedDIs">Numero di DI da aggiungere</param>
        /// <returns>byte Ritorna il contatore dei bit da usare</returns>
        internal byte ReadAndUpdateDIBitCount(byte naddedDIs)
        {
            // Same as ReadAndUpdateDOBitCount for inputs: with DIBitCount 0, adding 8 returns 0,
            // increments DIAddress, and leaves DIBitCount 0 for the next byte.
            byte temp = DIBitCount;

            if ((DIBitCount + naddedDIs) >= 8)
                DIAddress++;
            DICount += naddedDIs;
            DIBitCount = (byte)((DIBitCount + (naddedDIs)) % 8);

            return temp;
        }
    }

    /// <summary>
    /// Same fields and bit-packing helpers as IOPointerWce, without the analog start-address
    /// fields.
    /// </summary>
    public class IOPointerDDCCompact
    {
        public int DIAddress;
        public int DICount;

        public int DOAddress;
        public int DOCount;

        public int AIAddress;
        public int AICount;

        public int AOAddress;
        public int AOCount;

        public byte DIBitCount, DOBitCount;

        public IOPointerDDCCompact()
        {
            DIAddress = DOAddress = AIAddress = AOAddress = 0;
            DICount = DOCount = AICount = AOCount = 0;
            DOBitCount = DIBitCount = 0;
        }

        /***********************************************/
        /* Metodi ausiliari relativi per la gestione   */
        /* della variazione di puntamento dell' IOPoin */
        /* ter                                         */
        /***********************************************/

        /// <summary>
        /// Legge i contatori dei bit e aggiorna le variabili per la mappatura dei bit
        /// </summary>
        /// <param name="naddedDOs">Numero di DO da aggiungere</param>
        /// <returns>byte Ritorna il contatore dei bit da usare</returns>
        internal byte ReadAndUpdateDOBitCount(byte naddedDOs)
        {
            // Returns the bit position before the update; the address steps by one when bit count
            // plus added DOs reaches 8, and the new bit count is that sum modulo 8.
            byte temp = DOBitCount;

            if ((DOBitCount + naddedDOs) >= 8)
                DOAddress++;
            DOCount += naddedDOs;
            DOBitCount = (byte)((DOBitCount + (naddedDOs)) % 8);

            return temp;
        }

        /// <summary>
        /// Legge i contatori dei bit e aggiorna le variabili per la mappatura dei bit
        /// </summary>
        /// <param name="naddedDIs">Numero di DI da aggiungere</param>
        /// <returns>byte Ritorna il contatore dei bit da usare</returns>
        internal byte ReadAndUpdateDIBitCount(byte naddedDIs)
        {
            // Input counterpart: with DIBitCount 5, adding 2 returns 5, leaves DIAddress unchanged
            // and sets DIBitCount to 7.
            byte temp = DIBitCount;

            if ((DIBitCount + naddedDIs) >= 8)
                DIAddress++;
            DICount += naddedDIs;
            DIBitCount = (byte)((DIBitCount + (naddedDIs)) % 8);

            return temp;
        }
    }


    public class PowerEvent
    {
        /// <summary>
        /// The values are distinct bits; Type starts at 0, which matches no named value until it is
        /// assigned.
        /// </summary>
        public enum EventType
        {
            WDT_RESET = 0x1,
            RUN = 0x2,
            SYSTEM_ALARM = 0x4,
        }

        /// <summary>
        /// Both times start as DateTime.MinValue, so a time still at that value has not been set.
        /// </summary>
        public DateTime PowerON;
        public DateTime PowerDOWN;
        public EventType Type;
        public bool Result;

        public PowerEvent()
        {
            PowerON = DateTime.MinValue;
            PowerDOWN = DateTime.MinValue;
            Result = false;
        }
    }

    /// <summary>
    /// Holds one scheduled entry's settings; each persisted field carries a distinct
    /// BinSerializable index from 0 to 24 in declaration order.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Schedulated
    {
        [BinSerializable(0)]
        public string Name = "";
        [BinSerializable(1)]
        public string ModuleType;
        [BinSerializable(2)]
        public int EntryPoint;
        [BinSerializable(3)]
        public int TimeToRun;
        [BinSerializable(4)]
        public int RunMode;
        [BinSerializable(5)]
        public int Cycles;
        [BinSerializable(6)]
        public int QuantumTime;
        [BinSerializable(7)]
        public string ProgramName = "";
        [BinSerializable(8)]
        public byte ISC;
        [BinSerializable(9)]
        public int TypeListPosition;
        [BinSerializable(10)]
        public int ProgramPositionAddress;
        [BinSerializable(11)]
        public int MultipleRun;
        [BinSerializable(12)]
        public int ConfigurationBufferAddress;
        [BinSerializable(13)]
        public int SetpointsBufferAddress;
        [BinSerializable(14)]
        public int WorkingBufferAddress;
        [BinSerializable(15)]
        public int BackupWorkingBufferAddress;

        [BinSerializable(16)]
        public int ConfigurationBufferLen;

        [BinSerializable(17)]
        public int SetpointsBufferLen;

        [BinSerializable(18)]
        public int WorkingBufferLen;

        [BinSerializable(19)]
        public int BackupWorkingBufferLen;

        [BinSerializable(20)]
        public string ReservedString1 = "";

        [BinSerializable(21)]
        public string ReservedString2 = "";

        [BinSerializable(22)]
        public int ReservedInt1;

        [BinSerializable(23)]
        public int ReservedInt2;

        [BinSerializable(24)]
        public int ReservedInt3;

        /// <summary>
        /// The only field without a BinSerializable index.
        /// </summary>
        public CodeBlock ParentBlock;
    }


    /// <summary>
    /// Compiler options are read as substring flags from one command string, which Fill must set
    /// before either property is read, since m_command starts as null and Contains on it would
    /// throw.
    /// </summary>
    public class PLCCompilerSettings
    {
        string m_command = null;
        public bool PackedFull
        {
            get
            {
                // Substring test, so any command containing "%PackedFull" anywhere, even inside a
                // longer token, sets the flag.
                return m_command.Contains("%PackedFull");
            }
        }

        public bool DisablePacking
        {
            get
            {
                return m_command.Contains("%DisablePacking");
            }
        }

        /// <summary>
        /// Replaces the whole command string; the flags are recomputed from it on each read, so
        /// nothing else needs updating.
        /// </summary>
        internal void Fill(string command)
        {
            m_command = command;
        }

    }
}
