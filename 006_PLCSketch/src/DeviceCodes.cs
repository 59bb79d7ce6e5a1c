namespace PLCSketch
{
    /// <summary>
    /// Offsets added to a block's UniqueID to give its day and configuration panel/HMI nodes block
    /// codes of their own (POnOffBlockC). They sit above any UniqueID and
    /// below the system codes of PLC.HMIBlockCodesMask; the Sketch only stores and compares them.
    /// </summary>
    public enum BlockBaseID { PONOFF_DAY = 0x100000, PONOFF_CONF = 0x200000 }

    /// <summary>
    /// HMI subnodes of an exported regulator node, by subcode (HMI.ExportSysCNET5, which nothing
    /// calls). Where PIDBlock/ROnOffBlock/POnOffBlock name the same value the subcode is theirs
    /// (X, Y, Xp, Xwp, AutoMan, Setpoints, ...); MonoDuo, AutoTune and the RONOFF setpoint flags
    /// have none there and take plain values.
    /// </summary>
    public class HMIPID
    {
        public enum SubNodes { Processo = 1, Out = 2, Setpoint = 3, MonoDuo = 4, AutoTune = 6, Work = 15, AutoMan = 17 }
    }

    public class HMIRONOFF
    {
        public enum SubNodes { Processo = 1, Out = 2, Work = 17, AutoMan = 18, SetpointH = 20, SetpointL, SetpointHH, SetpointLL, MonoDuo, AutoTune }
    }

    public class HMIPONOFF
    {
        public enum SubNodes { Out = 1, PO = 19 }
    }

    /// <summary>
    /// Memory of a PLC read by its panel's info page (PLC.DiagnosticDisplay): the OS version is the 3 bytes at
    /// 0xFFF0 (as MainForm.PLC reads it), the program version the first 4 bytes of the versions
    /// buffer (CONFIGURATIONBUFFERVERSIONS_ADDRESS of PLC.CreateDefaultLinkerFile, 1F200), the
    /// Modulo Sketch version the next 4 (as PLC.ParseVersionsBuffer reads them).
    /// The upload command byte is the byte after the versions block.
    /// </summary>
    public class MultiClassSketch
    {
        public enum MultiClassSketch60
        {
            ADDRESS_VERSION_OS_MAJOR = 0xFFF0, ADDRESS_VERSION_OS_MINOR, ADDRESS_VERSION_OS_REVISION,
            ADDRESS_VERSION_PROGRAMS_MAJOR = 0x1F200, ADDRESS_VERSION_PROGRAMS_MINOR, ADDRESS_VERSION_PROGRAMS_REVISION,
            ADDRESS_VERSION_SKETCH_MAJOR = 0x1F204, ADDRESS_VERSION_SKETCH_MINOR, ADDRESS_VERSION_SKETCH_REVISION,
            ADDRESS_COMMAND_UPLOAD = 0x1F220
        }
    }

    /// <summary>
    /// Bus window of a board (BoardBase.SlotMask: the board answers at SlotMask+1..+15). I2C is the
    /// plain window that MLIO22MIX moves by 0x10; COM and Internal are flags of the COM coupler.
    /// </summary>
    [System.Flags]
    public enum SlotType { I2C = 0x00, COM = 0x40, Internal = 0x80 }

    /// <summary>
    /// Pre-calculation of a Beckhoff analog terminal, written in bits 1.. of its ADC configuration
    /// byte (Compiler), numbered in the order listed.
    /// </summary>
    public enum ADCPreCalculation { Calc010V, Calc_RTD1700, Calc_RTD1700_x2, Calc_0_65535 }

    /// <summary>Interrupt service codes of the primitive modules: ROnOff is 14, as ROnOffBlock and ROnOffBlockC set it.</summary>
    public class IOPrimitiveModule
    {
        public enum ISR_CODES { ROnOff = 14 }
    }

    public class PrimitiveISC
    {
        public enum Values { RONOFF = 14 }
    }

    /// <summary>Channel's name for the driver error of a write the device did not confirm.</summary>
    public class ExceptionFlatter
    {
        public enum DriverErrors { write_error = LorleLor.IO.DriverErrors.DRIVER_E_FAILED }
    }
}
