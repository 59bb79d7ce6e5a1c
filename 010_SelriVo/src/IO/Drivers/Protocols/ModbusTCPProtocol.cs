using System;
using System.Collections.Generic;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// Modbus TCP frames (public Modbus specification): MBAP header, unit byte, PDU. Addresses,
    /// data and PDUs as in ModbusRTUProtocol.
    /// </summary>
    internal static class ModbusTCPProtocol
    {
        /// <summary>Transaction counter; Protocol.UpdateAction stamps it on each request.</summary>
        internal static uint ID;

        /// <summary>Fills the MBAP header: transaction ID, protocol 0, length of what follows.</summary>
        internal static void FillMBAP(ref byte[] buffer)
        {
            byte[] id = BitConverter.GetBytes(ID);
            buffer[0] = id[0];
            buffer[1] = id[1];
            buffer[2] = 0;
            buffer[3] = 0;
            buffer[4] = (byte)((buffer.Length - 6) >> 8);
            buffer[5] = (byte)(buffer.Length - 6);
        }

        static List<ProtocolMessage> Messages(int node, List<byte[]> pdus)
        {
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            foreach (byte[] pdu in pdus)
                messages.Add(new ModbusTCPProtocolPDUMessage(node, pdu));
            return messages;
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int[] addresses, int[] lens, string protocolparameters)
        {
            int max = Protocol.GetProtocolParameter(Protocol.ProtocolParameters.READMAX, Protocols.MODBUS_TCP, node, protocolparameters) - 9;
            return Messages(node, ModbusRTUProtocol.ReadPDUs(addresses, lens, max));
        }

        public static List<ProtocolMessage> GetWriteMessage(int node, int address, byte[] data, string protocolparameters)
        {
            int max = Protocol.GetProtocolParameter(Protocol.ProtocolParameters.WRITEMAX, Protocols.MODBUS_TCP, node, protocolparameters) - 12;
            return Messages(node, ModbusRTUProtocol.WritePDUs(address, data, max));
        }

        public static List<ProtocolMessage> GetWriteBitMessage(int node, int address, int bit, bool bitstatus, string protocolparameters)
        {
            byte fc; int pdu;
            if (ModbusRTUProtocol.Decode(address, out fc, out pdu) && fc == 1 && bit >= 0 && bit <= 15)
                return new List<ProtocolMessage> { new ModbusTCPProtocolWriteCoilMessage(node, pdu + bit, bitstatus) };
            byte[] p = ModbusRTUProtocol.WriteBitPDU(address, bit, bitstatus);
            return Messages(node, p == null ? new List<byte[]>() : new List<byte[]> { p });
        }

        internal static ProtocolSlaveOperation MatchSlaveMessage(byte[] buffer, int len)
        {
            if (len < 8)
                return null;
            int framelen = 6 + ((buffer[4] << 8) | buffer[5]);
            if (len < framelen)
                return null;
            byte[] frame = new byte[framelen];
            Array.Copy(buffer, frame, framelen);
            return ModbusRTUProtocol.MatchSlavePDU(Protocols.MODBUS_TCP, frame, 7);
        }

        internal static ProtocolSlaveResponse CreateSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            ProtocolSlaveResponse response = new ProtocolSlaveResponse();
            response.ResponseBuffer = ModbusRTUProtocol.Frame(Protocols.MODBUS_TCP, request.RequestBuffer, ModbusRTUProtocol.SlaveReplyPDU(request, error, 7));
            response.Socket = request.Socket;
            return response;
        }
    }

    /// <summary>One Modbus TCP request (any function) and its reply.</summary>
    internal class ModbusTCPProtocolPDUMessage : ModbusTCPProtocolMessage
    {
        public ModbusTCPProtocolPDUMessage(int node, byte[] pdu)
        {
            m_node = (byte)node;
            SendBuffer = new byte[7 + pdu.Length];
            ModbusTCPProtocol.FillMBAP(ref SendBuffer);
            SendBuffer[6] = m_node;
            Array.Copy(pdu, 0, SendBuffer, 7, pdu.Length);
        }

        internal override bool MessageReceiveComplete(byte[] receivedbuffer, int len)
        {
            return len >= 8 && len >= 6 + ((receivedbuffer[4] << 8) | receivedbuffer[5]);
        }

        public override void Parse()
        {
            Data = new byte[0];
            if (CheckID(ReceivedBuffer, out Error) && CheckNode(m_node, ReceivedBuffer, out Error))
                Error = ModbusRTUProtocol.ParseReply(SendBuffer, 7, ReceivedBuffer, 7, out Data);
        }
    }
}
