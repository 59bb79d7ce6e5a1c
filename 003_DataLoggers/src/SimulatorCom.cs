/*
 * Emulates a logger's memory behind IDataLoggerCom as one 13010-byte array. Bytes 0 and 1 hold the
 * write pointer, and 13-byte records start at offset 10, with room for exactly 1000 before the
 * write position returns to the start. A Sim method fills the array with records 30 seconds apart;
 * the constructor calls Sim1. Sample appends one more record under the same lock that Read takes,
 * and Read copies any requested span.
 */
using System;
using System.Text;

namespace DataLoggers
{
    public class SimulatorCom : IDataLoggerCom
    {
        /// <summary>
        /// Offset of the next record, counted from byte 10 and kept a multiple of 13.
        /// </summary>
        private int index = 0;
        private int cont;

        private byte[] m_buffer = new byte[13010];
        /// <summary>
        /// Time for the next record. Sample carries on from where the Sim method left it, so times
        /// keep ascending.
        /// </summary>
        private DateTime now;

        public SimulatorCom()
        {
            Sim1();
        }

        /// <summary>
        /// Starts at slot 40 and writes 1000 records, one full lap, so it ends back at slot 40.
        /// That slot then holds the oldest record and slot 39 the newest: a full ring whose write
        /// index sits mid-buffer. The local cont and index hide the fields, and only this.index is
        /// written back.
        /// </summary>
        public void Sim1()
        {
            Random R = new Random();
            int cont = 40;
            int index = 13 * cont;
            int batch = 10;

            this.index = index;
            now = new DateTime(2009, 1, 1, 13, 0, 0);

            for (int j = 0; j < 1000; j++)
            {
                // Record layout: a type byte, six time bytes from second up to two-digit year, two
                // two-byte values stored low byte first, then two one-byte values.
                m_buffer[batch + index] = 0xA0;

                m_buffer[batch + index + 6] = (byte)(now.Year % 100);
                m_buffer[batch + index + 5] = (byte)now.Month;
                m_buffer[batch + index + 4] = (byte)now.Day;
                m_buffer[batch + index + 3] = (byte)now.Hour;
                m_buffer[batch + index + 2] = (byte)now.Minute;
                m_buffer[batch + index + 1] = (byte)now.Second; //Tiempo

                now = now.AddSeconds(30);

                m_buffer[batch + index + 7] = (byte)(50 + (byte)j);  //Var 32
                m_buffer[batch + index + 8] = 0x00;

                m_buffer[batch + index + 9] = 60;  //Var 8
                m_buffer[batch + index + 10] = 0x00;

                // These two bytes get 0 or 1 at random.
                m_buffer[batch + index + 11] = (R.Next() > 110000027) ? (byte)0x00 : (byte)0x01;
                m_buffer[batch + index + 12] = (R.Next() < 110000027) ? (byte)0x00 : (byte)0x01;

                index += 13;
                // 10 + 13 * 1000 equals the array length, so the reset happens just after slot
                // 999.
                if (batch + index >= m_buffer.Length)
                    index = 0;
            }

            // Only the low two bytes of the index are stored. This is the byte address of the
            // next record, as the reader expects, so the logger's DataAddress is 10.
            m_buffer[0] = BitConverter.GetBytes(batch + index)[0];
            m_buffer[1] = BitConverter.GetBytes(batch + index)[1];

            this.index = index;
        }

        /// <summary>
        /// Writes 100 records from slot 0 and leaves the rest zero, so the reader finds an empty
        /// slot and treats the ring as not wrapped.
        /// </summary>
        public void Sim2()
        {
            int cont = 0;
            int index = 13 * cont;
            int batch = 10;

            this.index = index;
            now = new DateTime(2009, 1, 1, 13, 0, 0);

            for (int j = 0; j < 100; j++)
            {
                m_buffer[batch + index] = 0xA0;

                m_buffer[batch + index + 6] = (byte)(now.Year % 100);
                m_buffer[batch + index + 5] = (byte)now.Month;
                m_buffer[batch + index + 4] = (byte)now.Day;
                m_buffer[batch + index + 3] = (byte)now.Hour;
                m_buffer[batch + index + 2] = (byte)now.Minute;
                m_buffer[batch + index + 1] = (byte)now.Second; //Tiempo

                now = now.AddSeconds(30);

                m_buffer[batch + index + 7] = 50;  //Var 32
                m_buffer[batch + index + 8] = 0x00;

                m_buffer[batch + index + 9] = 60;  //Var 8
                m_buffer[batch + index + 10] = 0x00;

                m_buffer[batch + index + 11] = 70;
                m_buffer[batch + index + 12] = 0x00;

                index += 13;
                if (batch + index >= m_buffer.Length)
                    index = 0;
            }

            m_buffer[0] = BitConverter.GetBytes(batch + index)[0];
            m_buffer[1] = BitConverter.GetBytes(batch + index)[1];

            this.index = index;
        }

        /// <summary>
        /// Same as Sim2, but with 20 records.
        /// </summary>
        public void Sim3()
        {
            int cont = 0;
            int index = 13 * cont;
            int batch = 10;

            now = new DateTime(2009, 1, 1, 13, 0, 0);

            for (int j = 0; j < 20; j++)
            {
                m_buffer[batch + index] = 0xA0;

                m_buffer[batch + index + 6] = (byte)(now.Year % 100);
                m_buffer[batch + index + 5] = (byte)now.Month;
                m_buffer[batch + index + 4] = (byte)now.Day;
                m_buffer[batch + index + 3] = (byte)now.Hour;
                m_buffer[batch + index + 2] = (byte)now.Minute;
                m_buffer[batch + index + 1] = (byte)now.Second; //Tiempo

                now = now.AddSeconds(30);

                m_buffer[batch + index + 7] = 50;  //Var 32
                m_buffer[batch + index + 8] = 0x00;

                m_buffer[batch + index + 9] = 60;  //Var 8
                m_buffer[batch + index + 10] = 0x00;

                m_buffer[batch + index + 11] = 70;
                m_buffer[batch + index + 12] = 0x00;

                index += 13;
                if (batch + index >= m_buffer.Length)
                    index = 0;
            }

            m_buffer[0] = BitConverter.GetBytes(batch + index)[0];
            m_buffer[1] = BitConverter.GetBytes(batch + index)[1];

            this.index = index;
        }

        /// <summary>
        /// Writes a record at the current index, advances and stores the pointer, then steps the
        /// time by 30 seconds. cont, stored in byte 7, cycles from 0 to 199.
        /// </summary>
        public void Sample()
        {
            lock (this)
            {
                int batch = 10;
                Random r = new Random();

                m_buffer[batch + index] = 0xA0;

                m_buffer[batch + index + 6] = (byte)(now.Year % 100);
                m_buffer[batch + index + 5] = (byte)now.Month;
                m_buffer[batch + index + 4] = (byte)now.Day;
                m_buffer[batch + index + 3] = (byte)now.Hour;
                m_buffer[batch + index + 2] = (byte)now.Minute;
                m_buffer[batch + index + 1] = (byte)now.Second; //Tiempo

                m_buffer[batch + index + 7] = (byte)(cont); //Var 32
                m_buffer[batch + index + 8] = 0x00;

                m_buffer[batch + index + 9] = (byte)r.Next();  //Var 8
                m_buffer[batch + index + 10] = 0x00;

                m_buffer[batch + index + 11] = (r.Next() > 1027) ? (byte)0x00 : (byte)0x01;
                m_buffer[batch + index + 12] = (r.Next() > 1027) ? (byte)0x00 : (byte)0x01;

                index += 13;
                if (batch + index >= m_buffer.Length)
                    index = 0;
                m_buffer[0] = BitConverter.GetBytes(batch + index)[0];
                m_buffer[1] = BitConverter.GetBytes(batch + index)[1];

                now = now.AddSeconds(30);
                cont++;
                if (cont == 200)
                    cont = 0;
            }
        }

        /// <summary>
        /// Ignores code and returns true. A span outside the 13010 bytes makes Array.Copy throw.
        /// The lock keeps a read from seeing a record that Sample is halfway through writing.
        /// </summary>
        public bool Read(int code, int address, int len, out byte[] buffer)
        {
            lock (this)
            {
                buffer = null;
                buffer = new byte[len];
                Array.Copy(m_buffer, address, buffer, 0, len);
            }

            return true;
        }
     }
}
