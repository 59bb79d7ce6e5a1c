using System;
using System.Xml.Serialization;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// Field-bus protocols of the drivers, one value per protocol; the other names the callers use
    /// are aliases of the same value and are written to XML under the protocol's own name.
    /// Enum.ToString finds a name by binary search over the names sorted by value, so within each
    /// value the names stand in the order that makes ToString give the protocol's own name (the
    /// protocol parameters string is matched on it): keep that order when adding a name.
    /// </summary>
    public enum Protocols
    {
        [XmlIgnore] ModbusRTU = 0,
        [XmlIgnore] Modbus = 0,
        MODBUS_RTU = 0,
        MODBUS_TCP = 1,
        [XmlIgnore] ModbusTCP = MODBUS_TCP,
        EZ80_MODBUS = 2,
        [XmlIgnore] EZ80 = EZ80_MODBUS,
        [XmlIgnore] P1000 = EZ80_MODBUS,
        [XmlIgnore] P8000Universal = EZ80_MODBUS,
        [XmlIgnore] EZ80T100 = 3,
        EZ80_MODBUS_PLUS = 3,
        [XmlIgnore] ADDRESSDECODER = EZ80_MODBUS_PLUS,
        SELRIVO_OVERIP = 4,
        [XmlIgnore] MULTIPROTOCOL_SELRIVOOVERIP = SELRIVO_OVERIP,
        [XmlIgnore] SELRIVO = 5,
        SELRIVO_SERIAL = 5,
        [XmlIgnore] MULTIPROTOCOL_SELRIVOOVERSERIAL = SELRIVO_SERIAL,
        SELRIVO_SERIAL_FLASH = 6,
        [XmlIgnore] SketchProtocol = SELRIVO_SERIAL_FLASH,
        MODULO_DRIVER = 7,
        [XmlIgnore] SelriVo = MODULO_DRIVER,
        OPC_SERVER = 8,
        BACNET = 9,
        IPIC_DRIVER = 10,
        EASYLOGIC = 11,
        [XmlIgnore] Easylogic = EASYLOGIC
    }
}
