using System;
using System.Collections;
using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// A board's ADC calibration as kept in a tune file (.tun): the board's serial number and one
    /// ADCSetting per ADC of the board, in board order.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ADCSettingsContainer
    {
        [BinSerializable(0)] public int SerialNumber;
        [BinSerializable(1)] public ArrayList ADCSettings = new ArrayList();

        /// <summary>
        /// Writes the container to the file; false when it cannot be written.
        /// </summary>
        public bool Save(string path)
        {
            try
            {
                using (FileStream fs = new FileStream(path, FileMode.Create))
                    new BinarySerializer().Serialize(fs, this);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Reads a container from the file; null when it cannot be read.
        /// </summary>
        public static ADCSettingsContainer Load(string path)
        {
            try
            {
                using (FileStream fs = new FileStream(path, FileMode.Open, FileAccess.Read))
                    return new BinarySerializer().Deserialize(fs) as ADCSettingsContainer;
            }
            catch
            {
                return null;
            }
        }
    }
}
