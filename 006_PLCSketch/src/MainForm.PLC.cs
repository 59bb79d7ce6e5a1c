/*
 * Menu handlers that run operations on the PLC the user has selected over the shared App.Channel
 * and write progress and results into the output window. Each handler opens the channel with
 * App.ConnectionType, does its work, and closes the channel in a finally block, so no operation
 * leaves the port open after it finishes or fails. The check-download handler takes one of two
 * paths. For a DDCCompact it reads raw memory areas and reports what they contain. For other PLCs
 * it compares the device's memory byte by byte with the project's generated hex files and farm
 * buffer. Any IOException is passed to App.OutputComChannelError before the failure message is
 * written.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using LorleLor;
using LorleLor.IO;
using LorleLor.Serialization;
using SelriVo.IO;
using SelriVo.IO.Drivers.Protocols;
using PLCSketch.Properties;
using PLCSketch.UI;

namespace PLCSketch
{
    public partial class MainForm : Form
    {
        #region PLC Menu
        /// <summary>
        /// Reports what is loaded on the current PLC. A DDCCompact gets a read-only report of its
        /// user, factory and firmware data, and the method returns early. Any other PLC gets its
        /// version info printed, then up to four hex files and the farm buffer compared with its
        /// memory, one OK or KO line for each.
        /// </summary>
        private void m_mnuPLCCheckDownload_Click(object sender, EventArgs ev)
        {
            //Legge la versione dal PLC e la confronta con quella del sistema
            PLC plc = GetCurrentPLC();

            #region DDCCompact
            // DDCCompact devices take a separate path. They are read through ReadFlash and
            // ReadRegister and parsed into typed areas, and no hex comparison is done.
            if (plc is DDCCompact)
            {
                try
                {
                    // Clearing the output window first means the report shows only this run.
                    App.OutputWindow.Text = "";
                    App.SetAction(App.Resources.GetString("ACTION_VERVERIFY"));
                    App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_START"), DateTime.Now.ToLongTimeString()));

                    // The channel must be open before Ping or any read. The finally block below
                    // closes it on every exit from this try.
                    App.Channel.Open(App.ConnectionType);

                    // A failed ping skips all reads and prints the not-connected message with the
                    // PLC name, code and port.
                    if (App.Channel.Ping(plc.Code))
                    {
                        byte[] userArea = new byte[0x40];       //8bit x 64
                        byte[] factoryArea = new byte[0x40];    //8bit x 64
                        byte[] firmwareReg = new byte[0x06];    //8bit x 6

                        // The && chain stops at the first read that returns false. In that case
                        // nothing after the separator lines is printed and no error message is
                        // written, because the if has no else.
                        if (
                            App.Channel.ReadFlash(Protocols.SketchProtocol, plc.Code, 0xF9C0, 0x40, ref userArea) && //lettura area dati utente
                            App.Channel.ReadFlash(Protocols.SketchProtocol, plc.Code, 0xF980, 0x40, ref factoryArea) && //lettura area dati fabbrica
                            App.Channel.ReadRegister(plc.Code, 0x000A, 0, 6, ref firmwareReg, false) //lettura registri di sistema
                            )
                        {
                            // analisi buffers
                            FactoryAreaDDCCompact factory = FactoryAreaDDCCompact.Parse(factoryArea);
                            // Each Parse turns a raw byte buffer into an object whose properties
                            // are printed below. The buffer sizes must match what the parsers
                            // expect.
                            UserAreaDDCCompact user = UserAreaDDCCompact.Parse(userArea);
                            FirmwareRegDDCCompact firmware = FirmwareRegDDCCompact.Parse(firmwareReg);

                            App.AddOutputString("------------------------------------------------------------------------------");
                            App.AddOutputString("APPLICAZIONE");
                            // The running application's own version is printed next to the version
                            // stored on the device, so the user can compare the two.
                            App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_MODULOSKETCHCURRVERSION"), Application.ProductVersion));
                            App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_MODULOSKETCHVERSION"), user.ModuloSketchVersion));
                            App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_PROGRAMVERSION"), user.ProgramVersion));
                            App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_PROGRAMDATE"), user.ProgramDate));
                            App.AddOutputString("ID:" + user.UserID);
                            App.AddOutputString("Des:" + user.Description);
                            App.AddOutputString("------------------------------------------------------------------------------");
                            App.AddOutputString("FABRICAZIONE");
                            App.AddOutputString("Factory Date :" + factory.FactoryDate);
                            App.AddOutputString("Model        :" + factory.Model);
                            App.AddOutputString("PCB Ver      :" + factory.PCBVer);
                            App.AddOutputString("Serial Number:" + factory.SerialNumber);
                            App.AddOutputString("Unique ID    :" + factory.UniqueID.ToString());
                            App.AddOutputString("------------------------------------------------------------------------------");
                            App.AddOutputString("FIRMWARE");
                            // The firmware object's ToString output is printed as is, followed by
                            // the decoded flag fields on their own lines.
                            App.AddOutputString(firmware.ToString());
                            App.AddOutputString("RTC:" + (firmware.RTC ? "Si" : "No"));
                            // Each boolean flag selects one of two fixed labels. For example,
                            // Micro4620 false prints "CPU:18F2620".
                            App.AddOutputString("CPU:" + (firmware.Micro4620 ? "18F4620" : "18F2620"));
                            App.AddOutputString("CLOCK:" + (firmware.Clock8MHZ ? "8MHz" : "40MHz"));
                            // Only Compilation values 0, 1 and 2 produce a TYPE line. Any other
                            // value prints nothing here, though the numeric DeviceType is still
                            // printed on the next line.
                            if (firmware.Compilation == 0) App.AddOutputString("TYPE:MASTER");
                            else if (firmware.Compilation == 1) App.AddOutputString("TYPE:SLAVE");
                            else if (firmware.Compilation == 2) App.AddOutputString("TYPE:STANDALONE");
                            App.AddOutputString("TYPE CODE:" + firmware.DeviceType.ToString());
                            App.AddOutputString("------------------------------------------------------------------------------");
                        }
                    }
                    else
                    {
                        App.AddOutputString(String.Format(App.Resources.GetString("UPLOAD_ERROR_PLCNOTCONNECT"), plc.Name, plc.Code, App.Channel.Port));
                    }
                }
                catch (IOException ie)
                {
                    // IOExceptions first go to the channel error reporter with the PLC for
                    // context. The generic BAD message with the time follows.
                    App.OutputComChannelError(ie, plc);

                    App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_BAD"), DateTime.Now.ToLongTimeString()));
                }
                catch
                {
                    // Every other exception only produces the BAD message, with no details.
                    App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_BAD"), DateTime.Now.ToLongTimeString()));
                }
                finally
                {
                    // The channel is closed and the status action cleared whether the read
                    // succeeded, failed or threw.
                    App.Channel.Close();

                    App.SetAction(App.Resources.GetString(""));
                }
                // Returning here keeps a DDCCompact out of the hex-file comparison below.
                return;
            }
            #endregion

            // In this path, a UserInterruptException thrown on abort, a failed memory read, and a
            // missing property are all handled by the catch blocks at the end. Each of them writes
            // the BAD line.
            try
            {
                //Estrazione su tutti i files hex 
                Uploader uploader = new Uploader(m_project);

                Hashtable properties;
                // The linker file fills properties with hex address strings. This method reads the
                // CONFIGURATIONBUFFERVERSIONS_ADDRESS and FARM_BLOCK keys from it.
                uploader.ReadLinkerFile(plc, out properties);

                // The output tab is brought forward so the progress lines are visible while the
                // loops below run.
                tab.SelectedTab = tabOutput;

                INHX32 inhx = null;

                App.OutputWindow.Text = "";
                // Abort is reset before the loops start, so a flag left set by an earlier run
                // cannot stop this one on its first record.
                App.Abort = false;
                App.SetAction(App.Resources.GetString("ACTION_VERVERIFY"));
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_START"), DateTime.Now.ToLongTimeString()));

                App.Channel.Open(App.ConnectionType);

                // All memory reads and comparisons happen only when the device answers the ping.
                // Otherwise only the not-connected line is written.
                if (App.Channel.Ping(plc.Code))
                {

                    #region Estrazione Versioni
                    int pCnfgVersions = 0;

                    // The address is stored as a hexadecimal string and parsed with base 16. For
                    // example, "1A0" becomes 416.
                    pCnfgVersions = Convert.ToInt32(((string)properties["CONFIGURATIONBUFFERVERSIONS_ADDRESS"]), 16);

                    byte[] buffer = new byte[0x20];
                    // Nine bytes are read from a fixed address. Only bytes 0 to 5 are used, for
                    // the version and date strings below.
                    byte[] buffeRTOS = new byte[9];
                    // lettura BUFFER versioni

                    if (App.Channel.ReadMemory(plc.Code, pCnfgVersions, 0x20, ref buffer) && //lettura versioni
                        App.Channel.ReadMemory(plc.Code, 0xFFF0, 0x0009, ref buffeRTOS))  //lettura Version RTOS
                    {
                        string pSketchVersion = "";
                        string pPrgDate = "";
                        string pModSkVer = "";
                        string pRTOSver = "";
                        string pseudodate = "";

                        // Byte 0 prints plainly, byte 1 prints with no padding, and byte 2 is
                        // padded to four digits. For example, bytes 2, 5 and 17 give "2.5.0017".
                        pRTOSver = String.Format("{0}.{1:0}.{2:0000}", buffeRTOS[0], buffeRTOS[1], buffeRTOS[2]);
                        // Each of bytes 3 to 5 is padded to two digits and joined with slashes.
                        // For example, a byte value of 5 prints as "05".
                        pseudodate = String.Format("{0:00}/{1:00}/{2:00}", buffeRTOS[3], buffeRTOS[4], buffeRTOS[5]);

                        // Bytes 0x10 to 0x13 of the versions buffer become four characters, each
                        // byte taken as the character with that code. They are read before the
                        // buffer is passed by reference to ParseVersionsBuffer, so the ID reflects
                        // the bytes as read from memory.
                        string checksum = new string(new char[] { (char)buffer[0x10], (char)buffer[0x11], (char)buffer[0x12], (char)buffer[0x13] });

                        // The PLC type decodes the versions buffer and fills the three strings
                        // passed by reference. They keep their empty initial values if it does not
                        // set them.
                        plc.ParseVersionsBuffer(ref buffer, ref pModSkVer, ref pPrgDate, ref pSketchVersion);

                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_MODULOSKETCHCURRVERSION"), Application.ProductVersion));
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_MODULOSKETCHVERSION"), pModSkVer));
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_PROGRAMVERSION"), pSketchVersion));
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_PROGRAMDATE"), pPrgDate));
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_RTOSVERSION"), pRTOSver));
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_RTOSDATE"), pseudodate));
                        App.AddOutputString(String.Format("ID:{0}", checksum));
                    }
                    #endregion


                    // Each hex file gets its own INHX32 instance. The instance is disposed after
                    // its comparison loop, or just before a UserInterruptException is thrown.
                    inhx = new INHX32();

                    // If ReadFile returns false, this comparison is skipped silently, with neither
                    // the OK nor the KO line.
                    if (inhx.ReadFile(plc.ConfigurationHEXFilePath))
                    {
                        // bdiff starts true and stays true only while every byte read so far
                        // matches the file, so true here means the memory matches.
                        bool bdiff = true;
                        while (!inhx.EndOfFile())
                        {
                            // DoEvents lets the form handle pending messages between records,
                            // which is the only way App.Abort can change while this loop runs on
                            // the UI thread.
                            Application.DoEvents();

                            // The abort check runs once per record, so a long record is always
                            // read and compared in full before the abort takes effect.
                            if (App.Abort)
                            {
                                inhx.Dispose();
                                throw new UserInterruptException();
                            }

                            int address;
                            byte[] bfw;

                            // GetBuffer returns the next record's start address and its data
                            // bytes. The loop ends when EndOfFile reports that no records remain.
                            inhx.GetBuffer(out address, out bfw);

                            // The read buffer has the same length as the file record, so the byte
                            // loop below can index both arrays over the same range.
                            byte[] bfr = new byte[bfw.Length];

                            // A false return from a read is turned into an IOException, so it ends
                            // the whole check through the IOException catch.
                            if (!App.Channel.ReadMemory(plc.Code, address, bfw.Length, ref bfr))
                            {
                                throw new IOException(DriverErrors.CommunicationError);
                            }

                            // Comparison stops at the first differing byte. The outer break then
                            // stops reading further records, so a KO result costs no more device
                            // reads.
                            for (int i = 0; i < bfw.Length; i++)
                            {
                                if (bfw[i] != bfr[i])
                                {
                                    bdiff = false;
                                    break;
                                }
                            }

                            if (!bdiff)
                            {
                                break;
                            }
                        }

                        // One OK or KO line is written per file, after its last compared record.
                        if (bdiff)
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_CFGBUFFER_OK"));
                        }
                        else
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_CFGBUFFER_KO"));
                        }

                        inhx.Dispose();
                    }

                    // Same read-and-compare loop as above, applied to the field hex file, with
                    // field-specific OK and KO messages.
                    inhx = new INHX32();

                    if (inhx.ReadFile(plc.FieldHEXFilePath))
                    {
                        bool bdiff = true;
                        while (!inhx.EndOfFile())
                        {
                            Application.DoEvents();

                            if (App.Abort)
                            {
                                inhx.Dispose();
                                throw new UserInterruptException();
                            }

                            int address;
                            byte[] bfw;

                            inhx.GetBuffer(out address, out bfw);

                            byte[] bfr = new byte[bfw.Length];

                            if (!App.Channel.ReadMemory(plc.Code, address, bfw.Length, ref bfr))
                            {
                                throw new IOException(DriverErrors.CommunicationError);
                            }

                            for (int i = 0; i < bfw.Length; i++)
                            {
                                if (bfw[i] != bfr[i])
                                {
                                    bdiff = false;
                                    break;
                                }
                            }

                            if (!bdiff)
                            {
                                break;
                            }
                        }

                        if (bdiff)
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_FIELDBUFFER_OK"));
                        }
                        else
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_FIELDBUFFER_KO"));
                        }

                        inhx.Dispose();
                    }

                    inhx = new INHX32();

                    // Same loop again for the programs hex file. A mismatch in an earlier file
                    // does not stop this one from being checked.
                    if (inhx.ReadFile(plc.ProgramsHEXFilePath))
                    {
                        bool bdiff = true;

                        while (!inhx.EndOfFile())
                        {
                            Application.DoEvents();

                            if (App.Abort)
                            {
                                inhx.Dispose();
                                throw new UserInterruptException();
                            }

                            int address;
                            byte[] bfw;

                            inhx.GetBuffer(out address, out bfw);

                            byte[] bfr = new byte[bfw.Length];

                            if (!App.Channel.ReadMemory(plc.Code, address, bfw.Length, ref bfr))
                            {
                                throw new IOException(DriverErrors.CommunicationError);
                            }

                            for (int i = 0; i < bfw.Length; i++)
                            {
                                if (bfw[i] != bfr[i])
                                {
                                    bdiff = false;
                                    break;
                                }
                            }

                            if (!bdiff)
                            {
                                break;
                            }
                        }

                        if (bdiff)
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_PROGRAMBUFFER_OK"));
                        }
                        else
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_PROGRAMBUFFER_KO"));
                        }

                        inhx.Dispose();
                    }

                    inhx = new INHX32();

                    // Last hex comparison, on the setpoints file, reported with the DSP buffer
                    // messages.
                    if (inhx.ReadFile(plc.SetpointsHEXFilePath))
                    {
                        bool bdiff = true;

                        while (!inhx.EndOfFile())
                        {
                            Application.DoEvents();

                            if (App.Abort)
                            {
                                inhx.Dispose();
                                throw new UserInterruptException();
                            }

                            int address;
                            byte[] bfw;

                            inhx.GetBuffer(out address, out bfw);

                            byte[] bfr = new byte[bfw.Length];

                            if (!App.Channel.ReadMemory(plc.Code, address, bfw.Length, ref bfr))
                            {
                                throw new IOException(DriverErrors.CommunicationError);
                            }

                            for (int i = 0; i < bfw.Length; i++)
                            {
                                if (bfw[i] != bfr[i])
                                {
                                    bdiff = false;
                                    break;
                                }
                            }

                            if (!bdiff)
                            {
                                break;
                            }
                        }

                        if (bdiff)
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_DSPBUFFER_OK"));
                        }
                        else
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_DSPBUFFER_KO"));
                        }

                        inhx.Dispose();
                    }


                    // The farm buffer is checked only when the linker file produced at least one
                    // property. It is compared with memory at the FARM_BLOCK address instead of
                    // with a hex file.
                    if (properties.Count > 0)
                    {
                        int address;
                        byte[] farmRead;

                        bool bdiff = true;

                        address = Convert.ToInt32((string)properties["FARM_BLOCK"], 16);

                        // The read length is taken from the PLC's in-memory FarmBuffer, so the
                        // device bytes line up index for index with the buffer they are compared
                        // against.
                        farmRead = new byte[plc.FarmBuffer.Length];

                        if (!App.Channel.ReadMemory(plc.Code, address, plc.FarmBuffer.Length, ref farmRead))
                        {
                            throw new IOException(DriverErrors.CommunicationError);
                        }

                        // Stops at the first differing byte, leaving bdiff false so the KO line is
                        // written.
                        for (int i = 0; i < plc.FarmBuffer.Length; i++)
                        {
                            if (plc.FarmBuffer[i] != farmRead[i])
                            {
                                bdiff = false;
                                break;
                            }
                        }

                        if (bdiff)
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_FARMBUFFER_OK"));
                        }
                        else
                        {
                            App.AddOutputString(App.Resources.GetString("STRING_CHECKDOWNLOAD_FARMBUFFER_KO"));
                        }
                    }

                    // The final OK line is written whenever no exception occurred, even if
                    // individual buffers reported KO.
                    App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_OK"), DateTime.Now.ToLongTimeString()));
                }
                else
                {
                    App.AddOutputString(String.Format(App.Resources.GetString("UPLOAD_ERROR_PLCNOTCONNECT"), plc.Name, plc.Code, App.Channel.Port));
                }
            }
            catch (IOException ie)
            {
                // The same error handling as the DDCCompact path: IOExceptions get the detailed
                // channel report and then the BAD line. Other exceptions, including a user abort,
                // get only the BAD line.
                App.OutputComChannelError(ie, plc);

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_BAD"), DateTime.Now.ToLongTimeString()));
            }
            catch
            {
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_CHECKDOWNLOAD_BAD"), DateTime.Now.ToLongTimeString()));
            }
            finally
            {
                // Closing in finally releases the port after an abort or a failed read as well.
                App.Channel.Close();

                App.SetAction(App.Resources.GetString(""));
            }
        }

        /// <summary>
        /// Opens the channel, asks the current PLC to reset, and reports the start and the result.
        /// Unlike check-download, it does not change the status action text.
        /// </summary>
        private void m_mnuPLCReset_Click(object sender, EventArgs ev)
        {
            PLC plc = GetCurrentPLC();

            try
            {
                tab.SelectedTab = tabOutput;

                App.OutputWindow.Text = "";
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDDC_START"), DateTime.Now.ToLongTimeString()));

                App.Channel.Open(App.ConnectionType);

                // Any exception from Reset skips the OK line and is reported by the matching catch
                // below.
                plc.Reset();

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDDC_OK"), DateTime.Now.ToLongTimeString()));
            }
            catch (IOException ie)
            {
                App.OutputComChannelError(ie, plc);

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDDC_BAD"), DateTime.Now.ToLongTimeString()));
            }
            catch
            {
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDDC_BAD"), DateTime.Now.ToLongTimeString()));
            }
            finally
            {
                App.Channel.Close();
            }
        }

        /// <summary>
        /// Reboot is called on the current PLC as a DDCWce, between the same open and close of the
        /// channel and the same start, OK or BAD reporting as reset.
        /// </summary>
        private void m_mnuPLCReboot_Click(object sender, EventArgs ev)
        {
            PLC plc = GetCurrentPLC();

            try
            {
                tab.SelectedTab = tabOutput;

                App.OutputWindow.Text = "";
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_REBOOTDDC_START"), DateTime.Now.ToLongTimeString()));

                App.Channel.Open(App.ConnectionType);

                (plc as DDCWce).Reboot();

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_REBOOTDDC_OK"), DateTime.Now.ToLongTimeString()));
            }
            catch (IOException ie)
            {
                App.OutputComChannelError(ie, plc);

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_REBOOTDDC_BAD"), DateTime.Now.ToLongTimeString()));
            }
            catch
            {
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_REBOOTDDC_BAD"), DateTime.Now.ToLongTimeString()));
            }
            finally
            {
                App.Channel.Close();
            }
        }

        /// <summary>
        /// Shows the log dialog modally for the m_currentplc field viewed as a DDCWce. No channel
        /// is opened here.
        /// </summary>
        private void m_mnuPLCGetLog_Click(object sender, EventArgs ev)
        {
            UIDDCLog uiddclog = new UIDDCLog(m_currentplc as DDCWce);
            uiddclog.ShowDialog(this);
        }

        /// <summary>
        /// Builds an empty HMI description with fixed settings and lets the current PLC fill it
        /// with its Modbus mapping.
        /// </summary>
        private void m_mnuPLCModbusMapping_Click(object sender, EventArgs ev)
        {
            HMI hmi = new HMI();

            hmi.Name = "Modbus";
            hmi.UseTele = true;
            hmi.Organization = HMI.Organizations.PLC;
            hmi.HMIType = HMI.HMITypes.Namespace;
            hmi.ExportType = HMI.ExportTypes.THIRD_PART;

            // The tree editor opens only when GenerateHMIModbusbyPLC returns true. The hmi object
            // is passed by reference, so the dialog receives whatever the PLC put into it.
            if (m_currentplc.GenerateHMIModbusbyPLC(ref hmi))
            {
                UIModifyHMITree dlg = new UIModifyHMITree(hmi, this.Project);
                dlg.ShowDialog(this);
            }
        }

        /// <summary>
        /// Stops the runtime on a DDCWce, but only after the user enters the PLC's advanced
        /// username and password.
        /// </summary>
        private void m_mnuPLCStopRuntime_Click(object sender, EventArgs ev)
        {
            PLC plc = GetCurrentPLC();

            // Any other PLC type returns without showing the login dialog.
            if (!(plc is DDCWce))
            {
                return;
            }

            RalroVio.Forms.Login login = new RalroVio.Forms.Login();

            if (login.ShowDialog(this) == DialogResult.OK)
            {
                // Both fields must match exactly. A wrong entry or a cancelled dialog returns
                // without any output or channel use.
                if (login.Password == plc.AdvancedPassword && login.Username == plc.AdvancedUsername)
                {
                    try
                    {
                        tab.SelectedTab = tabOutput;

                        App.OutputWindow.Text = "";
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_STOPRUNTIME_START"), DateTime.Now.ToLongTimeString()));

                        // The channel is opened only after the credentials pass, so a rejected
                        // login never touches the port.
                        App.Channel.Open(App.ConnectionType);

                        (plc as DDCWce).StopRuntime();

                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_STOPRUNTIME_OK"), DateTime.Now.ToLongTimeString()));
                    }
                    catch (IOException ie)
                    {
                        App.OutputComChannelError(ie, plc);

                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_STOPRUNTIME_BAD"), DateTime.Now.ToLongTimeString()));
                    }
                    catch
                    {
                        App.AddOutputString(String.Format(App.Resources.GetString("STRING_STOPRUNTIME_BAD"), DateTime.Now.ToLongTimeString()));
                    }
                    finally
                    {
                        App.Channel.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Opens the channel, calls ResetDiagnostic on the current PLC, and reports the start and
        /// the outcome in the output window. The pattern is the same as reset.
        /// </summary>
        private void m_mnuPLCResetDiagnostic_Click(object sender, EventArgs ev)
        {
            PLC plc = GetCurrentPLC();

            try
            {
                tab.SelectedTab = tabOutput;

                App.OutputWindow.Text = "";
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_START"), DateTime.Now.ToLongTimeString()));

                App.Channel.Open(App.ConnectionType);

                plc.ResetDiagnostic();

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_OK"), DateTime.Now.ToLongTimeString()));
            }
            catch (IOException ie)
            {
                App.OutputComChannelError(ie, plc);

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_BAD"), DateTime.Now.ToLongTimeString()));
            }
            catch
            {
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETDIAGNOSTIC_BAD"), DateTime.Now.ToLongTimeString()));
            }
            finally
            {
                // Closes the channel on success and on failure, matching the other handlers.
                App.Channel.Close();
            }
        }
        #endregion
    }
}
