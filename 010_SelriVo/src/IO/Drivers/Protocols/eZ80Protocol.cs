using System;
using System.Collections.Generic;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// The boards' own frame, shared by eZ80, SelriVo serial, SelriVo over IP and Modulo: Modbus
    /// framing with the user function codes 100-110 (the reply frame IOChannel.CreateProtocolResponse
    /// builds is one of them).
    ///   serial request: node, function, arguments, CRC16 (low byte first)
    ///   serial reply:   node, function, n, n data bytes, CRC16; error: node, function|0x80, code, CRC16
    ///   over IP: the same without CRC, after a 6-byte header (ID low byte first, 0, 0, length high
    ///   byte first of what follows).
    /// Arguments: addresses high byte first, 3 bytes for RAM, 4 for constant memory and flash;
    /// registers as register, offset; then the length and, for writes, the data.
    /// </summary>
    internal static class eZ80Protocol
    {
        internal const byte READMULTI = 0x64, READ = 0x65, WRITE = 0x66, WRITEBIT = 0x67,
            READCONST = 0x68, WRITECONST = 0x69, ERASECONST = 0x6A, READREGISTER = 0x6B, WRITEREGISTER = 0x6C,
            READFLASH = 0x6D, WRITEFLASH = 0x6E;

        /// <summary>Modbus CRC16 (polynomial 0xA001, start 0xFFFF) of the first len bytes.</summary>
        internal static UInt16 CRC16(byte[] buffer, int len)
        {
            UInt16 crc = 0xFFFF;
            for (int i = 0; i < len; i++)
            {
                crc ^= buffer[i];
                for (int b = 0; b < 8; b++)
                    crc = (UInt16)(((crc & 1) != 0) ? ((crc >> 1) ^ 0xA001) : (crc >> 1));
            }
            return crc;
        }

        /// <summary>Writes the CRC of all but the last two bytes into the last two, low byte first.</summary>
        internal static void AppendCRC(byte[] frame)
        {
            UInt16 crc = CRC16(frame, frame.Length - 2);
            frame[frame.Length - 2] = (byte)(crc & 0xFF);
            frame[frame.Length - 1] = (byte)(crc >> 8);
        }

        /// <summary>True when the first len bytes end with the CRC of the bytes before it.</summary>
        internal static bool CheckCRC(byte[] frame, int len)
        {
            if (len < 4 || len > frame.Length) return false;
            UInt16 crc = CRC16(frame, len - 2);
            return frame[len - 2] == (byte)(crc & 0xFF) && frame[len - 1] == (byte)(crc >> 8);
        }

        /// <summary>Address bytes, high byte first.</summary>
        internal static byte[] Address(int address, int size)
        {
            byte[] a = new byte[size];
            for (int i = 0; i < size; i++)
                a[i] = (byte)(address >> (8 * (size - 1 - i)));
            return a;
        }

        static byte[] Args(byte[] address, params byte[] rest)
        {
            byte[] a = new byte[address.Length + rest.Length];
            Array.Copy(address, a, address.Length);
            Array.Copy(rest, 0, a, address.Length, rest.Length);
            return a;
        }

        internal static int Max(Protocol.ProtocolParameters parameter, Protocols protocol, int node, string protocolparameters, int overhead)
        {
            return Protocol.GetProtocolParameter(parameter, protocol, node, protocolparameters) - overhead;
        }

        /// <summary>Reads of len bytes from address (3 or 4 address bytes), chunk bytes at most each.</summary>
        internal static List<ProtocolMessage> Read(int node, byte function, int address, int addrsize, int len, int chunk, bool overip)
        {
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            for (int done = 0; done < len && chunk > 0; done += chunk)
            {
                int n = Math.Min(chunk, len - done);
                messages.Add(new eZ80ProtocolMessage(node, function, Args(Address(address + done, addrsize), (byte)n), n, overip));
            }
            return messages;
        }

        /// <summary>Writes of data at address, chunk bytes at most each.</summary>
        internal static List<ProtocolMessage> Write(int node, byte function, byte[] address, int addressstep, byte[] data, int chunk, bool overip)
        {
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            for (int done = 0; data != null && done < data.Length && chunk > 0; done += chunk)
            {
                int n = Math.Min(chunk, data.Length - done);
                byte[] part = new byte[n + 1];
                part[0] = (byte)n;
                Array.Copy(data, done, part, 1, n);
                messages.Add(new eZ80ProtocolMessage(node, function, Args(AddressPlus(address, done * addressstep), part), 0, overip));
            }
            return messages;
        }

        static byte[] AddressPlus(byte[] address, int plus)
        {
            int a = 0;
            foreach (byte b in address) a = (a << 8) | b;
            return Address(a + plus, address.Length);
        }

        /// <summary>
        /// One frame reads several ranges (count, then address and length of each); ranges are
        /// packed while the reply stays within chunk bytes, and longer ranges are split.
        /// </summary>
        internal static List<ProtocolMessage> ReadMulti(int node, int[] addresses, int[] lens, int chunk, bool overip)
        {
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            List<byte> args = new List<byte>();
            int total = 0, count = 0;
            for (int i = 0; i < addresses.Length && chunk > 0; i++)
            {
                for (int done = 0; done < lens[i]; )
                {
                    if (total == chunk || count == 60)
                    {
                        messages.Add(MultiMessage(node, args, count, total, overip));
                        args.Clear(); total = 0; count = 0;
                    }
                    int n = Math.Min(chunk - total, lens[i] - done);
                    args.AddRange(Address(addresses[i] + done, 3));
                    args.Add((byte)n);
                    total += n; count++; done += n;
                }
            }
            if (count > 0)
                messages.Add(MultiMessage(node, args, count, total, overip));
            return messages;
        }

        static ProtocolMessage MultiMessage(int node, List<byte> args, int count, int total, bool overip)
        {
            args.Insert(0, (byte)count);
            return new eZ80ProtocolMessage(node, READMULTI, args.ToArray(), total, overip);
        }

        internal static List<ProtocolMessage> One(int node, byte function, byte[] args, bool overip)
        {
            return new List<ProtocolMessage> { new eZ80ProtocolMessage(node, function, args, 0, overip) };
        }

        public static List<ProtocolMessage> GetReadMessage(int node, int address, int len, string protocolparameters)
        {
            return Read(node, READ, address, 3, len, Max(Protocol.ProtocolParameters.READMAX, Protocols.EZ80_MODBUS, node, protocolparameters, 5), false);
        }

        /// <summary>Several ranges as one single read each.</summary>
        public static List<ProtocolMessage> GetReadMessage(int node, int[] addresses, int[] lens, string protocolparameters)
        {
            List<ProtocolMessage> messages = new List<ProtocolMessage>();
            for (int i = 0; i < addresses.Length; i++)
                messages.AddRange(GetReadMessage(node, addresses[i], lens[i], protocolparameters));
            return messages;
        }

        public static List<ProtocolMessage> GetReadMultiMessage(int node, int[] addresses, int[] lens, string protocolparameters)
        {
            return ReadMulti(node, addresses, lens, Max(Protocol.ProtocolParameters.READMAX, Protocols.EZ80_MODBUS_PLUS, node, protocolparameters, 5), false);
        }

        public static List<ProtocolMessage> GetWriteMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return Write(node, WRITE, Address(address, 3), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, Protocols.EZ80_MODBUS, node, protocolparameters, 5), false);
        }

        public static List<ProtocolMessage> GetWriteConstantMemoryMessage(int node, int address, byte[] data, string protocolparameters)
        {
            return Write(node, WRITECONST, Address(address, 4), 1, data, Max(Protocol.ProtocolParameters.WRITEMAX, Protocols.EZ80_MODBUS, node, protocolparameters, 5), false);
        }

        /// <summary>Erases len pages of constant memory from page address.</summary>
        public static List<ProtocolMessage> GetEraseConstantMemoryMessage(int node, int address, int len, string protocolparameters)
        {
            return One(node, ERASECONST, Args(Address(address, 4), (byte)len), false);
        }

        public static List<ProtocolMessage> GetWriteBitMessage(int node, int address, int bit, bool bitstatus, string protocolparameters)
        {
            return One(node, WRITEBIT, Args(Address(address, 3), (byte)bit, (byte)(bitstatus ? 1 : 0)), false);
        }

        /// <summary>Length of the arguments of a request whose function is at buffer[offset], or -1 while unknown.</summary>
        internal static int RequestArgsLength(byte[] buffer, int offset, int len)
        {
            if (len <= offset) return -1;
            switch (buffer[offset])
            {
                case READMULTI: return (len > offset + 1) ? 1 + 4 * buffer[offset + 1] : -1;
                case READ: return 4;
                case WRITEBIT: case READCONST: case ERASECONST: case READFLASH: return 5;
                case READREGISTER: return 3;
                case WRITE: return (len > offset + 4) ? 4 + buffer[offset + 4] : -1;
                case WRITECONST: case WRITEFLASH: return (len > offset + 5) ? 5 + buffer[offset + 5] : -1;
                case WRITEREGISTER: return (len > offset + 3) ? 3 + buffer[offset + 3] : -1;
            }
            return 0;
        }

        /// <summary>
        /// Slave side: a RAM read becomes a ProtocolSlaveRequest; any other function is answered at
        /// once with the illegal-function error. Null until the frame is whole and its CRC right.
        /// </summary>
        internal static ProtocolSlaveOperation MatchSlaveMessage(Protocols protocol, byte[] buffer, int len, bool overip)
        {
            int h = overip ? 6 : 0, t = overip ? 0 : 2;
            int args = RequestArgsLength(buffer, h + 1, len);
            if (args < 0 || len < h + 2 + args + t)
                return null;
            byte[] frame = new byte[h + 2 + args + t];
            Array.Copy(buffer, frame, frame.Length);
            if (!overip && !CheckCRC(frame, frame.Length))
                return null;
            if (frame[h + 1] == READ)
            {
                ProtocolSlaveRequest request = new ProtocolSlaveRequest();
                request.Protocol = protocol;
                request.Node = frame[h];
                request.Address = (uint)((frame[h + 2] << 16) | (frame[h + 3] << 8) | frame[h + 4]);
                request.Len = frame[h + 5];
                request.RequestBuffer = frame;
                return request;
            }
            ProtocolSlaveResponse response = new ProtocolSlaveResponse();
            response.ResponseBuffer = Reply(frame, overip, (byte)(frame[h + 1] | 0x80), new byte[0], 1);
            return response;
        }

        internal static ProtocolSlaveResponse CreateSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error, bool overip)
        {
            int h = overip ? 6 : 0;
            if (error == ProtocolMessage.MessageErrors.NONE && (request.Data == null || request.Data.Length < request.Len))
                error = ProtocolMessage.MessageErrors.BAD_FORMAT;
            ProtocolSlaveResponse response = new ProtocolSlaveResponse();
            response.Socket = request.Socket;
            if (error == ProtocolMessage.MessageErrors.NONE)
                response.ResponseBuffer = Reply(request.RequestBuffer, overip, READ, request.Data, (byte)request.Len);
            else
                response.ResponseBuffer = Reply(request.RequestBuffer, overip, (byte)(READ | 0x80), new byte[0], ProtocolMessage.ExceptionCode(error));
            return response;
        }

        internal static ProtocolSlaveOperation MatchSlaveMessage(byte[] buffer, int len)
        {
            return MatchSlaveMessage(Protocols.EZ80_MODBUS, buffer, len, false);
        }

        internal static ProtocolSlaveResponse CreateSlaveResponse(ProtocolSlaveRequest request, ProtocolMessage.MessageErrors error)
        {
            return CreateSlaveResponse(request, error, false);
        }

        /// <summary>A reply frame to request: node, function, n (or the error code), n data bytes.</summary>
        static byte[] Reply(byte[] request, bool overip, byte function, byte[] data, byte n)
        {
            int h = overip ? 6 : 0, t = overip ? 0 : 2;
            int count = (function & 0x80) != 0 ? 0 : n;
            byte[] r = new byte[h + 3 + count + t];
            Array.Copy(request, r, h + 1);
            r[h + 1] = function;
            r[h + 2] = n;
            Array.Copy(data, 0, r, h + 3, count);
            if (overip)
                SelriVoOverIPProtocol.FillHeader(r);
            else
                AppendCRC(r);
            return r;
        }
    }

    /// <summary>One request of the boards' frame (see eZ80Protocol) and its reply.</summary>
    internal class eZ80ProtocolMessage : ProtocolMessage
    {
        private readonly bool m_overip;
        private readonly int m_expected;

        internal eZ80ProtocolMessage(int node, byte function, byte[] args, int expected, bool overip)
        {
            m_overip = overip;
            m_expected = expected;
            SendBuffer = new byte[Header + 2 + args.Length + Trailer];
            SendBuffer[Header] = (byte)node;
            SendBuffer[Header + 1] = function;
            Array.Copy(args, 0, SendBuffer, Header + 2, args.Length);
            if (overip)
                SelriVoOverIPProtocol.FillHeader(SendBuffer);
            else
                eZ80Protocol.AppendCRC(SendBuffer);
        }

        int Header { get { return m_overip ? 6 : 0; } }
        int Trailer { get { return m_overip ? 0 : 2; } }

        int FrameLength(byte[] buffer)
        {
            return Header + 3 + (((buffer[Header + 1] & 0x80) != 0) ? 0 : buffer[Header + 2]) + Trailer;
        }

        internal override bool MessageReceiveComplete(byte[] receivedbuffer, int len)
        {
            return len >= Header + 3 && len >= FrameLength(receivedbuffer);
        }

        internal override bool MessageIsMine(byte[] receivedbuffer, int len)
        {
            return !m_overip || len < 2 || (receivedbuffer[0] == SendBuffer[0] && receivedbuffer[1] == SendBuffer[1]);
        }

        public override void Parse()
        {
            Data = new byte[0];
            byte[] r = ReceivedBuffer;
            int h = Header;
            if (r == null || r.Length < h + 3 || r.Length < FrameLength(r))
                Error = MessageErrors.BAD_FORMAT;
            else if (!m_overip && !eZ80Protocol.CheckCRC(r, FrameLength(r)))
                Error = MessageErrors.CRC_ERROR;
            else if ((m_overip && (r[0] != SendBuffer[0] || r[1] != SendBuffer[1])) || r[h] != SendBuffer[h])
                Error = MessageErrors.BAD_FORMAT;
            else if (r[h + 1] == (SendBuffer[h + 1] | 0x80))
                Error = ExceptionError(r[h + 2]);
            else if (r[h + 1] != SendBuffer[h + 1] || r[h + 2] != m_expected)
                Error = MessageErrors.BAD_FORMAT;
            else
            {
                Error = MessageErrors.NONE;
                Data = new byte[m_expected];
                Array.Copy(r, h + 3, Data, 0, m_expected);
            }
        }
    }

    /// <summary>A single RAM read of the eZ80 frame (also the plants' ID request).</summary>
    internal class eZ80ProtocolReadMemoryMessage : eZ80ProtocolMessage
    {
        public eZ80ProtocolReadMemoryMessage(int node, int address, int len)
            : base(node, eZ80Protocol.READ, new byte[] { (byte)(address >> 16), (byte)(address >> 8), (byte)address, (byte)len }, len, false)
        {
        }
    }
}
