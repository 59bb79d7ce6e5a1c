using System;
using System.IO;
using System.Xml.Serialization;
using Xunit;
using P = SelriVo.IO.Drivers.Protocols.Protocols;

namespace Embedded.Tests.Protocols
{
    public class ProtocolNamesTests
    {
        [Fact]
        public void Aliases_AreTheProtocol_WhichKeepsItsOwnNameInTextAndXml()
        {
            // The protocol parameters string ("MODBUS_RTU,*,100,50,8") and the XML files match
            // the protocol's own name.
            foreach (string name in new[] { "MODBUS_RTU", "MODBUS_TCP", "EZ80_MODBUS", "EZ80_MODBUS_PLUS", "SELRIVO_OVERIP",
                "SELRIVO_SERIAL", "SELRIVO_SERIAL_FLASH", "MODULO_DRIVER", "OPC_SERVER", "BACNET", "IPIC_DRIVER", "EASYLOGIC" })
                Assert.Equal(name, ((P)Enum.Parse(typeof(P), name)).ToString());
            Assert.Equal(P.MODBUS_RTU, P.ModbusRTU);
            Assert.Equal(P.SELRIVO_SERIAL, P.SELRIVO);
            StringWriter w = new StringWriter();
            new XmlSerializer(typeof(P)).Serialize(w, P.ModbusTCP);
            Assert.Contains(">MODBUS_TCP<", w.ToString());
        }
    }
}
