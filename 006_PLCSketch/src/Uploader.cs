using System;
using System.Collections;
using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Downloads the compiled HEX images to the controllers (written from its callers: MainForm.10's
    /// download of one or all controllers after UploadConfigurationForm, MainForm.12's calibration
    /// ("farm") block, MainForm.PLC's check that reads the linker symbols). Each image goes to flash
    /// the way MainForm.plcmenu writes a configuration: the controller's OS and scheduler stopped,
    /// the 1024-byte pages under the image erased, the image written, the controller reset.
    /// The boards' own images of a DDC Compact (UploadConfigurationBoards, UploadFieldBoards) are not
    /// written: no file shows how they reach the boards.
    /// </summary>
    public class Uploader
    {
        private const int FLASH_PAGE = 1024;
        private Project m_project;

        public Uploader(Project project)
        {
            m_project = project;
        }

        /// <summary>The symbols of the controller's linker file, as the compiler reads them.</summary>
        public void ReadLinkerFile(PLC plc, out Hashtable properties)
        {
            new Compiler().ReadLinkerFile(plc, out properties);
        }

        /// <summary>Downloads the parts chosen in UploadConfigurationForm to each chosen controller.</summary>
        public void Download(PLCs plcs)
        {
            App.Channel.Open(App.ConnectionType);
            try
            {
                foreach (PLC plc in plcs)
                {
                    if (plc == null || !plc.Upload) continue;
                    if (App.Abort) throw new UserInterruptException();
                    App.SetAction(plc.Name);
                    if (!App.Channel.Ping(plc.Code))
                    {
                        App.AddOutputString(string.Format("{0} ({1:X2}H): no answer", plc.Name, plc.Code));
                        continue;
                    }
                    plc.StopOS();
                    plc.StopPrograms();
                    if (plc.Settings.Upload) WriteImage(plc, plc.ConfigurationHEXFilePath);
                    if (plc.UploadField) WriteImage(plc, plc.FieldHEXFilePath);
                    if (plc.UploadPrograms) WriteImage(plc, plc.ProgramsHEXFilePath);
                    if (plc.UploadSetpoints) WriteImage(plc, plc.SetpointsHEXFilePath);
                    plc.Reset();
                    plc.DownloadDate = DateTime.Now;
                    App.AddOutputString(string.Format("{0} ({1:X2}H): {2}", plc.Name, plc.Code, DateTime.Now.ToLongTimeString()));
                }
            }
            finally
            {
                App.Channel.Close();
            }
        }

        /// <summary>Writes the controller's ADC calibration block (PLC.FarmBuffer) at the linker's FARM_BLOCK.</summary>
        public void DownloadFarmSetting(PLC plc)
        {
            Hashtable properties;
            ReadLinkerFile(plc, out properties);
            int address = Convert.ToInt32((string)properties["FARM_BLOCK"], 16);
            App.Channel.Open(App.ConnectionType);
            try
            {
                plc.StopOS();
                plc.StopPrograms();
                byte[] buffer = plc.FarmBuffer;
                App.Channel.EraseFlash(plc.Code, address / FLASH_PAGE, (buffer.Length + FLASH_PAGE - 1) / FLASH_PAGE);
                App.Channel.WriteFlash(plc.Code, address, buffer);
                plc.Reset();
            }
            finally
            {
                App.Channel.Close();
            }
        }

        // One HEX image: its records laid out from the lowest address (gaps stay 0xFF, as erased
        // flash reads), the pages it spans erased, then written.
        private void WriteImage(PLC plc, string path)
        {
            if (!File.Exists(path))
            {
                App.AddOutputString(path + ": missing");
                return;
            }
            App.AddOutputString(Path.GetFileName(path));
            INHX32 inhx = new INHX32();
            try
            {
                int start = 0, end = 0;
                if (!inhx.ReadFile(path) || !inhx.GetAddressBounds(ref start, ref end)) return;
                byte[] image = new byte[end - start + 1];
                for (int i = 0; i < image.Length; i++) image[i] = 0xFF;
                while (!inhx.EndOfFile())
                {
                    int address;
                    byte[] buffer;
                    inhx.GetBuffer(out address, out buffer);
                    Array.Copy(buffer, 0, image, address - start, buffer.Length);
                }
                int firstpage = start / FLASH_PAGE;
                App.Channel.EraseFlash(plc.Code, firstpage, end / FLASH_PAGE - firstpage + 1);
                App.Channel.WriteFlash(plc.Code, start, image);
            }
            finally
            {
                inhx.Dispose();
            }
        }
    }
}
