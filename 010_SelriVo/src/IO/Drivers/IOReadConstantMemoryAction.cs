using System.Collections.Generic;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// This class handles read operations to for example EEPROM-memory or FLASH-memory
    /// </summary>
    public class IOReadConstantMemoryAction : IOReadAction
    {
        /// <summary>
        /// Generic constructor
        /// </summary>
        /// <param name="len">number of bytes to read</param>
        public IOReadConstantMemoryAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int address, int len, string protocolparameters) 
            : base(iochannel) {
            
            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = new int[1];
            Lens = new int[1];
            Addresses[0] = address;
            Lens[0] = len;

            // The arrays are passed whole, so the message builder sees the same single address and
            // length the action records.
            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetReadConstantMemoryMessage(protocol, node, Addresses, Lens, protocolparameters); 

            if (l != null && l.Count > 0) {
                // Nothing is queued when the protocol returns null or no messages.
                Messages.AddRange(l);
            }

        }

        /// <summary>
        /// Read from constant memory, register based
        /// </summary>
        /// <param name="register">The register to read from</param>
        /// <param name="offset">The offset to the register to read from</param>
        /// <param name="len">Number of bytes to read</param>
        public IOReadConstantMemoryAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int register, int offset, int len, string protocolparameters)
            : base(iochannel) {

            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = new int[1];
            Lens = new int[1];
            // The register is stored as the address and the offset is not kept, so two reads from
            // different offsets of one register record the same address.
            Addresses[0] = register;
            Lens[0] = len;

            // Unlike the address based read, this builder takes scalar values rather than the
            // Addresses and Lens arrays.
            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetReadRegisterMessage(protocol, node, register, offset, len, protocolparameters); 

            if (l != null && l.Count > 0) {
                Messages.AddRange(l);
            }

        }

        internal IOReadConstantMemoryAction()
            : base() {
        }

    }
}
