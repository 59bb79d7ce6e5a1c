using System;
using System.Collections.Generic;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// Modulo boards: the eZ80 frame (see eZ80Protocol) for RAM, constant memory (the top address
    /// byte selects the memory) and registers (register number, byte offset).
    /// </summary>
    internal static class ModuloProtocol
    {
        static int Max(Protocol.ProtocolParameters parameter, int node, string protocolparameters)
        {
            return eZ80Protocol.Max(parameter, Protocols.MODULO_DRIVER, node, protocolparameters, 5);
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int address, int len, string protocolparameters)
        {
            return eZ80Protocol.Read(node, eZ80Protocol.READ, address, 3, len, Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetWriteMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITE, eZ80Protocol.Address(address, 3), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetReadConstantMemoryMessage(int node, int address, int len, string protocolparameters)
        {
            return eZ80Protocol.Read(node, eZ80Protocol.READCONST, address, 4, len, Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetWriteConstantMemoryMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITECONST, eZ80Protocol.Address(address, 4), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), false);
        }

        public static List<ProtocolMessage> GetReadRegisterMessage(int node, int register, int offset, int len, string protocolparameters)
        {
            int chunk = Max(Protocol.ProtocolParameters.READMAX, node, protocolparameters);
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            for (int done = 0; done < len; done += chunk)
            {
                int n = Math.Min(chunk, len - done);
                messages.Add(new eZ80ProtocolMessage(node, eZ80Protocol.READREGISTER, new byte[] { (byte)register, (byte)(offset + done), (byte)n }, n, false));
            }
            return messages;
        }

        public static List<ProtocolMessage> GetWriteRegisterMessage(int node, int register, int offset, byte[] data, string protocolparameters)
        {
            return eZ80Protocol.Write(node, eZ80Protocol.WRITEREGISTER, new byte[] { (byte)register, (byte)offset }, 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, node, protocolparameters), false);
        }
    }
}
