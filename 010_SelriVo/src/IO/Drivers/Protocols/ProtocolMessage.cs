using System;
using System.Net.Sockets;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// One request frame of a protocol and the parsing of its reply: the builders fill SendBuffer,
    /// the engine fills ReceivedBuffer, and Parse sets Data (the payload, registers low byte first)
    /// and Error.
    /// </summary>
    public abstract class ProtocolMessage
    {
        public enum MessageErrors
        {
            NONE,
            CRC_ERROR,
            ILLEGAL_FUNCTION,
            ILLEGAL_DATA_ADDRESS,
            ILLEGAL_DATA_VALUE,
            DEVICE_BUSY,
            BAD_FORMAT,
            ILLEGAL_EEPROM_DATA_ADDRESS,
            NoErrors = NONE,
            InvalidAddress = ILLEGAL_DATA_ADDRESS,
            InvalidRequest = ILLEGAL_FUNCTION
        }

        public byte[] SendBuffer;
        public byte[] ReceivedBuffer;
        public byte[] Data = new byte[0];
        public MessageErrors Error = MessageErrors.NONE;

        public abstract void Parse();

        /// <summary>True when len bytes make a whole reply (or an error reply).</summary>
        internal abstract bool MessageReceiveComplete(byte[] receivedbuffer, int len);

        /// <summary>False when the bytes belong to another request (shared channels).</summary>
        internal virtual bool MessageIsMine(byte[] receivedbuffer, int len)
        {
            return true;
        }

        /// <summary>Maps a Modbus-style exception code to the message error.</summary>
        internal static MessageErrors ExceptionError(byte code)
        {
            switch (code)
            {
                case 1: return MessageErrors.ILLEGAL_FUNCTION;
                case 2: return MessageErrors.ILLEGAL_DATA_ADDRESS;
                case 3: return MessageErrors.ILLEGAL_DATA_VALUE;
                case 5:
                case 6: return MessageErrors.DEVICE_BUSY;
                case 7: return MessageErrors.ILLEGAL_EEPROM_DATA_ADDRESS;
            }
            return MessageErrors.BAD_FORMAT;
        }

        /// <summary>Inverse of ExceptionError, for slave replies.</summary>
        internal static byte ExceptionCode(MessageErrors error)
        {
            switch (error)
            {
                case MessageErrors.ILLEGAL_FUNCTION: return 1;
                case MessageErrors.ILLEGAL_DATA_ADDRESS: return 2;
                case MessageErrors.ILLEGAL_DATA_VALUE: return 3;
                case MessageErrors.DEVICE_BUSY: return 6;
                case MessageErrors.ILLEGAL_EEPROM_DATA_ADDRESS: return 7;
            }
            return 4;
        }
    }

    /// <summary>A frame the slave engine has matched from a master: a request or a ready reply.</summary>
    public abstract class ProtocolSlaveOperation
    {
        public Socket Socket;
    }

    /// <summary>A master's read request, answered through IOSlaveEngine.RequestCompleted.</summary>
    public class ProtocolSlaveRequest : ProtocolSlaveOperation
    {
        public Protocols Protocol;
        public uint Node;
        public uint Address;
        public uint Len;
        public byte[] Data;
        public int StateID;
        public bool Garbaged;
        /// <summary>The master's frame, for the reply's header.</summary>
        internal byte[] RequestBuffer;
    }

    /// <summary>A reply ready to be sent back to the master.</summary>
    public class ProtocolSlaveResponse : ProtocolSlaveOperation
    {
        public byte[] ResponseBuffer;
    }
}
