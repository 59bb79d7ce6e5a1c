/*
 * Builds a write-style action that erases a span of write-protected memory: after the channel-only
 * base constructor runs, it copies protocol, node and parameters onto the action and appends the
 * protocol layer's erase messages for the address and length to Messages.
 */
using System.Collections.Generic;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// This class handles erase command's to write-protected memory, for example
    /// EEPROM or FLASH.
    /// </summary>
    public class IOEraseConstantMemoryAction : IOWriteAction
    {
        public IOEraseConstantMemoryAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int address, int len, string protocolparameters)
            : base(iochannel) {

            SetBitAction = false;

            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;

            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetEraseConstantMemoryMessage(protocol, node, address, len, protocolparameters);

            // A null or empty message list leaves Messages as it was.
            if (l != null && l.Count > 0) {
                Messages.AddRange(l);
            }

        }

        internal IOEraseConstantMemoryAction()
            : base() {
        }

    }
}
