using System;
using System.Collections.Generic;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// Modbus RTU frames (public Modbus specification): node, PDU, CRC16 low byte first. Addresses
    /// use the Modbus notation: 1-65536 coils, 100001-165536 discrete inputs, 300001-365536 input
    /// registers, 400001-465536 holding registers. Read data comes back one byte per bit, and two
    /// bytes per register low byte first. The PDU helpers here serve Modbus TCP too.
    /// </summary>
    internal static class ModbusRTUProtocol
    {
        /// <summary>Read function code and PDU address of a Modbus address; false when out of range.</summary>
        internal static bool Decode(int address, out byte readfc, out int pdu)
        {
            readfc = 0; pdu = -1;
            if (address >= 1 && address <= 65536) { readfc = 1; pdu = address - 1; }
            else if (address >= 100001 && address <= 165536) { readfc = 2; pdu = address - 100001; }
            else if (address >= 300001 && address <= 365536) { readfc = 4; pdu = address - 300001; }
            else if (address >= 400001 && address <= 465536) { readfc = 3; pdu = address - 400001; }
            return readfc != 0;
        }

        /// <summary>The Modbus address of a read function's PDU address (inverse of Decode).</summary>
        internal static int Encode(byte readfc, int pdu)
        {
            return pdu + (readfc == 1 ? 1 : readfc == 2 ? 100001 : readfc == 4 ? 300001 : 400001);
        }

        static byte[] Pdu(byte fc, int a, int b)
        {
            return new byte[] { fc, (byte)(a >> 8), (byte)a, (byte)(b >> 8), (byte)b };
        }

        /// <summary>Read PDUs of maxbytes data bytes at most each; empty when an address is invalid.</summary>
        internal static List<byte[]> ReadPDUs(int[] addresses, int[] lens, int maxbytes)
        {
            List<byte[]> pdus = new List<byte[]>();
            for (int i = 0; i < addresses.Length; i++)
            {
                byte fc; int pdu;
                if (!Decode(addresses[i], out fc, out pdu) || lens[i] <= 0)
                    return new List<byte[]>();
                int per = (fc >= 3) ? maxbytes / 2 : Math.Min(maxbytes * 8, 2000);
                for (int done = 0; done < lens[i]; done += per)
                    pdus.Add(Pdu(fc, pdu + done, Math.Min(per, lens[i] - done)));
            }
            return pdus;
        }

        /// <summary>
        /// Write PDUs for coils (one data byte per coil, non-zero is on) or holding registers (two
        /// bytes per register, low byte first); a single item uses function 5 or 6, more use 15 or 16.
        /// </summary>
        internal static List<byte[]> WritePDUs(int address, byte[] data, int maxbytes)
        {
            List<byte[]> pdus = new List<byte[]>();
            byte fc; int pdu;
            if (!Decode(address, out fc, out pdu) || (fc != 1 && fc != 3) || data == null || data.Length == 0)
                return pdus;
            if (fc == 3)
            {
                if (data.Length % 2 != 0) return pdus;
                int regs = data.Length / 2, per = maxbytes / 2;
                for (int done = 0; done < regs; done += per)
                {
                    int q = Math.Min(per, regs - done);
                    if (q == 1)
                    {
                        pdus.Add(Pdu(6, pdu + done, data[done * 2] | (data[done * 2 + 1] << 8)));
                        continue;
                    }
                    byte[] p = new byte[6 + q * 2];
                    Array.Copy(Pdu(16, pdu + done, q), p, 5);
                    p[5] = (byte)(q * 2);
                    Array.Copy(SwapRegisters(data, done * 2, q * 2), 0, p, 6, q * 2);
                    pdus.Add(p);
                }
            }
            else
            {
                int per = Math.Min(maxbytes * 8, 1968);
                for (int done = 0; done < data.Length; done += per)
                {
                    int q = Math.Min(per, data.Length - done);
                    if (q == 1)
                    {
                        pdus.Add(Pdu(5, pdu + done, data[done] != 0 ? 0xFF00 : 0));
                        continue;
                    }
                    byte[] p = new byte[6 + (q + 7) / 8];
                    Array.Copy(Pdu(15, pdu + done, q), p, 5);
                    p[5] = (byte)((q + 7) / 8);
                    for (int c = 0; c < q; c++)
                        if (data[done + c] != 0) p[6 + c / 8] |= (byte)(1 << (c % 8));
                    pdus.Add(p);
                }
            }
            return pdus;
        }

        /// <summary>
        /// One bit: a coil (address plus bit) through function 5, or a bit of a holding register
        /// through function 22 (mask write). Null for other addresses.
        /// </summary>
        internal static byte[] WriteBitPDU(int address, int bit, bool bitstatus)
        {
            byte fc; int pdu;
            if (!Decode(address, out fc, out pdu) || bit < 0 || bit > 15)
                return null;
            if (fc == 1)
                return Pdu(5, pdu + bit, bitstatus ? 0xFF00 : 0);
            if (fc != 3)
                return null;
            byte[] p = new byte[7];
            Array.Copy(Pdu(22, pdu, ~(1 << bit) & 0xFFFF), p, 5);
            int or = bitstatus ? (1 << bit) : 0;
            p[5] = (byte)(or >> 8); p[6] = (byte)or;
            return p;
        }

        /// <summary>Length of the reply PDU starting at buffer[offset], or 0 while unknown.</summary>
        internal static int ReplyLength(byte[] buffer, int offset, int len)
        {
            if (len - offset < 2) return 0;
            byte fc = buffer[offset];
            if ((fc & 0x80) != 0) return 2;
            if (fc <= 4) return 2 + buffer[offset + 1];
            if (fc == 22) return 7;
            return 5;
        }

        /// <summary>
        /// Checks the reply PDU at reply[roffset] against the request PDU at request[qoffset] and
        /// returns the read data (empty for writes).
        /// </summary>
        internal static ProtocolMessage.MessageErrors ParseReply(byte[] request, int qoffset, byte[] reply, int roffset, out byte[] data)
        {
            data = new byte[0];
            byte fc = request[qoffset];
            if (reply.Length < roffset + 2)
                return ProtocolMessage.MessageErrors.BAD_FORMAT;
            if (reply[roffset] == (fc | 0x80))
                return ProtocolMessage.ExceptionError(reply[roffset + 1]);
            if (reply[roffset] != fc)
                return ProtocolMessage.MessageErrors.BAD_FORMAT;
            if (fc > 4)
                return ProtocolMessage.MessageErrors.NONE;
            int q = (request[qoffset + 3] << 8) | request[qoffset + 4];
            int bc = reply[roffset + 1];
            if (bc != ((fc >= 3) ? q * 2 : (q + 7) / 8) || reply.Length < roffset + 2 + bc)
                return ProtocolMessage.MessageErrors.BAD_FORMAT;
            data = (fc >= 3) ? SwapRegisters(reply, roffset + 2, bc) : UnpackBits(reply, roffset + 2, q);
            return ProtocolMessage.MessageErrors.NONE;
        }

        /// <summary>Swaps the two bytes of each register (Modbus order to low byte first and back).</summary>
        internal static byte[] SwapRegisters(byte[] src, int offset, int count)
        {
            byte[] r = new byte[count];
            for (int i = 0; i + 1 < count; i += 2)
            {
                r[i] = src[offset + i + 1];
                r[i + 1] = src[offset + i];
            }
            return r;
        }

        static byte[] UnpackBits(byte[] src, int offset, int q)
        {
            byte[] r = new byte[q];
            for (int i = 0; i < q; i++)
                r[i] = (byte)((src[offset + i / 8] >> (i % 8)) & 1);
            return r;
        }

        /// <summary>Length of a master's request PDU at buffer[offset], or 0 while unknown.</summary>
        internal static int RequestLength(byte[] buffer, int offset, int len)
        {
            if (len - offset < 1) return 0;
            byte fc = buffer[offset];
            if (fc == 15 || fc == 16) return (len - offset < 6) ? 0 : 6 + buffer[offset + 5];
            if (fc == 22) return 7;
            return 5;
        }

        /// <summary>
        /// A read request (functions 1-4) becomes a ProtocolSlaveRequest with the Modbus address;
        /// any other function is answered at once with the illegal-function exception.
        /// </summary>
        internal static ProtocolSlaveOperation MatchSlavePDU(Protocols protocol, byte[] frame, int offset)
        {
            byte fc = frame[offset];
            if (fc >= 1 && fc <= 4)
            {
                ProtocolSlaveRequest request = new ProtocolSlaveRequest();
                request.Protocol = protocol;
                request.Node = frame[offset - 1];
                request.Address = (uint)Encode(fc, (frame[offset + 1] << 8) | frame[offset + 2]);
                request.Len = (uint)((frame[offset + 3] << 8) | frame[offset + 4]);
                request.RequestBuffer = frame;
                return request;
            }
            ProtocolSlaveResponse response = new ProtocolSlaveResponse();
            response.ResponseBuffer = Frame(protocol, frame, new byte[] { (byte)(fc | 0x80), 1 });
            return response;
        }

        /// <summary>Reply PDU to a read request: its data, or the exception for the error.</summary>
        internal static byte[] SlaveReplyPDU(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error, int offset)
        {
            byte fc = request.RequestBuffer[offset];
            int q = (int)request.Len;
            int bc = (fc >= 3) ? q * 2 : (q + 7) / 8;
            if (error == ProtocolMessage.MessageErrors.NONE && (request.Data == null || request.Data.Length < ((fc >= 3) ? bc : q)))
                error = ProtocolMessage.MessageErrors.BAD_FORMAT;
            if (error != ProtocolMessage.MessageErrors.NONE)
                return new byte[] { (byte)(fc | 0x80), ProtocolMessage.ExceptionCode(error) };
            byte[] pdu = new byte[2 + bc];
            pdu[0] = fc; pdu[1] = (byte)bc;
            if (fc >= 3)
                Array.Copy(SwapRegisters(request.Data, 0, bc), 0, pdu, 2, bc);
            else
                for (int i = 0; i < q; i++)
                    if (request.Data[i] != 0) pdu[2 + i / 8] |= (byte)(1 << (i % 8));
            return pdu;
        }

        /// <summary>Wraps a reply PDU in the frame of the request: RTU (node, CRC) or TCP (MBAP).</summary>
        internal static byte[] Frame(Protocols protocol, byte[] request, byte[] pdu)
        {
            if (protocol == Protocols.MODBUS_TCP)
            {
                byte[] t = new byte[7 + pdu.Length];
                Array.Copy(request, t, 7);
                t[4] = (byte)((pdu.Length + 1) >> 8); t[5] = (byte)(pdu.Length + 1);
                Array.Copy(pdu, 0, t, 7, pdu.Length);
                return t;
            }
            byte[] r = new byte[pdu.Length + 3];
            r[0] = request[0];
            Array.Copy(pdu, 0, r, 1, pdu.Length);
            eZ80Protocol.AppendCRC(r);
            return r;
        }

        static List<ProtocolMessage> Messages(int node, List<byte[]> pdus)
        {
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            foreach (byte[] pdu in pdus)
                messages.Add(new ModbusRTUProtocolMessage(node, pdu));
            return messages;
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int[] addresses, int[] lens, string protocolparameters)
        {
            int max = Protocol.GetProtocolParameter(Protocol.ProtocolParameters.READMAX, Protocols.MODBUS_RTU, node, protocolparameters) - 5;
            return Messages(node, ReadPDUs(addresses, lens, max));
        }

        public static List<ProtocolMessage> GetWriteMessage(int node, int address, byte[] data, string protocolparameters)
        {
            int max = Protocol.GetProtocolParameter(Protocol.ProtocolParameters.WRITEMAX, Protocols.MODBUS_RTU, node, protocolparameters) - 8;
            return Messages(node, WritePDUs(address, data, max));
        }

        public static List<ProtocolMessage> GetWriteBitMessage(int node, int address, int bit, bool bitstatus, string protocolparameters)
        {
            byte[] pdu = WriteBitPDU(address, bit, bitstatus);
            return Messages(node, pdu == null ? new List<byte[]>() : new List<byte[]> { pdu });
        }

        internal static ProtocolSlaveOperation MatchSlaveMessage(byte[] buffer, int len)
        {
            int pdulen = RequestLength(buffer, 1, len);
            if (pdulen == 0 || len < pdulen + 3)
                return null;
            byte[] frame = new byte[pdulen + 3];
            Array.Copy(buffer, frame, frame.Length);
            if (!eZ80Protocol.CheckCRC(frame, frame.Length))
                return null;
            return MatchSlavePDU(Protocols.MODBUS_RTU, frame, 1);
        }

        internal static ProtocolSlaveResponse CreateSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            ProtocolSlaveResponse response = new ProtocolSlaveResponse();
            response.ResponseBuffer = Frame(Protocols.MODBUS_RTU, request.RequestBuffer, SlaveReplyPDU(request, error, 1));
            response.Socket = request.Socket;
            return response;
        }
    }

    /// <summary>One Modbus RTU request and its reply.</summary>
    internal class ModbusRTUProtocolMessage : ProtocolMessage
    {
        public ModbusRTUProtocolMessage(int node, byte[] pdu)
        {
            SendBuffer = new byte[pdu.Length + 3];
            SendBuffer[0] = (byte)node;
            Array.Copy(pdu, 0, SendBuffer, 1, pdu.Length);
            eZ80Protocol.AppendCRC(SendBuffer);
        }

        internal override bool MessageReceiveComplete(byte[] receivedbuffer, int len)
        {
            int pdulen = ModbusRTUProtocol.ReplyLength(receivedbuffer, 1, len);
            return pdulen > 0 && len >= pdulen + 3;
        }

        public override void Parse()
        {
            Data = new byte[0];
            if (!eZ80Protocol.CheckCRC(ReceivedBuffer, ModbusRTUProtocol.ReplyLength(ReceivedBuffer, 1, ReceivedBuffer.Length) + 3))
                Error = MessageErrors.CRC_ERROR;
            else if (ReceivedBuffer[0] != SendBuffer[0])
                Error = MessageErrors.BAD_FORMAT;
            else
                Error = ModbusRTUProtocol.ParseReply(SendBuffer, 1, ReceivedBuffer, 1, out Data);
        }
    }
}
