/*
 * Builds a Modbus TCP write-single-coil request (function 0x05) and checks its reply. The
 * constructor fills the whole 12-byte SendBuffer at once. MessageReceiveComplete tells from the
 * received length whether a normal 12-byte echo or a 9-byte exception reply has arrived. Parse
 * then checks the reply's ID, node and function code in that order, stopping at the first failure.
 */
using System;
using System.Text;

namespace SelriVo.IO.Drivers.Protocols
{
    internal class ModbusTCPProtocolWriteCoilMessage : ModbusTCPProtocolMessage
    {

        public ModbusTCPProtocolWriteCoilMessage(int node, int address, bool coilstatus)
        {
            Error = MessageErrors.NONE;
            m_node = (byte)node;
            // On a little-endian machine addr[0] is the low byte, so address 0x0102 is sent as
            // 0x01 then 0x02, and bits above the low 16 are dropped.
            byte[] addr = BitConverter.GetBytes(address);

            // The frame is 12 bytes. FillMBAP fills bytes 0-5, then come the unit byte, the
            // function code, the 2-byte address (high byte first) and the 2-byte coil value.
            SendBuffer = new byte[12];
            ModbusTCPProtocol.FillMBAP(ref SendBuffer);
            SendBuffer[6] = (byte)node;
            SendBuffer[7] = 0x05; //function code
            SendBuffer[8] = addr[1];
            SendBuffer[9] = addr[0];
            if (coilstatus == true)
            {
                SendBuffer[10] = 0xFF;
                SendBuffer[11] = 0x00;
            }
            else
            {
                SendBuffer[10] = 0x00;
                SendBuffer[11] = 0x00;
            }
        }

        override public void Parse()
        {
            if (CheckID(ReceivedBuffer, out Error))
            {
                if (CheckNode(m_node, ReceivedBuffer, out Error))
                {
                    CheckFunctionCode(ReceivedBuffer, out Error);
                }
            }
        }


        internal override bool MessageReceiveComplete(byte[] receivedbuffer, int len)
        {
            int completeframe = 12;
            int errorframe = 0x09;
            // A 9-byte frame counts only when byte 7 has its 0x80 flag set. Any other length, or 9
            // bytes without the flag, returns false.
            if (len == errorframe)
            {
                if ((receivedbuffer[7] & 0x80) == 0x80)//errore
                {
                    return true;
                }
            }
            else if (len == completeframe)
            {
                return true;
            }
            return false;
        }




    }
}
