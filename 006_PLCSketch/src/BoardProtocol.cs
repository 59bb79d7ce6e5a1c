/*
 * Reads and writes memory on expansion boards by relaying through a CPU, whose code is kept in
 * m_cpucode and passed to every App.Channel call. BoardProtocol supplies the public entry points,
 * which fail by default, plus helpers that switch the CPU into and out of proxy mode and reset the
 * CPU or a board. I2CBoardProtocol and RS485BoardProtocol build the frames for their bus. Each
 * transfer writes a request frame into CPU RAM, writes a length and command pair to a control
 * address, and polls a status byte with sleeps until it leaves its busy values or the retries run
 * out. Only then does it read and check the reply. Every path catches exceptions and returns false
 * instead.
 */
using System;
using System.Threading;

using LorleLor;
using LorleLor.Protocols;

namespace PLCSketch
{
    public class BoardProtocol
    {
        protected byte m_cpucode;

        /// <summary>
        /// The base versions of the four entry points do no I/O and report failure. ResetBoard
        /// calls ReadMemory and WriteMemory virtually, so it only works through a subclass.
        /// </summary>
        public virtual bool ReadMemory(byte code, int address, int bytes, ref byte[] buffer, bool addressable)
        {
            return false;
        }

        public virtual bool WriteMemory(byte code, int address, int bytes, byte[] buffer, bool addressable)
        {
            return false;
        }

        public virtual bool SetCPUAsProxy()
        {
            return false;
        }

        public virtual bool ResetCPUAsProxy()
        {
            return false;
        }

        /// <summary>
        /// Puts the CPU into proxy mode with a bit-memory call and a 500 ms pause, then a
        /// read-modify-write of the flag byte at 195580. The mask 0xC7 clears bits 3 to 5. Local
        /// mode then sets bits 4 and 5 (48), and remote mode sets bits 3 and 5 (40).
        /// </summary>
        protected bool SetCPUAsProxy(bool local)
        {
            byte[] buffer = null;

            try
            {
                App.Channel.SRBitMemory(m_cpucode, 721206, 0, false);
                Thread.Sleep(500);

                buffer = new byte[1];
                App.Channel.ReadMemory(m_cpucode, 195580, 1, ref buffer);
                buffer[0] = (byte)(buffer[0] & 0xC7);
                if (local)
                    buffer[0] |= 48;
                else
                    buffer[0] |= 40;
                App.Channel.WriteRam(m_cpucode, 195580, buffer);

                int i;
                // Bit 5 was just written as set, so the loop always runs. It rereads the byte up
                // to ten times, 200 ms apart, until bit 5 reads clear. If the k-th read shows it
                // clear, i ends as k, so true comes back only when one of the first eight reads
                // does.
                for (i = 0; (buffer[0] & 32) != 0 && i < 10; i++)
                {
                    App.Channel.ReadMemory(m_cpucode, 195580, 1, ref buffer);
                    Thread.Sleep(200);
                }

                if (i >= 9)
                    return false;
                else
                    return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Clears only the mode bit that SetCPUAsProxy set for this bus: bit 4 for local, bit 3 for
        /// remote. Bit 5 and the other bits stay as read. No status poll follows, so true only
        /// means the write did not throw.
        /// </summary>
        protected bool ResetCPUAsProxy(bool local)
        {
            byte[] buffer = null;

            try
            {
                buffer = new byte[1];
                App.Channel.ReadMemory(m_cpucode, 195580, 1, ref buffer);
                if (local)
                    buffer[0] = (byte)(buffer[0] & 0xEF);
                else
                    buffer[0] = (byte)(buffer[0] & 0xF7);
                App.Channel.WriteRam(m_cpucode, 195580, buffer);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Resets the CPU with a handshake on the diagnostic area. Three zero bytes are written at
        /// the address taken from a new PLC instance, and a bit-memory call follows whose own
        /// failure is ignored. After 800 ms the first diagnostic byte must read back as 1. Only
        /// then are the three bytes zeroed again and true returned.
        /// </summary>
        public virtual bool ResetCPU()
        {
            byte[] val = new byte[3];

            try
            {
                PLC pLC = new PLC();
                val = new byte[3];
                App.Channel.WriteRam(m_cpucode, pLC.BKDIAGNOSTICSTART_ADDRESS, val);
                try
                {
                    App.Channel.SRBitMemory(m_cpucode, 195580, 1, true);
                }
                catch { }
                Thread.Sleep(800);
                if (App.Channel.ReadMemory(m_cpucode, pLC.BKDIAGNOSTICSTART_ADDRESS, 1, ref val))
                {
                    App.Channel.ReadMemory(m_cpucode, pLC.BKDIAGNOSTICSTART_ADDRESS, 1, ref val);
                    if (val[0] == 1)
                    {
                        val = new byte[3];
                        val[0] = 0;
                        val[1] = 0;
                        val[2] = 0;
                        App.Channel.WriteRam(m_cpucode, pLC.BKDIAGNOSTICSTART_ADDRESS, val);
                        return true;
                    }
                    else
                        return false;
                }
                else
                    return false;
            }
            catch
            {
                return false;
            }
        }

        internal virtual bool PingBoard(byte p)
        {
            return true;
        }

        /// <summary>
        /// Checks that the board restarted. It compares the first byte at 9728 before and after
        /// writing 0x25 to 9472, with one second between. The byte must have advanced by exactly
        /// one, so a start of 7 needs 8.
        /// </summary>
        internal virtual bool ResetBoard(byte code)
        {
            byte[] buffer = new byte[4];

            if (ReadMemory(code, 9728, 4, ref buffer, true))
            {
                byte start_result = buffer[0];
                WriteMemory(code, 9472, 1, new byte[] { 0x25 }, true);
                Thread.Sleep(1000);
                ReadMemory(code, 9728, 4, ref buffer, true);
                byte end_result = buffer[0];
                // start_result + 1 is computed as an int, so a start of 255 would need 256 and
                // could never match. The wrap from 255 to 0 is therefore tested on its own.
                if (start_result != 255)
                {
                    if (end_result == start_result + 1)
                        return true;
                }
                else
                {
                    if (end_result == 0)
                        return true;
                }
            }
            return false;
        }
    }

    /// <summary>
    /// Uses local proxy mode. Frames go to 189184, the control pair to 190857, status is read at
    /// 190858, and read data comes back from 189185.
    /// </summary>
    class I2CBoardProtocol : BoardProtocol
    {
        private bool m_Addressable;

        public I2CBoardProtocol(byte cpucode)
        {
            m_cpucode = cpucode;
        }

        public override bool SetCPUAsProxy()
        {
            return SetCPUAsProxy(true);
        }

        public override bool ResetCPUAsProxy()
        {
            return ResetCPUAsProxy(true);
        }

        /// <summary>
        /// When addressable, only address &gt;&gt; 8 is sent, through SetAddress, so the low byte
        /// of address plays no part. The request itself is one byte: code &lt;&lt; 1 with bit 0
        /// set, so code 0x20 gives 0x41.
        /// </summary>
        public override bool ReadMemory(byte code, int address, int bytes, ref byte[] buffer, bool addressable)
        {
            try
            {
                if (addressable && !SetAddress(code, (address >> 8)))
                    return false;

                byte[] exchange = null;
                byte[] test = null;

                // START-WRITE BIT
                exchange = new byte[1];
                exchange[0] = (byte)((code << 1) | 0x01);
                App.Channel.WriteRam(m_cpucode, 189184, exchange);

                // BYTE E BYTE DI WORK
                test = new byte[2];
                // The control pair is bytes + 1, the same length that is read back below, and
                // command 0x01.
                test[0] = (byte)(bytes + 1);
                test[1] = 0x01;
                App.Channel.WriteRam(m_cpucode, 190857, test);

                // Seeding the status with 3 forces at least one poll. Statuses 3 and 1 keep
                // polling, up to 30 reads 100 ms apart, and only 0 counts as done.
                test[0] = 3;
                for (int i = 0; (test[0] == 3 || test[0] == 1) && i < 30; i++)
                {
                    App.Channel.ReadMemory(m_cpucode, 190858, 1, ref test);
                    Thread.Sleep(100);
                }
                if (test[0] == 0)
                {
                    test = new byte[bytes + 1];
                    App.Channel.ReadMemory(m_cpucode, 189185, bytes + 1, ref test);

                    // The reply ends with a checksum equal to 0xAA plus every data byte, kept to 8
                    // bits. Data 0x10, 0x20 gives 0xDA. A mismatch returns false and leaves buffer
                    // unchanged.
                    int checksum = 0xAA;
                    for (int i = 0; i < bytes; i++)
                        checksum += test[i];

                    if (test[test.Length - 1] == (byte)checksum)
                    {
                        buffer = new byte[bytes];
                        for (int i = 0; i < bytes; i++)
                            buffer[i] = test[i];
                        return true;
                    }
                    else return false;
                }
                else return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Selects a page with a three-byte frame. The frame holds code &lt;&lt; 1 with bit 0
        /// clear, then the low seven bits of the page with bit 7 set, then 0xAA plus that byte.
        /// Page 3 sends 0x83 with checksum 0x2D, because 0xAA + 0x83 = 0x12D. The control length 3
        /// is the frame length, and the poll matches ReadMemory's.
        /// </summary>
        private bool SetAddress(byte code, int address)
        {
            try
            {
                byte[] exchange = null;
                byte[] test = null;

                exchange = new byte[3];
                exchange[0] = (byte)((code << 1) | 0x00);
                exchange[1] = (byte)((address & 0x7F) | 0x80);
                exchange[2] = (byte)(0xAA + exchange[1]);
                App.Channel.WriteRam(m_cpucode, 189184, exchange);

                test = new byte[2];
                test[0] = 3;
                test[1] = 0x01;
                App.Channel.WriteRam(m_cpucode, 190857, test);

                test[0] = 3;
                for (int i = 0; (test[0] == 3 || test[0] == 1) && i < 30; i++)
                {
                    App.Channel.ReadMemory(m_cpucode, 190858, 1, ref test);
                    Thread.Sleep(100);
                }

                if (test[0] == 0)
                    return true;
                else
                    return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// The frame is header, optional page byte, data and checksum. Its length, bytes + 3 when
        /// addressable and bytes + 2 otherwise, is the count written to the control pair. buffer
        /// must hold at least bytes elements, or the copy throws and false is returned.
        /// </summary>
        public override bool WriteMemory(byte code, int address, int bytes, byte[] buffer, bool addressable)
        {
            try
            {
                byte[] exchange = null;
                byte[] test = null;
                int checksum;

                if (addressable)
                {
                    exchange = new byte[3 + bytes];
                    exchange[0] = (byte)((byte)(code << 1) | 0x00);
                    // Here the page byte keeps bit 7 clear, and the checksum starts at 0xAA plus
                    // this byte. Writing 0x25 to 9472 (page 0x25), as ResetBoard does, sends 0x25,
                    // 0x25 and checksum 0xF4.
                    exchange[1] = (byte)((address >> 8) & 0x7F);
                    checksum = (byte)(0xAA + exchange[1]);
                    int j = 0;
                    for (int i = 2; i < exchange.Length - 1; i++)
                    {
                        exchange[i] = buffer[j];
                        checksum += exchange[i];
                        j++;
                    }
                    exchange[exchange.Length - 1] = (byte)checksum;
                }
                else
                {
                    exchange = new byte[2 + bytes];
                    exchange[0] = (byte)((byte)(code << 1) | 0x00);
                    checksum = 0xAA;
                    int j = 0;
                    for (int i = 1; i < exchange.Length - 1; i++)
                    {
                        exchange[i] = buffer[j];
                        checksum += exchange[i];
                        j++;
                    }
                    exchange[exchange.Length - 1] = (byte)checksum;
                }

                App.Channel.WriteRam(m_cpucode, 189184, exchange);

                test = new byte[2];
                if (addressable)
                    test[0] = (byte)(bytes + 3);
                else
                    test[0] = (byte)(bytes + 2);
                test[1] = 0x01;
                App.Channel.WriteRam(m_cpucode, 190857, test);

                test[0] = 3;
                for (int i = 0; (test[0] == 3 || test[0] == 1) && i < 30; i++)
                {
                    App.Channel.ReadMemory(m_cpucode, 190858, 1, ref test);
                    Thread.Sleep(100);
                }
                if (test[0] == 0)
                    return true;
                else
                    return false;
            }
            catch
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Uses remote proxy mode and frames ending in Modbus.CRC16, low byte first. Requests go to
    /// 190208, the control pair to 190827, status is read at 190828, and replies come back from
    /// 189952.
    /// </summary>
    class RS485BoardProtocol : BoardProtocol
    {
        public RS485BoardProtocol(byte cpucode)
        {
            m_cpucode = cpucode;
        }

        public override bool SetCPUAsProxy()
        {
            return SetCPUAsProxy(false);
        }

        public override bool ResetCPUAsProxy()
        {
            return ResetCPUAsProxy(false);
        }

        /// <summary>
        /// Sends an 8-byte request: code, function byte, the low two address bytes, 255, the byte
        /// count and the CRC of the first six bytes. Addresses above 16384 use 0x70 and the rest
        /// use 0x65. The uint cast makes a negative address count as above.
        /// </summary>
        public override bool ReadMemory(byte code, int address, int bytes, ref byte[] buffer, bool addressable)
        {
            try
            {
                byte[] exchange = null;
                byte[] test = null;

                test = System.BitConverter.GetBytes(address);

                exchange = new byte[8];
                exchange[0] = code;
                if ((uint)address > 16384)
                {
                    exchange[1] = 0x70;//112
                    exchange[4] = 255;
                }
                else
                {
                    exchange[1] = 0x65;//101
                    exchange[4] = 255;
                }
                // BitConverter uses host byte order, so on a little-endian machine the low address
                // byte goes first. Address bits above 16 are dropped.
                exchange[2] = test[0];
                exchange[3] = test[1];
                exchange[5] = (byte)bytes;
                test = System.BitConverter.GetBytes(Modbus.CRC16(exchange, 6));
                exchange[6] = test[0];
                exchange[7] = test[1];
                App.Channel.WriteRam(m_cpucode, 190208, exchange);

                test = new byte[2];
                // The control pair is length 8 and command 0x01. After a 200 ms head start,
                // statuses 3 and 1 keep polling, up to 30 reads 250 ms apart. A further 250 ms
                // passes before the reply is read.
                test[0] = 8;
                test[1] = 0x01;
                App.Channel.WriteRam(m_cpucode, 190827, test);
                Thread.Sleep(200);
                int i = 0;

                test[0] = 3;
                for (; (test[0] == 3 || test[0] == 1) && i < 30; i++)
                {
                    App.Channel.ReadMemory(m_cpucode, 190828, 1, ref test);
                    Thread.Sleep(250);
                }
                Thread.Sleep(250);

                if (test[0] == 0)
                {
                    // A good reply is 5 + bytes long. It must echo the code, keep bit 7 of byte 1
                    // clear, and carry a matching CRC over all but its last two bytes. Data is
                    // copied from offset 3, so reading 4 bytes takes a 9-byte reply.
                    byte[] response = new byte[5 + bytes];
                    App.Channel.ReadMemory(m_cpucode, 189952, 5 + bytes, ref response);
                    if (response[0] == code)
                    {
                        if ((response[1] & 0x80) == 0x80)
                            return false;
                        else
                        {
                            test = System.BitConverter.GetBytes(Modbus.CRC16(response, response.Length - 2));

                            if ((test[0] != response[response.Length - 2]) || (test[1] != response[response.Length - 1]))
                                return false;
                            else
                            {
                                buffer = new byte[bytes];
                                for (int j = 0; j < bytes; j++)
                                {
                                    buffer[j] = response[3 + j];
                                }
                                return true;
                            }
                        }
                    }
                    else
                        return false;
                }
                else return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// The frame is 8 + bytes long, with data from offset 6 and the CRC over the first 6 +
        /// bytes. The function byte is 0x72 for addresses of 16384 or more and 0x67 below.
        /// </summary>
        public override bool WriteMemory(byte code, int address, int bytes, byte[] buffer, bool addressable)
        {
            try
            {
                byte[] exchange = null;
                byte[] test = null;

                test = System.BitConverter.GetBytes(address);

                exchange = new byte[8 + bytes];
                exchange[0] = code;
                if ((uint)address >= 16384)
                {
                    exchange[1] = 0x72;//114
                    exchange[4] = 255;
                }
                else
                {
                    exchange[1] = 0x67;//103
                    exchange[4] = 255;
                }
                exchange[2] = test[0];
                exchange[3] = test[1];
                exchange[5] = (byte)bytes;
                for (int i = 0; i < bytes; i++)
                    exchange[i + 6] = buffer[i];
                test = System.BitConverter.GetBytes(Modbus.CRC16(exchange, 6 + bytes));
                exchange[exchange.Length - 2] = test[0];
                exchange[exchange.Length - 1] = test[1];
                App.Channel.WriteRam(m_cpucode, 190208, exchange);

                test = new byte[2];
                // Writes use command 0x09 with the frame length. Statuses 9 and 11 mean busy,
                // polled up to 30 times 100 ms apart, and 8, not 0, means the reply is ready.
                test[0] = (byte)(8 + bytes);
                test[1] = 0x09;
                App.Channel.WriteRam(m_cpucode, 190827, test);
                Thread.Sleep(200);

                int i1 = 0;
                test[0] = 0x09;
                for (i1 = 0; (test[0] == 0x09 || test[0] == 11) && i1 < 30; i1++)
                {
                    App.Channel.ReadMemory(m_cpucode, 190828, 1, ref test);
                    Thread.Sleep(100);
                }
                if (test[0] == 8)
                {
                    // The write reply is a fixed 5 bytes and is checked like a read reply: code
                    // echo, bit 7 and CRC. It has no data to copy.
                    byte[] response = new byte[5];
                    App.Channel.ReadMemory(m_cpucode, 189952, 5, ref response);
                    if (response[0] == code)
                    {
                        if ((response[1] & 0x80) == 0x80)
                            return false;
                        else
                        {
                            test = System.BitConverter.GetBytes(Modbus.CRC16(response, response.Length - 2));

                            if ((test[0] != response[response.Length - 2]) || (test[1] != response[response.Length - 1]))
                                return false;
                            else
                            {
                                return true;
                            }
                        }
                    }
                    else
                        return false;
                }
                else return false;
            }
            catch
            {
                return false;
            }
        }
    }
}
