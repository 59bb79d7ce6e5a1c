namespace LorleLor.Protocols
{
    /// <summary>
    /// Check codes that board and controller buffers carry in their last bytes.
    /// </summary>
    public static class Modbus
    {
        /// <summary>
        /// Modbus RTU CRC (polynomial 0xA001, start 0xFFFF) of the first len bytes; frames carry it
        /// low byte first.
        /// </summary>
        public static ushort CRC16(byte[] buffer, int len)
        {
            ushort crc = 0xFFFF;
            for (int i = 0; i < len; i++)
            {
                crc ^= buffer[i];
                for (int bit = 0; bit < 8; bit++)
                    crc = (crc & 1) != 0 ? (ushort)((crc >> 1) ^ 0xA001) : (ushort)(crc >> 1);
            }
            return crc;
        }

        /// <summary>
        /// Sum of the first len bytes; callers keep its low byte.
        /// </summary>
        public static ushort Checksum(byte[] buffer, int len)
        {
            ushort sum = 0;
            for (int i = 0; i < len; i++)
                sum += buffer[i];
            return sum;
        }
    }
}
