using System;
using System.Collections;
using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Downloads the compiled HEX images to the controllers (used by MainForm.ProgramsAndDebugBar's
    /// download of one or all controllers after UploadConfigurationForm, MainForm.DebugLists's calibration
    /// ("farm") block, MainForm.PLC's check that reads the linker symbols). Each image goes to flash
    /// the way MainForm.plcmenu writes a configuration: the controller's OS and scheduler stopped,
    /// the 1024-byte pages under the image erased, the image written, the controller reset. The
    /// setpoints lie in RAM (the setpoint dialogs write them with WriteRam) and are written there.
    /// Communication errors are reported in the output window, as the other PLC commands do
    /// (the callers catch nothing). The boards' own images of a DDC Compact (UploadConfigurationBoards,
    /// UploadFieldBoards) are not written.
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
            App.Abort = false;
            App.Channel.Open(App.ConnectionType);
            try
            {
                foreach (PLC plc in plcs)
                {
                    if (plc == null || !plc.Upload) continue;
                    if (App.Abort) break;
                    App.SetAction(plc.Name);
                    try
                    {
                        if (!App.Channel.Ping(plc.Code))
                        {
                            App.AddOutputString(string.Format(App.Resources.GetString("UPLOAD_ERROR_PLCNOTCONNECT"), plc.Name, plc.Code, App.Channel.Port));
                            continue;
                        }
                        plc.StopOS();
                        plc.StopPrograms();
                        if (plc.Settings.Upload) WriteImage(plc, plc.ConfigurationHEXFilePath, true);
                        if (plc.UploadField) WriteImage(plc, plc.FieldHEXFilePath, true);
                        if (plc.UploadPrograms) WriteImage(plc, plc.ProgramsHEXFilePath, true);
                        if (plc.UploadSetpoints) WriteImage(plc, plc.SetpointsHEXFilePath, false);
                        plc.Reset();
                        plc.DownloadDate = DateTime.Now;
                        App.AddOutputString(string.Format("{0} ({1:X2}H): {2} {3}", plc.Name, plc.Code, App.Resources.GetString("UPLOAD_SUCCEDEED"), DateTime.Now.ToLongTimeString()));
                    }
                    catch (LorleLor.IO.IOException e)
                    {
                        App.OutputComChannelError(e, plc);
                        App.AddOutputString(string.Format("{0} ({1:X2}H): {2}", plc.Name, plc.Code, App.Resources.GetString("UPLOAD_FAILED")));
                    }
                    catch (UserInterruptException)
                    {
                        App.AddOutputString(string.Format("{0} ({1:X2}H): {2}", plc.Name, plc.Code, App.Resources.GetString("UPLOAD_FAILED")));
                        break;
                    }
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
                App.AddOutputString(string.Format("{0} ({1:X2}H): FARM_BLOCK {2}", plc.Name, plc.Code, App.Resources.GetString("UPLOAD_SUCCEDEED")));
            }
            catch (LorleLor.IO.IOException e)
            {
                App.OutputComChannelError(e, plc);
                App.AddOutputString(string.Format("{0} ({1:X2}H): FARM_BLOCK {2}", plc.Name, plc.Code, App.Resources.GetString("UPLOAD_FAILED")));
            }
            finally
            {
                App.Channel.Close();
            }
        }

        // One HEX image: to flash, the pages it spans erased first; to RAM as it is. Each run of
        // contiguous records is written as one block.
        private void WriteImage(PLC plc, string path, bool flash)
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
                if (!inhx.ReadFile(path) || !inhx.GetAddressBounds(ref start, ref end) || end < start) return;
                if (flash) App.Channel.EraseFlash(plc.Code, start / FLASH_PAGE, end / FLASH_PAGE - start / FLASH_PAGE + 1);
                int address;
                byte[] buffer;
                while (inhx.GetBufferExtended(out address, out buffer))
                {
                    if (App.Abort) throw new UserInterruptException();
                    if (flash) App.Channel.WriteFlash(plc.Code, address, buffer);
                    else App.Channel.WriteRam(plc.Code, address, buffer);
                }
            }
            finally
            {
                inhx.Dispose();
            }
        }
    }
}
