using System;
using System.Collections.Generic;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// SelriVo over TCP/UDP: the eZ80 frame without CRC after a 6-byte header (see eZ80Protocol).
    /// </summary>
    internal static class SelriVoOverIPProtocol
    {
        /// <summary>Request counter; Protocol.UpdateAction stamps it on each request.</summary>
        internal static uint ID;

        /// <summary>Header: ID low byte first, two zero bytes, length of what follows high byte first.</summary>
        internal static void FillHeader(byte[] buffer)
        {
            byte[] id = BitConverter.GetBytes(ID);
            buffer[0] = id[0];
            buffer[1] = id[1];
            buffer[2] = 0;
            buffer[3] = 0;
            buffer[4] = (byte)((buffer.Length - 6) >> 8);
            buffer[5] = (byte)(buffer.Length - 6);
        }

        static int Max(Protocol.ProtocolParameters parameter, int node, string protocolparameters)
        {
            return eZ80Protocol.Max(parameter, Protocols.SELRIVO_OVERIP, node, protocolparameters, 9);
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int address, int len, string protocolparameters)
        {
            return eZ80Protocol.Read(node, eZ80Protocol.READ, address, 3, len, Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters), true);
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int[] addresses, int[] lens, string protocolparameters)
        {
            return eZ80Protocol.ReadMulti(node, addresses, lens, Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters), true);
        }

        public static List<ProtocolMessage> GetWriteMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITE, eZ80Protocol.Address(address, 3), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), true);
        }

        public static List<ProtocolMessage> GetWriteConstantMemoryMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITECONST, eZ80Protocol.Address(address, 4), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), true);
        }

        public static List<ProtocolMessage> GetEraseConstantMemoryMessage(int node, int address, int len, string protocolparameters)
        {
            return eZ80Protocol.One(node, eZ80Protocol.ERASECONST, Concat(eZ80Protocol.Address(address, 4), (byte)len), true);
        }

        public static List<ProtocolMessage> GetWriteBitMessage(int node, int address, int bit, bool bitstatus, string protocolparameters)
        {
            return eZ80Protocol.One(node, eZ80Protocol.WRITEBIT, Concat(eZ80Protocol.Address(address, 3), (byte)bit, (byte)(bitstatus ? 1 : 0)), true);
        }

        static byte[] Concat(byte[] a, params byte[] b)
        {
            byte[] r = new byte[a.Length + b.Length];
            a.CopyTo(r, 0);
            b.CopyTo(r, a.Length);
            return r;
        }

        internal static ProtocolSlaveOperation MatchSlaveMessage(byte[] buffer, int len)
        {
            return eZ80Protocol.MatchSlaveMessage(Protocols.SELRIVO_OVERIP, buffer, len, true);
        }

        internal static ProtocolSlaveResponse CreateSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            return eZ80Protocol.CreateSlaveResponse(request, error, true);
        }
    }
}
