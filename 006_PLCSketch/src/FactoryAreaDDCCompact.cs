/*
 * Converts the 64-byte factory area of a device to and from named fields. Parse reads a serial, a
 * build date, a 16-byte GUID, a PCB version and a model string from fixed offsets, and
 * GetFactoryBuffer writes the same offsets back. Parse fills FactoryDate as display text, while
 * GetFactoryBuffer takes the date from FactoryDateBin and copies the first eight raw bytes of
 * SerialNumber.
 */
using System;
using System.Text;
using System.Windows.Controls.Primitives;

namespace PLCSketch
{
    public class FactoryAreaDDCCompact
    {
        public string SerialNumber;
        public string FactoryDate;
        public DateTime FactoryDateBin;
        public Guid UniqueID;
        public string PCBVer;
        public string Model;

        /// <summary>
        /// Expects at least 64 bytes, or the indexing throws. The layout is bytes 0–7 serial, 8–10
        /// day/month/year, 16–31 GUID, 32–47 PCB version and 48–63 model.
        /// </summary>
        public static FactoryAreaDDCCompact Parse(byte[] factorybuffer)
        {
            FactoryAreaDDCCompact fa = new FactoryAreaDDCCompact();
            fa.SerialNumber = "SN-";
            for (int i = 0; i < 8; i++)
            {
                // Bytes from '0' through 'Z' (0x30–0x5A) are kept and any other byte becomes 'x'.
                // A dash goes after the second character, so the bytes "AB123456" give
                // "SN-AB-123456".
                if (factorybuffer[i] >= '0' && factorybuffer[i] <= 'Z')
                    fa.SerialNumber += Convert.ToChar(factorybuffer[i]).ToString();
                else
                    fa.SerialNumber += "x";
                if (i == 1)
                    fa.SerialNumber += "-";
            }
            try
            {
                // The year is stored as an offset from 2000. An out-of-range day or month makes
                // the constructor throw, and the catch turns that into "-".
                DateTime date = new DateTime((factorybuffer[10] + 2000), factorybuffer[9], factorybuffer[8], 0, 0, 0, 0);
                fa.FactoryDate = date.ToShortDateString();
            }
            catch
            {
                fa.FactoryDate = "-";
            }

            // Guid's byte constructor and ToByteArray use the same byte order, so the ID written
            // by GetFactoryBuffer reads back unchanged.
            byte[] uuid = new byte[16];
            Array.Copy(factorybuffer, 16, uuid, 0x00, 16);
            fa.UniqueID = new Guid(uuid);

            fa.PCBVer = "";
            // Reads at most 16 bytes and stops at the first zero byte; each byte becomes the char
            // with the same code.
            for (int l = 32; l <= 47; l++)
            {
                if (factorybuffer[l] == 0x00)
                    break;
                fa.PCBVer += Convert.ToChar(factorybuffer[l]).ToString();
            }

            fa.Model = "";
            for (int l = 48; l <= 63; l++)
            {
                if (factorybuffer[l] == 0x00)
                    break;
                fa.Model += Convert.ToChar(factorybuffer[l]).ToString();
            }

            return fa;
        }

        public byte[] GetFactoryBuffer()
        {
            // A new array starts all zero, so bytes 11–15 and any field skipped below stay zero.
            byte[] factorybuffer = new byte[64];
            factorybuffer[8] = (byte)FactoryDateBin.Day;
            factorybuffer[9] = (byte)FactoryDateBin.Month;
            factorybuffer[10] = (byte)(FactoryDateBin.Year % 2000);

            System.Text.ASCIIEncoding asciiEncoding = new System.Text.ASCIIEncoding();
            byte[] serial = asciiEncoding.GetBytes(SerialNumber);
            // SerialNumber must encode to at least eight ASCII bytes; only the first eight are
            // written.
            for (int i = 0; i < 8; i++)
            {
                factorybuffer[i] = serial[i];
            }
            Array.Copy(UniqueID.ToByteArray(), 0, factorybuffer, 16, 16);

            byte[] pcbver = asciiEncoding.GetBytes(PCBVer);
            // A value longer than 16 bytes is not written and the field stays zero. Shorter values
            // are zero-padded to 16 bytes, as is the model below.
            if (pcbver.Length <= 16)
            {
                for (int i = 0; i < 16; i++)
                {
                    if (i < pcbver.Length)
                    {
                        factorybuffer[32 + i] = pcbver[i];
                    }
                    else
                    {
                        factorybuffer[32 + i] = 0x00;
                    }
                }
            }

            byte[] modelidentifier = asciiEncoding.GetBytes(Model);
            if (modelidentifier.Length <= 16)
            {
                for (int i = 0; i < 16; i++)
                {
                    if (i < modelidentifier.Length)
                    {
                        factorybuffer[48 + i] = modelidentifier[i];
                    }
                    else
                    {
                        factorybuffer[48 + i] = 0x00;
                    }
                }
            }


            return factorybuffer;
        }
    }
}
