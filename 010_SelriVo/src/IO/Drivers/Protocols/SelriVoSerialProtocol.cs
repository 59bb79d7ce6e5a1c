using System;
using System.Collections.Generic;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>SelriVo over serial lines: the eZ80 frame (see eZ80Protocol), with the DDC compact flash.</summary>
    internal static class SelriVoSerialProtocol
    {
        static int Max(Protocol.ProtocolParameters parameter, int node, string protocolparameters)
        {
            return eZ80Protocol.Max(parameter, Protocols.SELRIVO_SERIAL, node, protocolparameters, 5);
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int address, int len, string protocolparameters)
        {
            return eZ80Protocol.Read(node, eZ80Protocol.READ, address, 3, len, Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetReadMultiMessage(int node, int[] addresses, int[] lens, string protocolparameters)
        {
            return eZ80Protocol.ReadMulti(node, addresses, lens, Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetWriteMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITE, eZ80Protocol.Address(address, 3), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetWriteConstantMemoryMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITECONST, eZ80Protocol.Address(address, 4), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), false);
        }

        /// <summary>Flash writes go in pieces of the flash page size (64 bytes by default).</summary>
        public static List<ProtocolMessage> GetWriteConstantDDCCompactMemoryMessage(int node, int address, byte[] data, string protocolparameters)
        {
            int chunk = Protocol.GetProtocolParameter(Protocol.ProtocolParameters.WRITEMAX, Protocols.SELRIVO_SERIAL_FLASH, node, protocolparameters);
            return eZ80Protocol.Write(node, eZ80Protocol.WRITEFLASH, eZ80Protocol.Address(address, 4), 1, data, chunk, false);
        }

        public static List<ProtocolMessage> GetReadFlashDDCompactMessage(int node, int address, int len, string protocolparameters)
        {
            int chunk = Protocol.GetProtocolParameter(Protocol.ProtocolParameters.READMAX, Protocols.SELRIVO_SERIAL_FLASH, node, protocolparameters);
            return eZ80Protocol.Read(node, eZ80Protocol.READFLASH, address, 4, len, chunk, false);
        }

        public static List<ProtocolMessage> GetEraseConstantMemoryMessage(int node, int address, int len, string protocolparameters)
        {
            return eZ80Protocol.GetEraseConstantMemoryMessage(node, address, len, protocolparameters);
        }

        public static List<ProtocolMessage> GetWriteBitMessage(int node, int address, int bit, bool bitstatus, string protocolparameters)
        {
            return eZ80Protocol.GetWriteBitMessage(node, address, bit, bitstatus, protocolparameters);
        }

        internal static ProtocolSlaveOperation MatchSlaveMessage(byte[] buffer, int len)
        {
            return eZ80Protocol.MatchSlaveMessage(Protocols.SELRIVO_SERIAL, buffer, len, false);
        }

        internal static ProtocolSlaveResponse CreateSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            return eZ80Protocol.CreateSlaveResponse(request, error, false);
        }
    }
}
