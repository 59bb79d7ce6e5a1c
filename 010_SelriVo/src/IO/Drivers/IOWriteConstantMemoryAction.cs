using System.Collections.Generic;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// This class handles write action's to for example EEPROM-memory or FLASH-memory
    /// </summary>
    public class IOWriteConstantMemoryAction : IOWriteAction
    {

        public IOWriteConstantMemoryAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int address, byte[] data, string protocolparameters)
            : base(iochannel) {

            // Constant memory writes are never bit writes, so later handling treats Data as a byte
            // block.
            SetBitAction = false;

            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = new int[1];
            Lens = new int[1];
            Data = data;
            Addresses[0] = address;
            // Data must not be null; with an empty array Lens holds zero and the outcome depends
            // on what the protocol returns.
            Lens[0] = data.Length;

            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetWriteConstantMemoryMessage(protocol, node, address, data, protocolparameters);

            if (l != null && l.Count > 0) {
                Messages.AddRange(l);
            }

        }

        /// <summary>
        /// Write to constant memory, register based
        /// </summary>
        /// <param name="register">The register to write to</param>
        /// <param name="offset">The offset to the register to write to</param>
        /// <param name="data">The first byte in array will be written to the offset, the last byte in the array will be written to the last offset</param>
        public IOWriteConstantMemoryAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int register, int offset, byte[] data, string protocolparameters)
            : base(iochannel) {

            SetBitAction = false;

            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = new int[1];
            Lens = new int[1];
            Data = data;
            // The register number is stored as the address; the offset is passed only to the
            // message builder and is not kept on the action.
            Addresses[0] = register;
            Lens[0] = data.Length;

            // Register based writes use a different message builder than the address based
            // constructor, even though the stored fields look alike.
            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetWriteRegisterMessage(protocol, node, register, offset, data, protocolparameters);

            if (l != null && l.Count > 0) {
                Messages.AddRange(l);
            }

        }

        /// <summary>
        /// Parameterless constructor for building the action outside the public constructors.
        /// </summary>
        internal IOWriteConstantMemoryAction()
            : base() {
        }

    }
}
