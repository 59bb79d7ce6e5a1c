/*
 * Builds and parses Intel HEX text. For writing, callers collect byte blocks with AddBlock or
 * AddBitBlock. WriteFile then sorts the blocks by address and renders them into an in-memory
 * buffer as data records of up to 64 bytes, adding extended linear address records above 0xFFFF
 * and a closing end-of-file record, and copies the buffer to disk. For reading, ReadFile loads the
 * records and checks their checksums. GetBuffer and GetBufferExtended then walk the records with a
 * shared cursor and high-address word, and EndOfFile tells when the cursor reaches the closing
 * record.
 */
namespace LorleLor.Serialization
{
    using System;
    using System.IO;
    using System.Collections;
    using System.Collections.Generic;

    public class INHX32 : IDisposable
    {
        /// <summary>
        /// Opened by ReadFile, and closed either by a parse failure in ReadFile or by Dispose.
        /// </summary>
        private StreamReader m_streamreader;
        /// <summary>
        /// Holds the rendered HEX text, written through m_streamwriter, until WriteFile copies it
        /// to disk.
        /// </summary>
        private MemoryStream m_stream;
        private StreamWriter m_streamwriter;
        /// <summary>
        /// Blocks in insertion order; WriteFile sorts them by address before rendering.
        /// </summary>
        private ArrayList m_blocks;
        /// <summary>
        /// Bits 16-23 of the address in the last extended address record written; starts at 0.
        /// </summary>
        private int m_lastpage;
        /// <summary>
        /// Whether the extended address record for the current page has been written; reset
        /// whenever the write position's page differs from m_lastpage.
        /// </summary>
        private bool m_changepage;
        /// <summary>
        /// Records from the last ReadFile, split on ':' so each lacks its colon but keeps its line
        /// break; null when nothing is loaded.
        /// </summary>
        private string[] m_lines;
        /// <summary>
        /// Index of the next record to parse; -1 when nothing is loaded.
        /// </summary>
        private int m_lineindex;
        /// <summary>
        /// Upper address bits from the last type 04 record read, OR'd into the address of every
        /// later record.
        /// </summary>
        public int m_uhaddress;

        private class Block : IComparable
        {
            public int Address;
            public byte[] Buffer;

            public Block(int address, byte[] buffer)
            {
                this.Address = address;
                this.Buffer = buffer;
            }

            /// <summary>
            /// Orders blocks by ascending Address for ArrayList.Sort; obj must be a Block or the
            /// cast throws.
            /// </summary>
            public int CompareTo(object obj)
            {
                if (((INHX32.Block)obj).Address > this.Address)
                    return -1;
                if (((INHX32.Block)obj).Address == this.Address)
                    return 0;
                else
                    return 1;
            }
        }


        public INHX32()
        {
            m_blocks = new ArrayList();
            m_stream = new MemoryStream();
            m_streamwriter = new StreamWriter(m_stream);
            m_changepage = false;
            m_lines = null;
            m_lineindex = -1;
            m_uhaddress = 0;
        }


        public void Dispose()
        {
            if (m_stream != null)
            {
                m_stream.Close();
            }

            if (m_streamwriter != null)
            {
                m_streamwriter.Close();
            }

            if (m_streamreader != null)
            {
                m_streamreader.Close();
            }
        }


        public void AddBlock(int address, byte[] buffer)
        {
            m_blocks.Add(new Block(address, buffer));
        }

        /// <summary>
        /// Sets or clears one bit of the byte at address, inside the first block whose range
        /// Address to Address + Length - 1 covers it.
        /// </summary>
        public void AddBitBlock(int address, bool state, int bit)
        {
            bool found = false;
            foreach (Block block in m_blocks)
            {
                if (address >= block.Address && address <= block.Address + block.Buffer.Length - 1)
                {
                    int index = address - block.Address;

                    if (state)
                    {
                        block.Buffer[index] = (byte)(block.Buffer[index] | (1 << bit));
                    }
                    else
                    {
                        block.Buffer[index] = (byte)(block.Buffer[index] & ~(1 << bit));
                    }

                    found = true;
                    break;
                }
            }
            // With no covering block, a one-byte block is added whose other bits are 0 when
            // setting and 1 when clearing; for example, clearing bit 3 gives 0xF7.
            if (!found)
            {
                byte buffer;
                if (state)
                {
                    buffer = (byte)(1 << bit);
                }
                else
                {
                    buffer = (byte)~(1 << bit);
                }
                m_blocks.Add(new Block(address, new byte[] { buffer }));
            }
        }

        /// <summary>
        /// Renders one block as data records. lines is one more than the count of full 64-byte
        /// lines, and modulo is the size of the last partial line. For 150 bytes, lines is 3 and
        /// modulo is 22, giving two 0x40 records and one 0x16 record. An empty buffer writes
        /// nothing.
        /// </summary>
        private void Add(int address, byte[] buffer)
        {
            string line;
            int index = 0;
            int lineaddress = address & 0x0000FFFF;
            int filepointer = address;
            int modulo = buffer.Length % 64;
            int lines = 1 + buffer.Length / 64;

            if (m_lastpage != (filepointer & 0x00FF0000))
            {
                m_changepage = false;
            }

            for (int i = 0; i < lines; i++)
            {
                // When the length is an exact multiple of 64 the extra last line would be empty,
                // so it is skipped, and no extended address record is written for it.
                if (i == (lines - 1) && modulo == 0) continue;

                if (m_lastpage != (filepointer & 0x00FF0000))
                {
                    m_changepage = false;
                }

                //Scrivo l'indirizzo superiore quando alla prima riga o quando supero i 16 bit lowerword
                if (!m_changepage && filepointer > 0xffff)
                {
                    m_changepage = true;
                    line = "";
                    line += ":02000004";
                    // The record holds only bits 16-23 of the address; for example, 0x012340 gives
                    // :020000040001 followed by checksum F9.
                    line += (((filepointer & 0x00FF0000) >> 16).ToString("X4"));
                    m_lastpage = filepointer & 0x00FF0000;
                    CalcCheckSum(ref line);
                    m_streamwriter.Write(line);
                    m_streamwriter.Write("\r\n");
                }

                line = "";
                line += ":";

                //Se ultima riga indico la varibile modul0 altrimenti 64
                if (i == (lines - 1))
                {
                    line += (modulo.ToString("X2"));
                }
                else
                    line += ("40");

                // Only the low 16 bits go into the address field; the page comes from the
                // preceding 04 record.
                line += ((filepointer & 0x0000FFFF).ToString("X4"));
                line += ("00");

                //Copio i byte nella linea escludendo se ultima linea i bytes eccedenti
                if (i == (lines - 1))
                {
                    for (int j = 0; j < modulo; j++)
                    {
                        line += (buffer[index + j].ToString("X2"));
                    }
                }
                else
                {
                    for (int j = 0; j < 64; j++)
                    {
                        line += (buffer[index + j].ToString("X2"));
                    }
                }

                CalcCheckSum(ref line);
                lineaddress += 64;
                filepointer += 64;
                index += 64;
                m_streamwriter.Write(line);
                m_streamwriter.Write("\r\n");
            }
            m_streamwriter.Flush();
        }

        private void AddEndOfFile()
        {
            string line = ":00000001FF";  //End of File
            // No line break follows this record.
            m_streamwriter.Write(line);
            m_streamwriter.Flush();
        }

        public void WriteFile(string filename)
        {
            FileStream file;

            // Sorting makes records come out by ascending address, so page records are written as
            // the address rises.
            m_blocks.Sort();

            foreach (Block block in m_blocks)
            {
                Add(block.Address, block.Buffer);
            }

            AddEndOfFile();

            file = null;

            try
            {
                // FileMode.Create overwrites an existing file, and the whole buffered text is
                // copied in one write.
                file = new FileStream(filename, FileMode.Create);
                file.Write(m_stream.ToArray(), 0, (int)m_stream.Length);
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            finally
            {
                if (file != null) file.Close();
            }
        }

        /// <summary>
        /// Appends the checksum: the hex byte pairs after the leading ':' are summed modulo 256,
        /// and the two's complement is written as two hex digits. For :00000001 the sum is 0x01,
        /// ~0x01 is 0xFE, and adding one gives FF. The text after the colon must hold an even
        /// number of hex digits.
        /// </summary>
        private void CalcCheckSum(ref string str)
        {
            byte sum = 0;
            for (int i = 1; i < str.Length; i += 2)
            {
                sum = (byte)(sum + Convert.ToByte(str.Substring(i, 2), 16));
            }
            sum = (byte)(~sum);
            sum++;
            str += (sum.ToString("X2"));
        }

        /// <summary>
        /// Verifies every record except the last, which is expected to be the end-of-file record,
        /// and drops any text before the first ':'. A missing file throws from the StreamReader
        /// constructor. Otherwise the reader stays open until Dispose, unless a parse error closes
        /// it.
        /// </summary>
        public bool ReadFile(string filename)
        {
            m_streamreader = new StreamReader(filename);

            string[] splitlines = m_streamreader.ReadToEnd().Split(new char[] { ':' });
            m_lines = new string[(splitlines.Length - 1)];
            Array.Copy(splitlines, 1, m_lines, 0, splitlines.Length - 1);
            m_lineindex = 0;

            for (int i = 0; i < m_lines.Length - 1; i++)
            {
                try
                {
                    // Each record is assumed to end with a two-character line break, so the
                    // checksum is the two digits just before the last four characters.
                    int checksum = Convert.ToByte(m_lines[i].Substring(m_lines[i].Length - 4, 2), 16);
                    int sum = 0;
                    for (int j = 0; j < m_lines[i].Length - 4; j += 2)
                    {
                        sum += Convert.ToByte(m_lines[i].Substring(j, 2), 16);
                    }
                    // The two's complement is formatted from an int, which gives eight digits when
                    // it is negative. Prefixing 00 and taking the last two characters keeps the
                    // low byte: a sum of 0x1FB gives FFFFFE05, so the expected checksum is 05.
                    if (("00" + (~sum + 1).ToString("X2")).Substring(((~sum + 1).ToString("X2").Length), 2) != checksum.ToString("X2"))
                    {
                        // A mismatch returns false but leaves m_lines loaded, unlike the exception
                        // path below.
                        return false;
                    }
                }
                catch
                {
                    // Malformed hex or a record too short to index clears the loaded records and
                    // closes the reader.
                    m_lines = null;
                    m_lineindex = -1;
                    m_streamreader.Close();
                    return false;
                }

            }
            return true;
        }

        /// <summary>
        /// Scans data records from the current cursor for the lowest start address and the highest
        /// last-byte address. It then rewinds the cursor and m_uhaddress, so reading starts again
        /// at the first record. Two 16-byte records at 0x0000 and 0x0010 give min 0 and max 0x1F.
        /// With no data records it still returns true, with min 0x00FFFFFF and max 0.
        /// </summary>
        public bool GetAddressBounds(ref int min, ref int max)
        {
            int address;
            byte[] buffer;

            max = 0;
            min = 0x00FFFFFF;

            if (m_lines == null) return false;

            while (!EndOfFile())
            {
                if (!GetBuffer(out address, out buffer)) break;
                if (address < min) min = address;
                if ((address + buffer.Length - 1) > max) max = address + buffer.Length - 1;
            }

            m_lineindex = 0;
            m_uhaddress = 0;

            return true;
        }

        public int GetLines()
        {
            // Throws NullReferenceException when no file is loaded, since m_lines is then null.
            return m_lines.Length;
        }

        /// <summary>
        /// Joins records whose addresses follow without a gap into one buffer. Another record is
        /// read only while fewer than 192 bytes are gathered, so the result can pass 192: with
        /// 60-byte records the size goes 60, 120, 180, then 240.
        /// </summary>
        public bool GetBufferExtended(out int address, out byte[] buffer)
        {
            int index;
            bool result = false;
            byte[] tempbuffer;
            int tempaddress;
            List<byte> list = new List<byte>();

            result = !GetBuffer(out address, out tempbuffer);
            if (tempbuffer != null) list.AddRange(tempbuffer);
            index = m_lineindex;

            while (!result)
            {
                if (list.Count >= (3 * 64))
                    break;
                if (!GetBuffer(out tempaddress, out tempbuffer))
                    break;
                // Contiguous means starting right after the gathered bytes; for example, 16 bytes
                // from 0x1000 need the next record at 0x1010.
                if (tempaddress == address + list.Count)
                {
                    list.AddRange(tempbuffer);
                    index = m_lineindex;
                }
                else
                {
                    // The cursor goes back to just after the last merged record, so the next call
                    // starts with the non-contiguous record.
                    m_lineindex = index;
                    break;
                }
            }

            buffer = list.ToArray();
            // Returns false when nothing was gathered, including after reading a single
            // zero-length data record.
            return (list.Count > 0);
        }

        /// <summary>
        /// Parses the record under the cursor into its full address and data bytes, then advances
        /// the cursor. A type 04 record updates m_uhaddress and is passed over by recursion, so the
        /// caller gets the record that follows it. Any type other than 00 and 04 is consumed and
        /// returned as true with a zero-filled buffer of its declared length.
        /// </summary>
        public bool GetBuffer(out int address, out byte[] buffer)
        {
            string value;
            int j = 0;
            byte len;
            buffer = null;
            address = 0;

            if (m_lines == null) return false;
            // The last record is never parsed here; it is left for EndOfFile, so returning false
            // here also marks the end of the records.
            if (m_lineindex > m_lines.Length - 2) return false;
            // Fewer than 7 characters cannot hold the length, address and type fields.
            if (m_lines[m_lineindex].Length < 7) return false;

            //Numero di bytes
            value = m_lines[m_lineindex].Substring(j, 2);
            buffer = new byte[Convert.ToByte(value, 16)];
            j += 2;

            //Indirizzo
            value = m_lines[m_lineindex].Substring(j, 4);
            address = m_uhaddress | Convert.ToInt32(value, 16);
            j += 4;

            //Tipo di record
            value = m_lines[m_lineindex].Substring(j, 2);
            // len receives the record-type field.
            len = Convert.ToByte(value, 16);
            j += 2;

            if (len == 0)
            {
                for (int i = 0; i < buffer.Length; i++)
                {
                    value = m_lines[m_lineindex].Substring(j, 2);
                    buffer[i] = Convert.ToByte(value, 16);
                    j += 2;
                }
            }
            else
                if (len == 4)
                {
                    value = m_lines[m_lineindex].Substring(j, 4);
                    // For example, value 0001 sets m_uhaddress to 0x10000, so a following data
                    // record at 2000 reports address 0x12000.
                    m_uhaddress = Convert.ToInt32(value, 16) << 16;
                    j += 4;
                    m_lineindex++;
                    return GetBuffer(out address, out buffer);
                }

            m_lineindex++;
            return true;

        }

        public bool EndOfFile()
        {
            // With nothing loaded, reading counts as finished.
            if (m_lines == null) return true;

            // True only when the cursor sits on the last line and it is the end-of-file record,
            // with or without a line ending.
            if (m_lineindex == (m_lines.Length - 1))
            {
                if (m_lines[m_lineindex].TrimEnd() == "00000001FF")
                    return true;
                else
                    return false;
            }

            return false;
        }
    }
}
