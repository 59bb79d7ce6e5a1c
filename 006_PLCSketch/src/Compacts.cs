/*
 * Defines the compact controller models as subclasses of DDCCompact. The CPUC_ models and the SLA_
 * models each create one smart board of a matching kind, mark it as master or slave, register it
 * through AddBoard and set a CPUTypes code. Each model has two constructors: the parameterless one
 * pins Expandable to false, while the bool one passes the flag to the base and, in most CPUC_
 * models, derives three filter values from it. SlaveDDCCompact adds no board itself; it sets the
 * exchange area sizes, addresses and the IsSlaveAsCPU flag that the SLA_ models build on.
 * GetRunState asks the device for one status byte through App.Channel.
 */
using System.Windows.Forms;

using SelriVo.IO;

using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class CPUC_DI8 : DDCCompact
    {
        /// <summary>
        /// Expandable is handed to the base constructor and then assigned again here; the other
        /// bool constructors in this file leave that to the base alone. The three filters below are
        /// set only on this path, so a parameterless instance keeps whatever the base assigns.
        /// </summary>
        public CPUC_DI8(bool expandable): base(expandable)
        {
            Expandable = expandable;
            MLSmartBoardDI8 board = new MLSmartBoardDI8(this, false);
            board.IsSlave = false;
            // The real-time clock flag is set only on this path; the parameterless constructor
            // leaves the board's own value in place.
            board.RTCChipExists = true;
            AddBoard(board);
            CPUType = CPUTypes.CPU_IN8;

            // Expandable gives FsI2C_Filter 1, AllFsGeneralFilter 95 and AllFsDataBufOK_Filter
            // 115. Non-expandable gives 0, 31 and 115. The two general values differ only by the
            // 64 bit (95 = 31 + 64), and the data buffer value is 115 in both branches.
            FsI2C_Filter = (byte)(expandable ? 0x01 : 0x00);
            AllFsGeneralFilter =     (byte)(expandable ? 95 : 31);
            AllFsDataBufOK_Filter =  (ushort)(expandable ? 115 : 115);


        }

        /// <summary>
        /// Fixed non-expandable model with a master board. The filter values and the clock flag are
        /// not touched here.
        /// </summary>
        public CPUC_DI8()
            : base()
        {
            Expandable = false;
            MLSmartBoardDI8 board = new MLSmartBoardDI8(this, false);
            board.IsSlave = false;
            AddBoard(board);
            CPUType = CPUTypes.CPU_IN8;

        }

        /// <summary>
        /// Fixed label that identifies this model; it does not depend on Expandable or on master
        /// state.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "CPUC-DI8";
        }


    }



    [FileVersion("CFG_V01")]
    public class CPUC_IO44 : DDCCompact
    {
        
       
        /// <summary>
        /// Non-expandable model with a master IO44 board and the CPU_IO44 type code. No filter
        /// values are set on this path.
        /// </summary>
        public CPUC_IO44()
            : base()
        {
            Expandable = false;
            MLSmartBoardIO44 board = new MLSmartBoardIO44(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_IO44;

         }


        /// <summary>
        /// Expandable is not assigned here, so its value comes only from base(expandible).
        /// Expandable gives filters 1, 95 and 123; non-expandable gives 0, 31 and 123, so only the
        /// first two differ.
        /// </summary>
        public CPUC_IO44(bool expandible): base(expandible)
        {
            MLSmartBoardIO44 board = new MLSmartBoardIO44(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_IO44;

            FsI2C_Filter = (byte)(expandible ? 0x01 : 0x00);
            AllFsGeneralFilter = (byte)(expandible ? 95 : 31);
            AllFsDataBufOK_Filter = (ushort)(expandible ? 123 : 123);
        }



        public override string GetCPUDescription()
        {
            return "CPUC-IO44";
        }
        
    }

    [FileVersion("CFG_V01")]
    public class CPUC_IOMIX010V : DDCCompact
    {
     
        /// <summary>
        /// Mixed-IO model built on a master board with the CPU_ADDA type code. The filter values
        /// are set only by the bool constructor.
        /// </summary>
        public CPUC_IOMIX010V()
            : base()
        {
            Expandable = false;
            MLSmartBoardIOMIX010V board = new MLSmartBoardIOMIX010V(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_ADDA;
        }

        public CPUC_IOMIX010V(bool expandible): base(expandible)
        {
            MLSmartBoardIOMIX010V board = new MLSmartBoardIOMIX010V(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_ADDA;


            // This board family uses wider general filters than DI8 or IO44. Expandable gives 1,
            // 239 and 435; non-expandable gives 0, 175 and 435. Here too the general values differ
            // by the 64 bit (239 = 175 + 64).
            FsI2C_Filter = (byte)(expandible ? 0x01 : 0x00);
            AllFsGeneralFilter = (byte)(expandible ? 239 : 175);
            AllFsDataBufOK_Filter = (ushort)(expandible ? 435 : 435);

        }

      

        public override string GetCPUDescription()
        {
            return "CPU-IOMIX-010V";
        }

    }


    [FileVersion("CFG_V01")]
    public class CPUC_IOMIXR1700 : DDCCompact
    {
        public CPUC_IOMIXR1700()
            : base()
        {
            Expandable = false;
            MLSmartBoardIOMIXR1700 board = new MLSmartBoardIOMIXR1700(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_ADDA;
        }

        /// <summary>
        /// Same type code and filter values as CPUC_IOMIX010V. Only the board class and the
        /// description differ.
        /// </summary>
        public CPUC_IOMIXR1700(bool expandible): base(expandible)
        {
            MLSmartBoardIOMIXR1700 board = new MLSmartBoardIOMIXR1700(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_ADDA;


            FsI2C_Filter = (byte)(expandible ? 0x01 : 0x00);
            AllFsGeneralFilter = (byte)(expandible ? 239 : 175);
            AllFsDataBufOK_Filter = (ushort)(expandible ? 435 : 435);

        }

        public override string GetCPUDescription()
        {
            return "CPU-IOMIX-R1700";
        }

    }


    [FileVersion("CFG_V01")]
    public class CPUC_AA44_010V : DDCCompact
    {

        /// <summary>
        /// Builds a master AA44_010V board but reports CPU_AA44. The filter values come only from
        /// the bool constructor below.
        /// </summary>
        public CPUC_AA44_010V()
            : base()
        {
            Expandable = false;
            MLSmartBoardAA44_010V board = new MLSmartBoardAA44_010V(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }
        public CPUC_AA44_010V(bool expandible)
            : base(expandible)
        {
            MLSmartBoardAA44_010V board = new MLSmartBoardAA44_010V(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
            // Same filter values as the IOMIX models: 1, 239 and 435 when expandable; 0, 175 and
            // 435 when not.
            FsI2C_Filter = (byte)(expandible ? 0x01 : 0x00);
            AllFsGeneralFilter = (byte)(expandible ? 239 : 175);
            AllFsDataBufOK_Filter = (ushort)(expandible ? 435 : 435);
        }

        /// <summary>
        /// The label depends on IsMaster(), not on the board kind. A non-master returns the plain
        /// S8844 label, and a master returns the label with EX inserted.
        /// </summary>
        public override string GetCPUDescription()
        {
            if(!IsMaster())
                return "CPUC-S8844-010V";
            return "CPUC-EX-S8844-010V";
            
        }

    }

    [FileVersion("CFG_V01")]
    public class CPUC_AA44_R1700 : DDCCompact
    {
        public CPUC_AA44_R1700()
            : base()
        {
            Expandable = false;
            MLSmartBoardAA44_R1700 board = new MLSmartBoardAA44_R1700(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }
        /// <summary>
        /// Unlike CPUC_AA44_010V, this bool constructor sets no filter values, so all three keep
        /// their base values whatever expandible is.
        /// </summary>
        public CPUC_AA44_R1700(bool expandible)
            : base(expandible)
        {
            MLSmartBoardAA44_R1700 board = new MLSmartBoardAA44_R1700(this, false);
            board.IsSlave = false;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }


        /// <summary>
        /// Fixed label with no IsMaster() check, unlike the 010V variant.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "CPUC-AA44-R1700";
        }

    }



    [FileVersion("CFG_V01")]
    public class CPUC_S8844_010V : DDCCompact
    {
        /// <summary>
        /// Marks the controller as a solo board with the CPU_SOLO code. Both constructors set both
        /// of these, so IsSoloBoard and CPUType always agree for this class.
        /// </summary>
        public CPUC_S8844_010V()
            : base()
        {
            Expandable = false;
            MLSmartBoardS8844_010V board = new MLSmartBoardS8844_010V(this, false);
            board.IsSlave = false;
            AddBoard(board);
            IsSoloBoard = true;
            CPUType = CPUTypes.CPU_SOLO;
        }

        public CPUC_S8844_010V(bool expandible)
            : base(expandible)
        {
            MLSmartBoardS8844_010V board = new MLSmartBoardS8844_010V(this, false);
            board.IsSlave = false;
            AddBoard(board);
            IsSoloBoard = true;
            CPUType = CPUTypes.CPU_SOLO;
            // Expandable gives 1, 95 and 443; non-expandable gives 0, 31 and 443. These are the
            // same general values as DI8 and IO44, with a larger data buffer value.
            FsI2C_Filter = (byte)(expandible ? 0x01 : 0x00);
            AllFsGeneralFilter = (byte)(expandible ? 95 : 31);
            AllFsDataBufOK_Filter = (ushort)(expandible ? 443 : 443);
        }



        public override string GetCPUDescription()
        {
            return "CPUC-S8844-010V";
        }
    }


    [FileVersion("CFG_V01")]
    public class CPUC_S8844_R1700 : DDCCompact
    {
        public CPUC_S8844_R1700()
            : base()
        {
            Expandable = false;
            MLSmartBoardS8844_R1700 board = new MLSmartBoardS8844_R1700(this, false);
            board.IsSlave = false;
            AddBoard(board);
            IsSoloBoard = true;
            CPUType = CPUTypes.CPU_SOLO;
        }
        /// <summary>
        /// Mirrors CPUC_S8844_010V, including the filter values. Only the board class and the
        /// description logic differ.
        /// </summary>
        public CPUC_S8844_R1700(bool expandible)
            : base(expandible)
        {
            MLSmartBoardS8844_R1700 board = new MLSmartBoardS8844_R1700(this, false);
            board.IsSlave = false;
            AddBoard(board);
            IsSoloBoard = true;
            CPUType = CPUTypes.CPU_SOLO;
            FsI2C_Filter = (byte)(expandible ? 0x01 : 0x00);
            AllFsGeneralFilter = (byte)(expandible ? 95 : 31);
            AllFsDataBufOK_Filter = (ushort)(expandible ? 443 : 443);
        }


        /// <summary>
        /// Like CPUC_AA44_010V, the EX label is returned only when IsMaster() is true.
        /// </summary>
        public override string GetCPUDescription()
        {
            if(!IsMaster())
                return "CPUC-S8844-R1700";
            return "CPUC-EX-S8844-R1700";
        }
    }


    [FileVersion("CFG_V01")]
    public class SlaveDDCCompact: DDCCompact
    {

        /// <summary>
        /// Common base for the SLA_ models. It adds no board, so a bare instance has none until a
        /// subclass calls AddBoard. The exchange areas are 8 bytes each. Each bit area sits two
        /// addresses below its byte area: RX 783 before 785, TX 774 before 776.
        /// </summary>
        public SlaveDDCCompact() 
            : base()
        {
            XRXAREA_SIZE = 8;
            XTXAREA_SIZE = 8;
            Expandable = false;
            IsSlaveAsCPU = true;
            XRXAREA_ADDRESS = 785;
            XTXAREA_ADDRESS = 776;
            XRXBITAREA_ADDRESS = 783;
            XTXBITAREA_ADDRESS = 774;
        }


        /// <summary>
        /// Sets the sizes and the IsSlaveAsCPU flag but no addresses. Instances built this way keep
        /// the base values for all four addresses.
        /// </summary>
        public SlaveDDCCompact(bool expandible)
            : base(expandible)
        {
            XRXAREA_SIZE = 8;
            XTXAREA_SIZE = 8;
            IsSlaveAsCPU = true;
        }


        public override string GetCPUDescription()
        {
            return "SLA-AA44-010V";
        }


        /// <summary>
        /// Reads one byte at FIRSTSTEPPROGRAM from the device addressed by Code. The buffer is
        /// passed by ref so ReadMemory can fill it. The controller counts as running only when that
        /// byte is exactly 1; a value of 2, for example, reads as stopped.
        /// </summary>
        public override bool GetRunState()
        {
            byte[] data = new byte[1];

            App.Channel.ReadMemory(Code, FIRSTSTEPPROGRAM, 1, ref data);

            return data[0] == 1;

        }

    }


    [FileVersion("CFG_V01")]
    public class SLA_AA44_010V : SlaveDDCCompact
    {
        /// <summary>
        /// The board gets true both as the constructor argument and through IsSlave. It also gets
        /// the generic, scheduler and permanent-run flags that every SLA_ model in this file sets.
        /// IsSlaveAsCPU is already true from the base and is set again here.
        /// </summary>
        public SLA_AA44_010V() 
            : base()
        {
            Expandable = false;
            MLSmartBoardAA44_010V board = new MLSmartBoardAA44_010V(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            AddBoard(board);
            IsSlaveAsCPU = true;
            CPUType = CPUTypes.CPU_AA44;
            
        }


        public SLA_AA44_010V(bool expandible)
            : base(expandible)
        {
            MLSmartBoardAA44_010V board = new MLSmartBoardAA44_010V(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            AddBoard(board);

            IsSlaveAsCPU = true;
            CPUType = CPUTypes.CPU_AA44;
            
        }


        /// <summary>
        /// Same label as the SlaveDDCCompact base it derives from.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "SLA-AA44-010V";
        }

        /// <summary>
        /// Only this SLA_ model overrides the run check. It reads the byte at FLAGTF_ADDRESS and
        /// tests the 8 bit. For example, 0x0C gives 12 &amp; 8 = 8, which reads as running, while
        /// 0x07 gives 0, which reads as stopped.
        /// </summary>
        public override bool GetRunState()
        {
            byte[] data = new byte[1];

            App.Channel.ReadMemory(Code, FLAGTF_ADDRESS, 1, ref data);

            return (data[0]&8) == 8;

        }




    }



    [FileVersion("CFG_V01")]
    public class SLA_AA44_R1700 : SlaveDDCCompact
    {
        /// <summary>
        /// Same board flags as SLA_AA44_010V. Without its own GetRunState, it uses the base check
        /// on FIRSTSTEPPROGRAM.
        /// </summary>
        public SLA_AA44_R1700()
            : base()
        {
            Expandable = false;
            MLSmartBoardAA44_R1700 board = new MLSmartBoardAA44_R1700(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;

            IsSlaveAsCPU = true;
            AddBoard(board);
            CPUType = CPUTypes.CPU_AA44;
        }

        public SLA_AA44_R1700(bool expandible)
            : base(expandible)
        {
            MLSmartBoardAA44_R1700 board = new MLSmartBoardAA44_R1700(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;

            IsSlaveAsCPU = true;
            AddBoard(board);
            CPUType = CPUTypes.CPU_AA44;
        }


        /// <summary>
        /// Fixed label; the filters and the run check come from SlaveDDCCompact.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "SLA-AA44-R1700";
        }

    }


    [FileVersion("CFG_V01")]
    public class SLA_DAC4_010V : SlaveDDCCompact
    {
        /// <summary>
        /// Reports CPU_AA44 even though the board is a DAC4 board, so code that switches on CPUType
        /// treats it like the AA44 slaves.
        /// </summary>
        public SLA_DAC4_010V()
            : base()
        {
            Expandable = false;
            MLSmartBoardDAC4_010V board = new MLSmartBoardDAC4_010V(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }


        /// <summary>
        /// Same board flags as the parameterless path. expandible only reaches the base
        /// constructor.
        /// </summary>
        public SLA_DAC4_010V(bool expandible)
            : base(expandible)
        {
            MLSmartBoardDAC4_010V board = new MLSmartBoardDAC4_010V(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }


        public override string GetCPUDescription()
        {
            return "SLA-DAC4-010V";
        }

    }


    [FileVersion("CFG_V01")]
    public class SLA_ADC4_010V : SlaveDDCCompact
    {
        /// <summary>
        /// Also reports CPU_AA44 with an ADC4 board and relies on the inherited FIRSTSTEPPROGRAM
        /// run check.
        /// </summary>
        public SLA_ADC4_010V()
            : base()
        {
            Expandable = false;
            MLSmartBoardADC4_010V board = new MLSmartBoardADC4_010V(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }


        public SLA_ADC4_010V(bool expandible)
            : base(expandible)
        {
            MLSmartBoardADC4_010V board = new MLSmartBoardADC4_010V(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }



        /// <summary>
        /// Fixed label for the ADC4 0-10V slave.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "SLA-ADC4-010V";
        }

    }

    [FileVersion("CFG_V01")]
    public class SLA_ADC_R1700 : SlaveDDCCompact
    {
        /// <summary>
        /// Uses an ADC4_R1700 board with the CPU_AA44 code. The label returned below spells ADC4
        /// even though the class name does not.
        /// </summary>
        public SLA_ADC_R1700()
            : base()
        {
            Expandable = false;
            MLSmartBoardADC4_R1700 board = new MLSmartBoardADC4_R1700(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }


        public SLA_ADC_R1700(bool expandible)
            : base(expandible)
        {
            MLSmartBoardADC4_R1700 board = new MLSmartBoardADC4_R1700(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }



        public override string GetCPUDescription()
        {
            return "SLA-ADC4-R1700";
        }

    }

    [FileVersion("CFG_V01")]
    public class SLA_IO44 : SlaveDDCCompact
    {
        /// <summary>
        /// The one SLA_ model here that reports CPU_IO44 rather than CPU_AA44, which matches
        /// CPUC_IO44.
        /// </summary>
        public SLA_IO44()
            : base()
        {
            Expandable = false;
            MLSmartBoardIO44 board = new MLSmartBoardIO44(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_IO44;
        }


        public SLA_IO44(bool expandible)
            : base(expandible)
        {
            MLSmartBoardIO44 board = new MLSmartBoardIO44(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_IO44;
        }



        public override string GetCPUDescription()
        {
            return "SLA-IO44";
        }

    }

    [FileVersion("CFG_V01")]
    public class SLA_DI8 : SlaveDDCCompact
    {
        /// <summary>
        /// Reports CPU_AA44, whereas the master CPUC_DI8 with the same board class reports CPU_IN8.
        /// </summary>
        public SLA_DI8()
            : base()
        {
            Expandable = false;
            MLSmartBoardDI8 board = new MLSmartBoardDI8(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }


        /// <summary>
        /// Same slave board flags as the parameterless path. Neither constructor sets filter values
        /// or exchange addresses beyond those of the base.
        /// </summary>
        public SLA_DI8(bool expandible)
            : base(expandible)
        {
            MLSmartBoardDI8 board = new MLSmartBoardDI8(this, true);
            board.IsSlave = true;
            board.IsGeneric = true;
            board.ActivateScheduler = true;
            board.RunPermanent = true;
            IsSlaveAsCPU = true;
            AddBoard(board);

            CPUType = CPUTypes.CPU_AA44;
        }



        /// <summary>
        /// Fixed label; the run state uses the inherited FIRSTSTEPPROGRAM check.
        /// </summary>
        public override string GetCPUDescription()
        {
            return "SLA-DI8";
        }

    }

}
