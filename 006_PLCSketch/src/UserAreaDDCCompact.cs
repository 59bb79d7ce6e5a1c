/*
 * Encodes and decodes the 64-byte user area of a DDCCompact. GetUsersBuffer fills the project
 * version, tool version, build time, plant ID and a board description at fixed offsets. Parse
 * reads the same offsets back into strings, and ToString combines three of them for display.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Windows.Controls.Primitives;
using System.Windows.Forms;

namespace PLCSketch
{
    public class UserAreaDDCCompact
    {
        public string ProgramVersion;
        public string ModuloSketchVersion;
        public string PlantID;
        public string ProgramDate;
        public string UserID;
        public string Description;

        public static UserAreaDDCCompact Parse(byte[] userbuffer)
        {
            UserAreaDDCCompact ua = new UserAreaDDCCompact();

            // Bytes 2–3 are a little-endian build number padded to four digits, so bytes 0, 1,
            // 0x2C, 0x01 give "0.1.0300". The second version has no padding.
            ua.ProgramVersion = string.Format("{0}.{1:0}.{2:0000}", userbuffer[0], userbuffer[1], userbuffer[2] | userbuffer[3] << 8);
            ua.ModuloSketchVersion = string.Format("{0}.{1:0}.{2:0}", userbuffer[4], userbuffer[5], userbuffer[6] | userbuffer[7] << 8);

            try
            {
                // Bytes 8–13 are second, minute, hour, day, month and year offset from 2000.
                // Invalid values make the constructor throw, and the result is "-".
                DateTime date = new DateTime((userbuffer[13] + 2000), userbuffer[12], userbuffer[11], userbuffer[10], userbuffer[9], userbuffer[8], 0);
                ua.ProgramDate = date.ToShortDateString() + " " + date.ToLongTimeString();
            }
            catch
            {
                ua.ProgramDate = "-";
            }

            ua.UserID = "";
            // Reads bytes 16–19, where GetUsersBuffer stores the plant ID, and stops at the first
            // zero.
            for (int i = 16; i <= 19; i++)
            {
                if (userbuffer[i] == 0x00)
                    break;
                ua.UserID += Convert.ToChar(userbuffer[i]).ToString();
            }


            ua.Description = "";
            for (int i = 40; i <= 63; i++)
            {
                if (userbuffer[i] == 0x00)
                    break;
                ua.Description += Convert.ToChar(userbuffer[i]).ToString();
            }

            return ua;
        }

        public static byte[] GetUsersBuffer(DDCCompact plc)
        {
            byte[] userbuffer = new byte[64];
            userbuffer[0] = (byte)App.CurrentProject.MajorVersion;
            userbuffer[1] = (byte)App.CurrentProject.MinorVersion;
            //userbuffer[2 : 3]		// Major build version
            uint RebuildVersion = App.CurrentProject.RebuildVersion + 1;
            userbuffer[2] = (byte)(RebuildVersion & 0xFF);
            userbuffer[3] = (byte)(RebuildVersion >> 8);

            string[] ver = System.Windows.Forms.Application.ProductVersion.Split('.');
            // Needs at least three dot-separated parts, otherwise bytes 4–7 stay zero. Int32.Parse
            // throws on non-numeric parts.
            if (ver.Length >= 3)
            {
                int a = Int32.Parse(ver[0]);
                int b = Int32.Parse(ver[1]);
                int c = Int32.Parse(ver[2]);

                userbuffer[4] = (byte)a;
                userbuffer[5] = (byte)b;
                userbuffer[6] = (byte)(c & 0xFF);
                userbuffer[7] = (byte)(c >> 8);
            }
            DateTime now = DateTime.Now;
            // Stores a two-digit year, so Parse's +2000 restores it for years 2000–2099.
            userbuffer[13] = (byte)(now.Year % 100);
            userbuffer[12] = (byte)now.Month;
            userbuffer[11] = (byte)now.Day;
            userbuffer[10] = (byte)now.Hour;
            userbuffer[9] = (byte)now.Minute;
            userbuffer[8] = (byte)now.Second;

            System.Text.ASCIIEncoding asciiEncoding = new System.Text.ASCIIEncoding();

            if (App.CurrentProject.WPFProject != null)
            {
                // Padded with '0' to four characters, and only the first four bytes are written,
                // so "12" is stored as "1200" and longer IDs are cut. Without a WPF project these
                // bytes stay zero and Parse reads an empty UserID.
                string plantid = App.CurrentProject.WPFProject.OPCConfiguration.PlantID.PadRight(4, '0');
                byte[] bplantid = asciiEncoding.GetBytes(plantid);
                userbuffer[16] = bplantid[0];
                userbuffer[17] = bplantid[1];
                userbuffer[18] = bplantid[2];
                userbuffer[19] = bplantid[3];
            }

            string desc;
            // A slave PLC is described by the name of its first board, read as a SmartBoard.
            if (!plc.IsSlave())
            {
                desc = plc.GetCPUDescription();
            }
            else
            {
                desc = (plc.Boards.boardslist[0] as SmartBoard).Name;
            }

            byte[] description = asciiEncoding.GetBytes(desc);
            // Only descriptions of up to 23 bytes are written, which leaves at least one zero
            // terminator for Parse. Longer ones leave bytes 40–63 zero.
            if (description.Length < 24)
            {
                for (int i = 0; i < 24; i++)
                {
                    if (i < description.Length)
                    {
                        userbuffer[40 + i] = description[i];
                    }
                    else
                    {
                        userbuffer[40 + i] = 0x00;
                    }
                }
            }

            return userbuffer;
        }

        public static string ToString(byte[] buffer)
        {
            UserAreaDDCCompact user = UserAreaDDCCompact.Parse(buffer);
            return "Program Ver:" + user.ProgramVersion + "  Modulo Sketch Ver:" + user.ModuloSketchVersion + "  Program Date:" + user.ProgramDate;
        }
    }
}
