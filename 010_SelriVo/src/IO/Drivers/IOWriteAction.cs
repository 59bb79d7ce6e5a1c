/*
 * Describes a write to a device node, either a block of bytes at one address or a single bit, and
 * turns it into protocol messages when constructed. Each public constructor records the target in
 * one-element Addresses and Lens arrays, sets SetBitAction to mark which form it is, and appends
 * the messages returned by the protocol layer to Messages. Subclasses call the channel-only
 * constructor and fill these fields themselves.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
    public class IOWriteAction : IOAction
    {
        internal bool SetBitAction;

        internal int[] Bits;
	    internal byte[] Data;

        public IOWriteAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int address, byte[] data, string protocolparameters) : base(iochannel) {
            
            SetBitAction = false;
            
            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = new int[1];
            Lens = new int[1];
            Data = data;
            Addresses[0] = address;
            // A null data throws here, before any message is built; for example, 4 bytes at
            // address 16 gives Addresses[0] = 16 and Lens[0] = 4.
            Lens[0] = data.Length;

            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetWriteMessage(protocol, node, address, data, protocolparameters);

            if (l != null && l.Count > 0) {
                Messages.AddRange(l);
            }

        }

        public IOWriteAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int address, int bit, bool bitstatus, string protocolparameters)
            : base(iochannel) {

            SetBitAction = true;

            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Bits = new int[1];
            Addresses = new int[1];
            Lens = new int[1];
            Bits[0] = bit;
            Addresses[0] = address;
            // A bit write counts as length 1, and bitstatus goes only into the message, not onto
            // the action.
            Lens[0] = 1;

            List<ProtocolMessage> l = Drivers.Protocols.Protocol.GetWriteBitMessage(protocol, node, address, bit, bitstatus, protocolparameters);

            if (l != null && l.Count > 0) {
                Messages.AddRange(l);
            }

        }

        internal IOWriteAction(IOChannel iochannel)
            : base(iochannel) {
        }

        internal IOWriteAction() {
        }

    }
}
