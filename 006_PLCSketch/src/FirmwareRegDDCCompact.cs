/*
 * Decodes a device's firmware register bytes. Byte 0 is the device type and bytes 1–4 form the
 * version string. Byte 5 holds flags: bit 0x80 for RTC, 0x40 for Clock8MHZ, 0x20 for Micro4620,
 * and the low two bits for Compilation (0–3).
 */
using System.Windows.Controls.Primitives;

namespace PLCSketch
{
    public class FirmwareRegDDCCompact
    {
        public string FirmwareVersion;
        public byte DeviceType;
        public bool Clock8MHZ;
        public bool Micro4620;
        public bool RTC;
        public byte Compilation;

        public static FirmwareRegDDCCompact Parse(byte[] firmwarebuffer)
        {
            FirmwareRegDDCCompact fr = new FirmwareRegDDCCompact();

            fr.DeviceType = firmwarebuffer[0];
            // Byte 1 is the high byte of the build number, so bytes 4, 3, 2, 1 = 1, 2, 0x0A, 0
            // give "1.2.0010".
            fr.FirmwareVersion = string.Format("{0}.{1:0}.{2:0000}", firmwarebuffer[4], firmwarebuffer[3], firmwarebuffer[2] | firmwarebuffer[1] << 8);
            fr.Clock8MHZ = ((firmwarebuffer[5] & 0x40) == 0x40);
            fr.Micro4620 = ((firmwarebuffer[5] & 0x20) == 0x20);
            fr.RTC = ((firmwarebuffer[5] & 0x80) == 0x80);
            fr.Compilation = (byte)(firmwarebuffer[5] & 0x03);
            return fr;
        }

        public override string ToString()
        {
            return "Firmware Ver:" + FirmwareVersion + "\n";
        }
    }
}
