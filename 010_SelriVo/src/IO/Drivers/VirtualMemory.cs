/*
 * A fixed-size byte array that the virtual channel reads and writes as device memory. Every access
 * is bounds-checked: reads return null and writes return false when the range does not fit, and
 * copies happen under lock(this). The typed overloads convert with BitConverter, so multi-byte
 * values use the running machine's byte order.
 */
using System;
using System.Text;

namespace SelriVo.IO.Drivers
{
    public class VirtualMemory
    {
        private byte[] m_buffer;

        public VirtualMemory(int size)
        {
            m_buffer = new byte[size];
        }

        public byte[] Read(int address, int len)
        {
            byte[] dataread = null;
            
                // The range must lie wholly inside the buffer. With 100 bytes, Read(98, 2) returns
                // bytes 98 and 99, while Read(99, 2) returns null.
                if (address >= 0 & (address + len <= m_buffer.Length))
                {
                    dataread = new byte[len];
                    lock (this)
                    {
                        Array.Copy(m_buffer, address, dataread, 0, len);
                    }
                }
            
            return dataread;
        }

        public ushort ReadByte(int address)
        {
            byte[] data = Read(address, 1);
            // An out-of-range address yields 0, the same value as a stored zero.
            if (data != null)
                return data[0];
            return 0;
        }

        public short ReadInt16(int address)
        {
            byte[] data = Read(address,2);
            if (data != null)
                return BitConverter.ToInt16(data, 0);
            return 0;
        }

        public ushort ReadUInt16(int address)
        {
            byte[] data = Read(address, 2);
            if (data != null)
                return BitConverter.ToUInt16(data, 0);
            return 0;
        }

        public bool Write(int address, byte[] data)
        {
            
                // Writes are all or nothing: a range that runs past the end leaves the memory
                // untouched.
                if (address >= 0 & (address + data.Length <= m_buffer.Length))
                {
                    lock (this)
                    {
                        Array.Copy(data, 0, m_buffer, address, data.Length);
                        return true;
                    }
                }
                else
                    return false;
           
        }

        public void Clear()
        {
            lock (this)
            {
                Array.Clear(m_buffer, 0, m_buffer.Length);
            }
        }

        public bool Write(int address, short  data)
        {
            return Write(address, BitConverter.GetBytes(data));
        }

        public bool Write(int address, ushort data)
        {
            return Write(address, BitConverter.GetBytes(data));
        }

        public bool Write(int address, byte data)
        {
            return Write(address, new byte[] { data });
        }

        public bool Write(int address, uint data)
        {
            return Write(address, BitConverter.GetBytes(data));
        }

        public bool Write(int address, int data)
        {
            return Write(address, BitConverter.GetBytes(data));
        }

        public bool Write(int address, float data)
        {
            return Write(address, BitConverter.GetBytes(data));
        }

        public bool Write(int address, double data)
        {
            return Write(address, BitConverter.GetBytes(data));
        }

        public bool SetBit(int address, int bit)
        { 
            if (bit >=0 && bit <8)
            {
                // This is a read, modify, write of one byte. Setting bit 1 of 0x05 gives 0x07, and
                // ResetBit of bit 0 on 0x05 gives 0x04; a bit outside 0 to 7 returns false.
                byte data = (byte) (ReadByte(address) | (1<<bit));
                return Write(address, data);
            }

            return false;
        }

        public bool ResetBit(int address, int bit)
        {
            if (bit >= 0 && bit < 8)
            {
                byte data = (byte)(ReadByte(address) & ~(1 << bit));
                return Write(address, data);
            }

            return false;
        }

        public byte[] ReadAllMemory()
        {
            lock (this)
            {
                // Returns the live array, not a copy, so changes made through it skip the lock and
                // the bounds checks.
                return m_buffer;
            }
        }

        public void WriteAllMemory(byte[] buffer)
        {
            lock (this)
            {
                // Replaces the array itself, so the memory size becomes buffer.Length and the
                // caller's array becomes the store.
                m_buffer = buffer;
            }
        }
    }
}
