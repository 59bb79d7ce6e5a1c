using System;

namespace SelriVo.IO.Drivers.Protocols
{
    /// <summary>
    /// Base of the Modbus TCP messages: the MBAP header (bytes 0-5, transaction ID low byte first
    /// as Protocol.UpdateAction writes it), the unit byte (6) and the function code (7).
    /// </summary>
    internal abstract class ModbusTCPProtocolMessage : ProtocolMessage
    {
        protected byte m_node;

        /// <summary>The reply must carry the transaction ID of the request.</summary>
        protected bool CheckID(byte[] buffer, out MessageErrors error)
        {
            error = MessageErrors.NONE;
            if (buffer == null || buffer.Length < 8 || buffer[0] != SendBuffer[0] || buffer[1] != SendBuffer[1])
                error = MessageErrors.BAD_FORMAT;
            return error == MessageErrors.NONE;
        }

        protected bool CheckNode(byte node, byte[] buffer, out MessageErrors error)
        {
            error = (buffer[6] == node) ? MessageErrors.NONE : MessageErrors.BAD_FORMAT;
            return error == MessageErrors.NONE;
        }

        /// <summary>
        /// The reply's function code must echo the request's; with the 0x80 bit set, byte 8 is the
        /// exception code.
        /// </summary>
        protected bool CheckFunctionCode(byte[] buffer, out MessageErrors error)
        {
            error = MessageErrors.NONE;
            if (buffer[7] == (SendBuffer[7] | 0x80) && buffer.Length > 8)
                error = ExceptionError(buffer[8]);
            else if (buffer[7] != SendBuffer[7])
                error = MessageErrors.BAD_FORMAT;
            return error == MessageErrors.NONE;
        }

        internal override bool MessageIsMine(byte[] receivedbuffer, int len)
        {
            return len < 2 || (receivedbuffer[0] == SendBuffer[0] && receivedbuffer[1] == SendBuffer[1]);
        }
    }
}
