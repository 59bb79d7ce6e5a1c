/*
 * Shared base of the board classes here: it keeps a serialized configuration buffer and a 16-byte
 * info buffer, stamps the current time into the info buffer, keeps the configuration checksum in
 * its last slot, and resets a board through App.Channel. ConfigurationBuffer is not created in
 * this class, so a subclass must allocate it (33 bytes in the shown ones) before CalcChecksum
 * runs.
 */
using LorleLor.Protocols;
using LorleLor.Serialization;
using System;

namespace PLCSketch
{

    [FileVersion("CFG_V01")]
    public class MLBoard : ExternalBoard
    {
        [BinSerializable(100)]
        public byte[] ConfigurationBuffer;

        [BinSerializable(101)]
        public byte[] InfoBuffer;

        public uint InfoAddress;

        public uint CFGAddress;

        public MLBoard()
        {
            InfoAddress = 240;
            Internal = false;
            this.InfoBuffer = new byte[16];
        }

        public MLBoard(PLC plc)
            : base(plc)
        {
            InfoAddress = 240;
            Internal = false;
            this.InfoBuffer = new byte[16];
        }

        /// <summary>
        /// Fills bytes 0 to 4 with minute, hour, day, month and the year modulo 100 from local
        /// time; bytes 5 to 15 keep their values.
        /// </summary>
        public void SetDateTime()
        {
            DateTime t = DateTime.Now;
            this.InfoBuffer[0] = (byte)t.Minute;
            this.InfoBuffer[1] = (byte)t.Hour;
            this.InfoBuffer[2] = (byte)t.Day;
            this.InfoBuffer[3] = (byte)t.Month;
            this.InfoBuffer[4] = (byte)(t.Year % 100);
        }

        /// <summary>
        /// Checksums every byte except the last and stores the first byte of the result at index
        /// 32, so the buffer must be 33 bytes long.
        /// </summary>
        public void CalcChecksum()
        {
            this.ConfigurationBuffer[32] = BitConverter.GetBytes(Modbus.Checksum(this.ConfigurationBuffer, this.ConfigurationBuffer.Length - 1))[0];
        }

        /// <summary>
        /// Writes 1 to board RAM at 310. Only if that write succeeds does it write 0xA5 there, wait
        /// 1.5 s and read the byte back; the second write's result is ignored. Returns true only
        /// when the read succeeds and yields 0.
        /// </summary>
        public virtual bool ResetBoard()
        {
            byte[] data = new byte[1];
            int slot;
            // Remote boards are addressed by RemoteSlot and local ones by Slot; either value is
            // truncated to a byte.
            if (Remote)
                slot = this.RemoteSlot;
            else
                slot = this.Slot;

            data[0] = 1;
            if (App.Channel.WriteBoardRam((byte)slot, 310, data))
            {
                data[0] = 0xA5;
                App.Channel.WriteBoardRam((byte)slot, 310, data);
                System.Threading.Thread.Sleep(1500);
                if (App.Channel.ReadBoardMemory((byte)slot, 310, 1, ref data) && data[0] == 0)
                    return true;

            }

            return false;
        }

    }


}
