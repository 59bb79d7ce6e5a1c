/*
 * Enumerations for serial line settings, device drivers and OPC item kinds used by the serial
 * configuration and by item decoding.
 */
using System;

namespace SelriVo.Serialization
{
    public enum DataBits:byte {BIT8=8, BIT7=7};

    /// <summary>
    /// ParityBits and StopBits number their members from 0 in declaration order.
    /// </summary>
    public enum ParityBits:byte {NOPARITY, ODDPARITY, EVENPARITY, MARKPARITY, SPACEPARITY};

    public enum StopBits:byte {ONESTOPBIT, ONE5STOPBITS, TWOSTOPBITS};

	public enum Drivers:byte { DRIVER_IPIC = 100, DRIVER_EZ80=102, DRIVER_EZ80PLUS=103, DRIVER_MODBUSRTU=104,
                   DRIVER_MODBUSASCII = 105, DRIVER_MODULO = 106, DRIVER_SELRIVO_OVERIP = 108, DRIVER_SELRIVO_OVERSERIAL = 109, DRIVER_SIMULATOR = 199, DRIVER_MODBUSASCII_VIPENERGY = 230,
                   /// <summary>
                   /// These aliases reuse 103 and 102, so a switch cannot list both names of a
                   /// pair, and ToString may return either name.
                   /// </summary>
                   ADDRESSDECODER = DRIVER_EZ80PLUS, PLC_MODBUS = DRIVER_EZ80 }

    /// <summary>
    /// Each kind is a distinct single bit, from 1 to 0x10.
    /// </summary>
    public enum NativeItemType {
        Digital     = 1,
        Analog      = 2,
        Binary      = 4,
        Buffer      = 8,
        Time        = 0x10
    };
}
