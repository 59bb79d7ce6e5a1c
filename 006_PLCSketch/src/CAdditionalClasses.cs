/*
 * Defines serializable configuration records for a PLC project: fixed-size byte buffers for kernel
 * and data-exchange settings, whose typed properties read and write straight into the buffer, and
 * board lists that hold analog I/O points, plus the base Program record. Each I/O point class
 * derived from IO turns its name and address into an IOVariable with a fixed type and fixed access
 * rights. Program keeps a list of local variables and hands out names and IDs that do not clash
 * with it, checking names against the owning PLC's list as well. It builds its file path from the
 * PLC's folder and writes itself with a binary serializer. Its virtual hooks for compiling, change
 * tracking and cycle-time updates do nothing here, and the ones that return a value return false.
 */
using System;
using System.IO;
using System.Windows.Forms;
using LorleLor;
using CalvoRix;
using System.Collections;
using System.Text;
using LorleLor.Serialization;
using LorleLor.Protocols;
using System.Xml.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{
    /// <summary>
    /// Keeps kernel settings in one 64-byte buffer, and every property is a view onto a fixed
    /// index. The tagged Buffer alone therefore carries all values, and assigning a new Buffer
    /// changes what every property returns.
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsKernel
    {
        /// <summary>
        /// Fills the buffer with 255 first, so the bytes no property covers (index 1 and indices 11
        /// to 63) stay 255. The nine mask properties then overwrite indices 2 to 10.
        /// </summary>
        public PLCSettingsKernel()
        {
            Buffer = new byte[64];
            for (int i = 0; i < Buffer.Length; i++)
                Buffer[i] = 255;

            // Each setter writes into the buffer; for example DiagnosticMask1_L1 = 0xF0 stores
            // 0xF0 at Buffer[2], and DiagnosticMask3_L3 = 0x00 stores 0 at Buffer[10].
            DiagnosticMask1_L1 = 0xF0;
            DiagnosticMask1_L2 = 0x00;
            DiagnosticMask1_L3 = 0x00;
            DiagnosticMask2_L1 = 0x1F;
            DiagnosticMask2_L2 = 0x60;
            DiagnosticMask2_L3 = 0x00;
            DiagnosticMask3_L1 = 0x00;
            DiagnosticMask3_L2 = 0x0F;
            DiagnosticMask3_L3 = 0x00;
        }

        /// <summary>
        /// Byte indices into Buffer: Code uses index 0, and the masks use DIAGNOSTIC + 0 through
        /// DIAGNOSTIC + 8, which is 2 to 10.
        /// </summary>
        public const int CODE = 0;
        public const int DIAGNOSTIC = 2;
        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// Getters and setters index Buffer directly, so a buffer shorter than 11 bytes makes the
        /// higher-index properties throw IndexOutOfRangeException.
        /// </summary>
        [FieldText("Code", ExTextBox.Filters.ByteHex, 2)]
        public byte Code { get { return Buffer[CODE]; } set { Buffer[CODE] = value; } }

        [FieldText("DiagnosticMask1_L1", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask1_L1 { get { return Buffer[DIAGNOSTIC + 0]; } set { Buffer[DIAGNOSTIC + 0] = value; } }
        [FieldText("DiagnosticMask1_L2", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask1_L2 { get { return Buffer[DIAGNOSTIC + 1]; } set { Buffer[DIAGNOSTIC + 1] = value; } }
        [FieldText("DiagnosticMask1_L3", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask1_L3 { get { return Buffer[DIAGNOSTIC + 2]; } set { Buffer[DIAGNOSTIC + 2] = value; } }
        [FieldText("DiagnosticMask2_L1", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask2_L1 { get { return Buffer[DIAGNOSTIC + 3]; } set { Buffer[DIAGNOSTIC + 3] = value; } }
        [FieldText("DiagnosticMask2_L2", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask2_L2 { get { return Buffer[DIAGNOSTIC + 4]; } set { Buffer[DIAGNOSTIC + 4] = value; } }
        [FieldText("DiagnosticMask2_L3", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask2_L3 { get { return Buffer[DIAGNOSTIC + 5]; } set { Buffer[DIAGNOSTIC + 5] = value; } }
        [FieldText("DiagnosticMask3_L1", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask3_L1 { get { return Buffer[DIAGNOSTIC + 6]; } set { Buffer[DIAGNOSTIC + 6] = value; } }
        [FieldText("DiagnosticMask3_L2", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask3_L2 { get { return Buffer[DIAGNOSTIC + 7]; } set { Buffer[DIAGNOSTIC + 7] = value; } }
        [FieldText("DiagnosticMask3_L3", ExTextBox.Filters.Hexadecimal, 8)]
        public byte DiagnosticMask3_L3 { get { return Buffer[DIAGNOSTIC + 8]; } set { Buffer[DIAGNOSTIC + 8] = value; } }

    }

    /// <summary>
    /// Holds the ADC entries of one board. Only ADCs and the four reserved values carry
    /// BinSerializable tags; plc and Name carry none.
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsADCBoard
    {
        public PLCSettingsADCBoard()
        {
            this.ADCs = new ArrayList();
        }

        /// <summary>
        /// Creates an ADC, appends it to ADCs and returns that same instance so the caller can fill
        /// in its fields. The list holds the reference, so later edits to the returned object show
        /// in the board.
        /// </summary>
        public ADC AddADC()
        {
            ADC dac = new ADC();
            ADCs.Add(dac);
            return dac;
        }

        public PLC plc = null;

        [BinSerializable(0)]
        public ArrayList ADCs;

        [BinSerializable(1)]
        public long Reserved1 = 0;
        [BinSerializable(2)]
        public long Reserved2 = 0;
        [BinSerializable(3)]
        public long Reserved3 = 0;
        [BinSerializable(4)]
        public long Reserved4 = 0;


        public string Name;



        public void CreateVariables(PLC plc)
        {
        }
    }

    /// <summary>
    /// Base for every I/O point. The fields tagged 0 to 4 hold its serialized data, while Tag and
    /// Board carry no tag.
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class IO
    {
        public object Tag;
        public Board Board;
        #region Properties

        /// <summary>
        /// This is the pin name. It must be unique
        /// </summary>
        [BinSerializable(0)]
        public string Name;
        [BinSerializable(1)]
        public string Remark;
        [BinSerializable(2)]
        public string Address;
        [BinSerializable(3)]
        public string Hardware;
        [BinSerializable(4)]
        public int HMIID = 0;

        #endregion

        /// <summary>
        /// Only Hardware is set here. The base constructor runs first, and then each derived
        /// constructor shown sets Name, Remark and Address to empty strings.
        /// </summary>
        public IO()
        {
            Hardware = "";
        }
    }

    /// <summary>
    /// Same layout as the ADC board: a list of DAC entries tagged 0, followed by four reserved
    /// longs tagged 1 to 4.
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsDACBoard
    {
        public PLCSettingsDACBoard()
        {
            this.DACs = new ArrayList();
        }

        /// <summary>
        /// Appends a new DAC, whose constructor sets its strings to empty, and returns it for the
        /// caller to configure.
        /// </summary>
        public DAC AddDAC()
        {
            DAC dac = new DAC();
            DACs.Add(dac);
            return dac;
        }

        [BinSerializable(0)]
        public ArrayList DACs;

        [BinSerializable(1)]
        public long Reserved1 = 0;
        [BinSerializable(2)]
        public long Reserved2 = 0;
        [BinSerializable(3)]
        public long Reserved3 = 0;
        [BinSerializable(4)]
        public long Reserved4 = 0;


        public string Name;



        public void CreateVariables(PLC plc)
        {
        }
    }

    /// <summary>
    /// Analog output point. Of its own fields only Digital is tagged, at 100, apart from the 0 to 4
    /// used by IO; the automatic, manual and result fields carry no tag.
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class DAC : IO
    {
        #region Properties

        public ushort AutoValue = 0;
        public ushort ManualValue = 0;
        public bool Auto = false;
        public bool AutoDigitalValue = false;
        public bool ManualDigitalValue = false;
        public bool Result = false;

        [FieldCombo("DACDigital")]
        [BinSerializable(100)]
        public bool Digital = false;
        

        #endregion

        public DAC()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }

        /// <summary>
        /// Builds a DINT variable from this point's Name and Address that is both readable and
        /// writeable. Each call creates a new IOVariable, so two calls yield two separate objects.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.DINT;
            var.Address = Address;
            var.Readable = var.Writeable = true;

            return var; 
        }

        /// <summary>
        /// Uses the current Digital flag. The overload below lets a caller get the label for either
        /// mode without changing the point.
        /// </summary>
        public string ActuatorName()
        {
            return ActuatorName(Digital);
            
        }

        /// <summary>
        /// Returns a localized label from App.Resources: the digital string when digital is true,
        /// and the analog one otherwise.
        /// </summary>
        public string ActuatorName(bool digital)
        {
            if (digital)
                return App.Resources.GetString("STRING_DAC_DIGITAL");
            else
                return App.Resources.GetString("STRING_DAC_ANALOG");
        }
    }

    /// <summary>
    /// Digital output point; like DAC it keeps automatic, manual and result values, but none of its
    /// own fields are tagged.
    /// </summary>
    public class DO : IO
    {
        #region Properties

        public bool AutoValue = false;
        public bool ManualValue = false;
        public bool Auto = false;
        public bool Result = false;

        #endregion

        public DO()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }

        /// <summary>
        /// Produces a BOOL variable that is both readable and writeable. This is the same access as
        /// DAC, but with BOOL instead of DINT.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.BOOL;
            var.Address = Address;
            var.Readable = var.Writeable = true;

            return var;
        }

    }

    public class DI : IO
    {
        /// <summary>
        /// Neither Value nor Result is tagged, so only the IO fields 0 to 4 are tagged for a plain
        /// DI.
        /// </summary>
        public bool Value;
        public bool Result;

        public DI()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }
        /// <summary>
        /// Produces a BOOL variable that is readable and not writeable.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.BOOL;
            var.Address = Address;
            var.Readable = true;
            var.Writeable = false;

            return var;
        }
    }

    /// <summary>
    /// Adds a filter sample count and two reserved ints, tagged 100 to 102 so they come after the
    /// IO tags 0 to 4. The empty constructor still runs DI's constructor, so the strings start
    /// empty.
    /// </summary>
    public class DIExtended: DI{

        [BinSerializable(100)]
        public int FilterSamples = 0;

        [BinSerializable(101)]
        public int Reserved101 = 0;
        [BinSerializable(102)]
        public int Reserved102 = 0;

        public DIExtended(){}

    }

    public class XI : IO
    {
        public XI()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }

        /// <summary>
        /// Produces an INT variable that is readable and not writeable.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.INT;
            var.Address = Address;
            var.Readable = true;
            var.Writeable = false;

            return var;
        }
    }

    public class XO : IO
    {
        public XO()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }

        /// <summary>
        /// Produces a DINT variable that is readable and not writeable.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.DINT;
            var.Address = Address;
            var.Readable = true;
            var.Writeable = false;

            return var;
        }
    }

    public class XDI : IO
    {
        public XDI()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }

        /// <summary>
        /// Like DI, produces a BOOL variable that is readable and not writeable.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.BOOL;
            var.Address = Address;
            var.Readable = true;
            var.Writeable = false;

            return var;
        }
    }

    public class XDO : IO
    {
        public XDO()
        {
            this.Address = "";
            this.Remark = "";
            Name = "";
        }

        /// <summary>
        /// Produces the same readable, non-writeable BOOL variable as XDI.
        /// </summary>
        public IOVariable CreateVariable(PLC plc)
        {
            IOVariable var = new IOVariable();

            var.Name = Name;
            var.Type = Pin.Types.BOOL;
            var.Address = Address;
            var.Readable = true;
            var.Writeable = false;

            return var;
        }
    }


    /// <summary>
    /// Keeps exchange settings in a 1024-byte buffer whose last two bytes hold a CRC. Four tagged
    /// flag and timeout fields are stored apart from the buffer.
    /// </summary>
    [FieldSchema("PLCSketch.Resources.plcsettings")]
    public class PLCSettingsExchangeData
    {
        public PLCSettingsExchangeData()
        {
            // A new array is all zeros, so every region starts at 0, and the CRC bytes stay 0
            // until CalcCRC runs.
            Buffer = new byte[1024];

            Timeout485 = 2;
            ETimeout485 = false;
            EnableI2C = false;
            Enable485 = false;
        

        }

        /// <summary>
        /// Computes Modbus.CRC16 over bytes 0 to 1021 (Length - 2) and writes the result into bytes
        /// 1022 and 1023. Any later change to the covered bytes leaves the stored CRC stale until
        /// this method is called again.
        /// </summary>
        public void CalcCRC()
        {
            // Only the first two bytes produced by BitConverter are stored, in the machine's byte
            // order, which is low byte first on little-endian hardware.
            byte[] BUF = BitConverter.GetBytes(Modbus.CRC16(Buffer, Buffer.Length - 2));
            Buffer[Buffer.Length - 2] = BUF[0];
            Buffer[Buffer.Length - 1] = BUF[1];
        }

        [BinSerializable(0)]
        public byte[] Buffer;

        /// <summary>
        /// Region layout inside Buffer: I2C covers bytes 2 to 298, DO covers 304 to 315, DI covers
        /// 320 to 331 and RS485 covers 336 to 1007. This leaves the CRC at 1022 and 1023 outside
        /// every region.
        /// </summary>
        public const int I2C_OFFSET = 2;
        public const int I2C_SIZE = 297;

        public const int DI_OFFSET = 320;
        public const int DI_SIZE = 12;

        public const int DO_OFFSET = 304;
        public const int DO_SIZE = 12;

        public const int RS485_OFFSET = 336;
        public const int RS485_SIZE = 672;

        [BinSerializable(1)]
        [FieldCombo("EXCHANGEDATA_ENABLE485")]
        public bool Enable485;
  
        [BinSerializable(2)]
        [FieldCombo("EXCHANGEDATA_ETIMEOUT485")]
        public bool ETimeout485;
  
        [BinSerializable(3)]
        [FieldCombo("EXCHANGEDATA_TIMEOUT485")]
        public byte Timeout485;

    
        [BinSerializable(10)]
        [FieldCombo("EXCHANGEDATA_ENABLEI2C")]
        public bool EnableI2C;

    }

    /// <summary>
    /// Program class.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Program
    {

        public const string FBDProgramType = "FBDProgram";
        public const string CProgramType = "CProgram";

        /// <summary>
        /// Each mode has an explicit number, with EVENT at 99, so the stored value of a mode does
        /// not depend on declaration order.
        /// </summary>
        public enum ExecutionModes
        {
            CYCLIC = 0,
            ONE_SHOOT = 1,
            ONE_3SHOOT = 2,
	        EVENT=99
        }

        /// <summary>
        /// Owning PLC. FileName, GetNewVariableName and SchedulingMilliseconds all read through it,
        /// so it must be set before any of them is called.
        /// </summary>
        public PLC PLC = null;
        protected Compiler m_compiler;

        #region Properties

        [BinSerializable(0)]
        public string Name;
        private ArrayList m_variables;
        [BinSerializable(2)]
        public bool Print;
        [BinSerializable(3)]
        public int UniqueID;
        [BinSerializable(4)]
        public ExecutionModes ExecutionMode;
        /// <summary>
        /// The field initializer gives 0, but the constructor then sets -1.
        /// </summary>
        [BinSerializable(5)]
        public int RunVariableID = 0;
        [BinSerializable(6)]
        public int CompilerReorder = 0;
        [BinSerializable(7)]
        public int ReservedInt3 = 0;
        [BinSerializable(8)]
        public string Remark;

        [BinSerializable(9)]
        public string ReservedString;
        [BinSerializable(10)]
        public int ReservedBool1;
        [BinSerializable(11)]
        public int ReservedBool2;
        [BinSerializable(12)]
        public string ReservedString1;
        [BinSerializable(13)]
        public string ReservedString2;
        [BinSerializable(14)]
        public string ReservedString3;
        /// <summary>
        /// Backing field for CycleTime, preset to 100 so that the constructor's CycleTime = 100 is
        /// not a change.
        /// </summary>
        private int m_CycleTime = 100;

        
        #endregion

        [BinSerializable(20)]
        public int CycleTime
        {
            get { return m_CycleTime; }
            // Stores the new value before calling the hook, so UpdateCycleTimeSubPrograms already
            // sees the updated CycleTime. Setting the same value, for example 100 over 100, skips
            // the call.
            set
            {
                int oldValue = m_CycleTime;
                m_CycleTime = value;
                if (oldValue != value)
                {
                    UpdateCycleTimeSubPrograms();
                }

            }
        }

        /// <summary>
        /// Empty here; the CycleTime setter calls it each time the value actually changes.
        /// </summary>
        public virtual void UpdateCycleTimeSubPrograms()
        {

        }

        /// <summary>
        /// The tag sits on this property, while the backing field m_variables has none.
        /// </summary>
        [BinSerializable(1)]
        public ArrayList Variables
        {
            get { return m_variables; }
            set { m_variables = value; }
        }

        /// <summary>
        /// Maps each execution mode to a fixed number (21, 22, 34 or 23). Any value outside the
        /// four named modes, such as one cast from another integer, returns 0.
        /// </summary>
        public int GetExplorerImage()
        {
            switch (ExecutionMode)
            {
                case ExecutionModes.CYCLIC:
                    return 21;
                case ExecutionModes.ONE_SHOOT:
                    return 22;
                case ExecutionModes.ONE_3SHOOT:
                    return 34;
                case ExecutionModes.EVENT:
                    return 23;
                default:
                    return 0;
            }
        }

        /// <summary>
        /// Rebuilt on each read from the PLC folder and Name, so renaming the program changes the
        /// file that Save writes.
        /// </summary>
        public string FileName
        {
            get
            {
                return GetFileName(this.PLC, Name);
            }
        }

        public virtual string Type
        {
            get { return "Program"; }
        }
        /// <summary>
        /// Joins the parts with a backslash and adds .prg; for Path "proj" and name "Main" the
        /// result is proj\Main.prg.
        /// </summary>
        public static string GetFileName(PLC plc, string name)
        {
            return plc.Path + "\\" + name + ".prg";
        }

        /// <summary>
        /// Sets every string field to empty and creates an empty Variables list, so the lookup and
        /// naming methods can iterate it right away.
        /// </summary>
        public Program()
        {
            this.Name = "";
            this.ReservedString1 = "";
            this.ReservedString2 = "";
            this.ReservedString3 = "";
            this.ReservedString = "";
            
            Variables = new ArrayList();
            this.Remark = "";
            this.CompilerReorder = 0;
            RunVariableID = -1;

            ExecutionMode = ExecutionModes.CYCLIC;
            // Goes through the property, but m_CycleTime already holds 100, so the setter sees no
            // change and the virtual hook is not called during construction.
            CycleTime = 100;
        }



        /// <summary>
        /// Gets a new unique variable name for a given starting string.
        /// </summary>
        /// <param name="startname">String containing the base path.</param>
        /// <returns>The name of the new variable.</returns>
        public string GetNewVariableName(string startname)
        {
            string startName = "";
            string varName = "";
            int counter = 1;
            bool doit = false;
            bool bFound = false;

            // Only an exactly empty argument falls back to "V"; any other value, null included, is
            // used as given.
            if (startname == "")
            {
                startName = "V";
            }
            else
                startName = startname;

            doit = false;
            varName = startName;
            // Tries the base name first and then base+1, base+2 and so on. With "V" and "V1"
            // taken, the candidates are V, V1 and V2, and V2 is returned.
            while (!doit)
            {
                bFound = false;

                //Devo cercare sia variabili locali sia variabili globali di plc.

                foreach (Variable current in this.Variables)
                {
                    if (current.Name == varName)
                    {
                        bFound = true;
                        break;
                    }
                }

                if (!bFound) // varName valido, ma deve essere anche globalmente valido.
                {
                    // A name is checked against the PLC list only once it is free locally.
                    // Matching uses string equality, so it is case-sensitive.
                    foreach (Variable current in this.PLC.Variables)
                    {
                        if (current.Name == varName)
                        {
                            bFound = true;
                            break;
                        }
                    }

                    if (!bFound)
                        return varName;
                }

                varName = startName + counter.ToString(); // Provo a mettere qualche numero al nome se non sono riuscito a creare un parametro che non c'era.
                counter++;
            }

            return varName;
        }

        /// <summary>
        /// Reads the scheduler cycle from the PLC settings and returns at least 2; a cycle of 0 or
        /// 1 gives 2, and a cycle of 10 gives 10.
        /// </summary>
        public int SchedulingMilliseconds()
        {
            return Math.Max((int)PLC.Settings.Scheduler.SchedulerCycle, 2);
        }

        public virtual void Save()
        {
            Save(FileName);
        }
        public virtual void Save(string filename)
        {
            // Create truncates an existing file, so no old trailing bytes stay after the
            // serialized program.
            FileStream stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
            BinarySerializer bizSerializer = new BinarySerializer();
            bizSerializer.Serialize(stream, this);
            stream.Close();
        }

        public static Program Load(string filename)
        {
            return null;
        }

        /// <summary>
        /// Picks the loader by an exact, case-sensitive match on the type string. Any other string,
        /// including null, returns null.
        /// </summary>
        public static Program Load(string type, string filename)
        {
            if (type == FBDProgramType)
                return FBDProgram.Load(filename);
            else if (type == CProgramType)
            {
                return CProgram.Load(filename);
            }


            return null;
        }

        /// <summary>
        /// Gets an unique variable ID number.
        /// </summary>
        /// <returns></returns>
        public int GetNewVariableID()
        {
            bool bFound = false;
            // Scans upward from 5000 and returns the first ID that no local variable uses; with
            // 5000 and 5001 taken it returns 5002. IDs below 5000 never block a candidate, and the
            // PLC-wide list is not checked.
            int iCounter = 5000;


            for (; iCounter < int.MaxValue; iCounter++)
            {
                bFound = false;


                foreach (Variable current in this.Variables)
                {
                    if (current.ID == iCounter)
                    {
                        bFound = true;
                        break;
                    }
                }

                if (!bFound)
                {
                    break;
                }
            }

            return iCounter;
        }

        /// <summary>
        /// Gets a variable given its ID.
        /// </summary>
        /// <param name="ID">Integer containing the variable ID.</param>
        /// <returns>The variable with the given ID, null if not found.</returns>
        public Variable GetVariableByID(int ID)
        {
            // Returns the first match in list order, so if two variables share an ID the earlier
            // one wins.
            foreach (Variable current in this.Variables)
            {
                if (current.ID == ID)
                {
                    return current;
                }
            }

            return null;
        }

        /// <summary>
        /// Gets a variable given its name.
        /// </summary>
        /// <param name="name">String containing the variable name.</param>
        /// <returns>The variable with the given name, null if not found.</returns>
        public Variable GetVariableByName(string name)
        {
            // Like the ID lookup, returns the first case-sensitive name match in list order.
            foreach (Variable current in this.Variables)
            {
                if (current.Name == name)
                {
                    return current;
                }
            }

            return null;
        }

        /// <summary>
        /// Empty base hooks: ClearCompile does nothing, Compile reports false and IsChanged reports
        /// no change unless a subclass overrides them.
        /// </summary>
        public virtual void ClearCompile()
        {

        }
        public virtual bool Compile(Compiler compiler)
        {
            return false;
        }

        public virtual bool IsChanged()
        {
            return false;
        }
    }
}
