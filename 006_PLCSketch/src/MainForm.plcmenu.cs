using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Windows.Forms.Integration;

using System.Windows.Controls;
using System.Windows.Threading;

using LorleLor;
using LorleLor.IO;
using LorleLor.Protocols;

using RalroVio.Controls;

using SelriVo.IO;
using SelriVo.Designer;

using PLCSketch.UI;
using SelriVo.Icons;

namespace PLCSketch
{
    partial class MainForm
    {
        private void m_mnuPLCModifyCode_Click(object sender, EventArgs ev)
        {
            // Get Current PLC
            PLC plc = m_currentplc;

            // Question
            if (MessageBox.Show(string.Format(
                        App.Resources.GetString("QUESTION_PLC_CHANGECODE"),
                        plc.Name, plc.Code),
                        App.Resources.GetString("MESSAGE_CAPTION_PLC_CHANGECODE"),
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                try
                {
                    // Set Wait
                    this.Cursor = Cursors.WaitCursor;

                    // Output
                    tab.SelectedTab = tabOutput;
                    // The output window is cleared so it shows only this run's log.
                    App.OutputWindow.Text = "";

                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_CHANGECODE_START"),
                        DateTime.Now.ToLongTimeString()));

                    // Open Channel
                    App.Channel.Open(App.ConnectionType);

                    // Search the new code

                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_CHANGECODE_CODESEARCHING"),
                        DateTime.Now.ToLongTimeString()));

                    // The address to try first depends on the concrete PLC type. For a
                    // StandAlonePLC it is bit 0 combined with the first board's slot mask.
                    byte deviceaddress;

                    // Is StandAlonePLC ?
                    if (plc is StandAlonePLC)
                    {
                        // Yes

                        deviceaddress = (byte)(1 | (plc.Boards.boardslist[0] as BoardBase).SlotMask);
                    }

                    // Is DDCCompact ?
                    else if (plc is DDCCompact)
                    {
                        // Yes

                        deviceaddress = 9;
                    }

                    // Is ContollerPLC ?
                    else
                    {
                        // Yes

                        deviceaddress = 254;
                    }

                    // Try with last written
                    App.SetAction(string.Format(App.Resources.GetString("ACTION_SEARCHING_CODE"), deviceaddress));

                    // The first ping goes to the address worked out for this kind of PLC. The full
                    // bus scan only runs if that address does not answer.
                    if (!App.Channel.Ping(deviceaddress))
                    {
                        // Wait
                        System.Threading.Thread.Sleep(150);
                        
                        // Zero is the "nothing found" marker that is tested after the loop. It
                        // also covers the case where the loop ends without any ping answering.
                        deviceaddress = 0;
                        // Abort is cleared before the scan. Otherwise a stale request from an
                        // earlier operation would stop the scan at its first step.
                        App.Abort = false;

                        // The scan runs from address 1 up to limit - 1. That is 1..251 in general
                        // and 1..126 for a StandAlonePLC. Address 0 is never probed, because 0
                        // means "not found" below.
                        int limit = 252;
                        if (plc is StandAlonePLC)
                        {
                            limit = 127;
                        }

                        for (int code = 1; code < limit; code++)
                        {
                            App.SetAction(string.Format(App.Resources.GetString("ACTION_SEARCHING_CODE"), code));

                            // This pumps the message loop so the UI can repaint and an abort
                            // request can set App.Abort while the scan runs on the UI thread.
                            Application.DoEvents();
  
                            // An abort clears the found address, so the code below reports failure
                            // and writes nothing.
                            if (App.Abort)
                            {
                                deviceaddress = 0;
                                break;
                            }                         

                            if (App.Channel.Ping((byte)code))
                            {
                                deviceaddress = (byte)code;
                                break;
                            }

                            // Wait
                            System.Threading.Thread.Sleep(50);
                        }
                    }
                    App.SetAction("");

                    // Has found a device ?
                    if (deviceaddress != 0)
                    {
                        // Yes
                        // If is a standalone plc

                        // Is StandAlonePLC ?
                        if (plc is StandAlonePLC)
                        {
                            // Yes
                            // Set Code (in RAM and write in EEPROM)

                            App.AddOutputString(string.Format(
                                App.Resources.GetString("STRING_CHANGECODE_ACTUALCODE"),
                                DateTime.Now.ToLongTimeString(), deviceaddress));

                            // LastWrittenCode first records the address the device really answered
                            // on. It is moved to plc.Code only after a reset succeeds, so a failed
                            // write leaves the found address on record.
                            plc.LastWrittenCode = deviceaddress;

                            // Initialize Buffer
                            int coreeepromaddress = (plc as StandAlonePLC).COREEEPROMBUFFER_ADDRESS;
                            int coreeepromlen = (plc as StandAlonePLC).COREEEPROMBUFFER_LEN;
                            byte[] rtconfigurationbuffer = new byte[coreeepromlen];

                            // Read Flash block
                            App.Channel.ReadBoardMappedEEPROM(deviceaddress, (uint)coreeepromaddress, coreeepromlen, ref rtconfigurationbuffer);

                            // Check CRC
                            ushort calculatedcrc = Modbus.CRC16(rtconfigurationbuffer, rtconfigurationbuffer.Length - 2);
                            // The stored CRC sits in the last two bytes, low byte first, and
                            // covers every byte before them. For example, if the last two bytes
                            // are 0x34 and 0x12, the stored CRC is 0x1234. A mismatch sends the
                            // code to the branch that rebuilds the whole buffer instead of
                            // patching it.
                            ushort eepromcrc = (ushort)(rtconfigurationbuffer[coreeepromlen - 2] | (rtconfigurationbuffer[coreeepromlen - 1] << 8));

                            // Is ok ?
                            if (calculatedcrc == eepromcrc)
                            {
                                // Yes

                                // Check If there is the selector

                                // Has Selector jumiper ?
                                if ((rtconfigurationbuffer[0] & 1) == 1)
                                {
                                    // Yes, has code selector jumper

                                    // Question
                                    if (MessageBox.Show(string.Format(
                                                App.Resources.GetString("QUESTION_PLC_SELECTORCODE"),
                                                plc.Name, plc.Code),
                                                App.Resources.GetString("MESSAGE_CAPTION_PLC_CHANGECODE"),
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No) 
                                    {
                                        App.AddOutputString(string.Format(
                                            App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                            DateTime.Now.ToLongTimeString()));

                                        // Reset cursor
                                        this.Cursor = Cursors.Arrow;

                                        // Set Action
                                        App.SetAction("");

                                        App.Channel.Close();

                                        // The finally block still runs after this return, so the
                                        // cursor, the action text and the channel are reset there
                                        // as well.
                                        return;
                                    }
                                }

                                // Set Code Buffer
                                rtconfigurationbuffer[(plc as StandAlonePLC).COREEEPROMBUFFER_CODEOFFSET] = plc.Code;
                                (((plc as StandAlonePLC).Boards.boardslist[0]) as BoardBase).CodeBySelector = false;
                                // Clearing bit 0 makes this buffer match the CodeBySelector =
                                // false set on the board just above. Bit 0 is the same bit tested
                                // earlier to find the selector jumper.
                                rtconfigurationbuffer[0] &= unchecked((byte)~(1 << 0));

                                // Calculate CRC
                                calculatedcrc = Modbus.CRC16(rtconfigurationbuffer,
                                    rtconfigurationbuffer.Length - 2);

                                // Modify CRC
                                rtconfigurationbuffer[rtconfigurationbuffer.Length - 2] = (byte)(calculatedcrc & 0xff);
                                // The new CRC is stored low byte first, the same order it was read
                                // in. For example, 0xABCD becomes 0xCD and then 0xAB. It must be
                                // computed after every data byte has been changed, or the device
                                // will see a bad CRC on the next read.
                                rtconfigurationbuffer[rtconfigurationbuffer.Length - 1] = (byte)((calculatedcrc & 0xff00) >> 8);

                                App.AddOutputString("Stop RTOS....");
                                // The OS and the program scheduler are stopped before the
                                // configuration block is overwritten. The reset that follows
                                // restarts the device with the new code.
                                plc.StopOS();

                                App.AddOutputString("Stop Scheduler....");
                                plc.StopPrograms();

                                // Write in Flash
                                App.Channel.WriteFlash(deviceaddress, coreeepromaddress,
                                    rtconfigurationbuffer);

                                App.AddOutputString("Reset....");
                                // Reset
                                if (plc.Reset())
                                {
                                    // This is reached only after a successful reset, so from here
                                    // on LastWrittenCode is the new code.
                                    plc.LastWrittenCode = plc.Code;

                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_OK"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                        DateTime.Now.ToLongTimeString()));
                                }                              
                            }
                            else
                            {
                                
                                // No
                                //  Build New Configuration buffer and Write

                                rtconfigurationbuffer = (plc as StandAlonePLC).GetCoreBuffer();

                                // Set Configuration Buffer
                                rtconfigurationbuffer[1] = plc.Code;

                                // Calculate CRC
                                calculatedcrc = Modbus.CRC16(rtconfigurationbuffer,
                                    rtconfigurationbuffer.Length - 2);

                                // Modify CRC
                                rtconfigurationbuffer[rtconfigurationbuffer.Length - 2] = (byte)(calculatedcrc & 0xff);
                                rtconfigurationbuffer[rtconfigurationbuffer.Length - 1] = (byte)((calculatedcrc & 0xff00) >> 8);

                                App.AddOutputString("Stop RTOS....");
                                plc.StopOS();

                                App.AddOutputString("Stop Scheduler....");
                                plc.StopPrograms();

                                // Write
                                App.Channel.WriteFlash(deviceaddress, coreeepromaddress,
                                    rtconfigurationbuffer);

                                App.AddOutputString("Reset....");
                                // Reset
                                if (plc.Reset())
                                {
                                    plc.LastWrittenCode = plc.Code;

                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_OK"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                        DateTime.Now.ToLongTimeString()));
                                }   
                            }
                        }
                        else if (plc is DDCCompact)
                        {
                            // Yes
                            // Set Code (in RAM and write EEPROM)

                            App.AddOutputString(string.Format(
                                App.Resources.GetString("STRING_CHANGECODE_ACTUALCODE"),
                                DateTime.Now.ToLongTimeString(), deviceaddress));

                            plc.LastWrittenCode = deviceaddress;

                            // Read Block
                            SmartBoard devicesmartboard = (((plc as DDCCompact).Boards.boardslist[0]) as SmartBoard);

                            byte[] configdevicebuffer = new byte[devicesmartboard.ConfigDeviceBuffer.Length];

                            // The whole configuration block is read, changed and written back as a
                            // single unit. If the read fails, the exception below is caught by the
                            // general catch and the run is reported as failed.
                            if (App.Channel.ReadRegisterSS(deviceaddress, 31,
                                devicesmartboard.ConfigDeviceBuffer.Length, ref configdevicebuffer, true))
                            {
                                // OK, read

                                // Set code in buffer
                                if ((plc as DDCCompact).IsMaster())
                                {
                                    // Where the code lives in the block depends on whether the
                                    // device is a master: position 20 for a master, position 1
                                    // otherwise.
                                    configdevicebuffer[20] = plc.Code;
                                }
                                else
                                {
                                    configdevicebuffer[1] = plc.Code;
                                }

                                // Calculate CRC
                                ushort calculatedcrc = Modbus.CRC16(configdevicebuffer, configdevicebuffer.Length - 2);

                                // Apply new crc
                                configdevicebuffer[configdevicebuffer.Length - 2] = (byte)(calculatedcrc & 0xff);
                                // The CRC is rebuilt over everything except the last two bytes,
                                // after the code byte has changed, and stored low byte first.
                                configdevicebuffer[configdevicebuffer.Length - 1] = (byte)((calculatedcrc & 0xff00) >> 8);

                                // Write block
                                App.Channel.WriteRegisterSS(deviceaddress, 31, configdevicebuffer, true);

                                // Reset
                                App.AddOutputString("Reset....");
                                // The reset is addressed with both the address the device answered
                                // on and the new code.
                                if (DDCCompact.ResetByCode(deviceaddress, plc.Code))
                                {
                                    plc.LastWrittenCode = plc.Code;

                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_OK"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                            }
                            else
                            {
                                // This exception is thrown so that control goes to the general
                                // catch, which reports the failure and closes the channel in
                                // finally.
                                throw new Exception();
                            }
                            
                        }
                        else if (plc is DDCWce)
                        {
                            // Yes
                            // Set Code (in RAM and write EEPROM)

                           App.AddOutputString(string.Format(
                                App.Resources.GetString("STRING_CHANGECODE_ACTUALCODE"),
                                DateTime.Now.ToLongTimeString(), deviceaddress));

                            plc.LastWrittenCode = deviceaddress;

                            Compiler compiler = new Compiler();
                            byte[] buffer;

                            // Write First page

                            // Initialize Buffer
                            int flashlen = (plc as DDCWce).SIZE_RTCONFIGURATIONBUFFER;
                            int flashaddress = (plc as DDCWce).ADDRESS_RTCONFIGURATIONBUFFER;
                            byte[] rtconfigurationbuffer = new byte[flashlen];

                            // Read Flash block
                            App.Channel.ReadMemory(deviceaddress, flashaddress, flashlen, ref rtconfigurationbuffer);

                            // Check CRC
                            ushort calculatedcrc = Modbus.CRC16(rtconfigurationbuffer, rtconfigurationbuffer.Length - 2);
                            // The CRC is kept in the final two bytes, low byte first, the same
                            // layout used for the other device kinds.
                            ushort flashcrc = (ushort)(rtconfigurationbuffer[flashlen - 2] | (rtconfigurationbuffer[flashlen - 1] << 8));

                            // Is CRC ok ?
                            if (calculatedcrc == flashcrc)
                            {
                                // Yes

                                // Check if it has already the code

                                if (rtconfigurationbuffer[12] != plc.Code)
                                {
                                    // No
                                    // Update

                                    // Update Code
                                    plc.Settings.Kernel.Code = plc.Code;
                                    // The project setting and the device buffer are both updated,
                                    // so the kernel settings stay in step with what is written.
                                    rtconfigurationbuffer[12] = plc.Code;

                                    // Update CRC
                                    calculatedcrc = Modbus.CRC16(rtconfigurationbuffer, rtconfigurationbuffer.Length - 2);

                                    rtconfigurationbuffer[rtconfigurationbuffer.Length - 2] = (byte)(calculatedcrc & 0xff);
                                    rtconfigurationbuffer[rtconfigurationbuffer.Length - 1] = (byte)((calculatedcrc & 0xff00) >> 8);

                                    App.AddOutputString("Stop RTOS....");
                                    plc.StopOS();

                                    App.AddOutputString("Stop Scheduler....");
                                    plc.StopPrograms();

                                    // Write In Flash
                                    App.Channel.WriteFlash(deviceaddress, 
                                        flashaddress,
                                        rtconfigurationbuffer);

                                   
                                    // Reset
                                    App.AddOutputString("Reset....");
                                    // Nothing is written when the device already has the code. The
                                    // "already has code" message is shown instead.
                                    if (plc.Reset())
                                    {
                                        plc.LastWrittenCode = plc.Code;

                                        App.AddOutputString(string.Format(
                                             App.Resources.GetString("STRING_CHANGECODE_OK"),
                                            DateTime.Now.ToLongTimeString()));
                                    }
                                    else
                                    {
                                        App.AddOutputString(string.Format(
                                             App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                            DateTime.Now.ToLongTimeString()));
                                    }
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_ALREADYHASCODE"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                            }
                            else
                            {
                                // No
                                // Write resources and config
                                // Erase All pages (1 page of core + 1 page of configuration)

                                // Update code
                                plc.Settings.Kernel.Code = plc.Code;

                                //Build buffer 
                                compiler.FillConfigurationBuffer(plc, out buffer);

                                // When the CRC check fails, the block read from the device is
                                // discarded and a complete configuration buffer is built from the
                                // project.
                                App.AddOutputString("Stop RTOS....");
                                plc.StopOS();

                                App.AddOutputString("Stop Scheduler....");
                                plc.StopPrograms();

                                // Erase
                                App.Channel.EraseFlash(deviceaddress,
                                    flashaddress / 1024,
                                    buffer.Length / 1024);

                                // Write
                                App.Channel.WriteFlash(deviceaddress,
                                    flashaddress, buffer);


                                // Reset
                                App.AddOutputString("Reset....");
                                if (plc.Reset())
                                {
                                    plc.LastWrittenCode = plc.Code;

                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_OK"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                        DateTime.Now.ToLongTimeString()));
                                }          
                            }
                        }
                        else
                        {
                            // Is StandAloneRegulator
                            // StandAloneMiniRegulator, DDCRegulator, DDCMiniRegulator

                            // Yes
                            // Set Code (in RAM and write EEPROM)

                            App.AddOutputString(string.Format(
                                App.Resources.GetString("STRING_CHANGECODE_ACTUALCODE"),
                                DateTime.Now.ToLongTimeString(), deviceaddress));

                            plc.LastWrittenCode = deviceaddress;

                            // Get linkers symbols

                            string symbolname;
                            Compiler compiler = new Compiler();
                            byte[] buffer;

                            // Read Linker file
                            System.Collections.Hashtable thesymbols;

                            // The linker symbol table supplies the flash address of
                            // CONFIGURATION_BLOCK as a hexadecimal string.
                            compiler.ReadLinkerFile(plc, out thesymbols);
                            compiler.Symbols = thesymbols;

                            // Write First page

                            // Initialize Buffer
                            int flashlen = 1024;
                            // Get config address
                            symbolname = "CONFIGURATION_BLOCK";
                            // If the symbol is missing, flashaddress stays 0.
                            int flashaddress = 0;
                            if(thesymbols.Contains(symbolname)) {
                                // The symbol value is parsed as base 16. For example, "2400" gives
                                // 0x2400 = 9216.
                                flashaddress = Convert.ToInt32((string)thesymbols[symbolname], 16);
                            }

                            byte[] rtconfigurationbuffer = new byte[flashlen];

                            // Read Flash block
                            App.Channel.ReadMemory(deviceaddress, flashaddress, flashlen, ref rtconfigurationbuffer);
                            
                            // Check CRC
                            ushort calculatedcrc = Modbus.CRC16(rtconfigurationbuffer, rtconfigurationbuffer.Length - 2);
                            ushort flashcrc = (ushort)(rtconfigurationbuffer[flashlen - 2] | (rtconfigurationbuffer[flashlen-1] << 8));

                          
                            // Is CRC ok ?
                            if (calculatedcrc == flashcrc)
                            {
                                // Yes

                                // Check if it has already the code

                                if (rtconfigurationbuffer[0] != plc.Code)
                                {
                                    // No
                                    // Update

                                    // Update Code
                                    plc.Settings.Kernel.Code = plc.Code;
                                    // For these devices the code is the first byte of the
                                    // configuration block.
                                    rtconfigurationbuffer[0] = plc.Code;

                                    // Update CRC
                                    calculatedcrc = Modbus.CRC16(rtconfigurationbuffer, rtconfigurationbuffer.Length - 2);

                                    rtconfigurationbuffer[rtconfigurationbuffer.Length - 2] = (byte)(calculatedcrc & 0xff);
                                    rtconfigurationbuffer[rtconfigurationbuffer.Length - 1] = (byte)((calculatedcrc & 0xff00) >> 8);

                                    App.AddOutputString("Stop RTOS....");
                                    // Flash is erased in 1024-byte pages. An address of 0x2400
                                    // gives page 9, and a 1024-byte buffer gives one page. The
                                    // erase must come before the write.
                                    plc.StopOS();

                                    App.AddOutputString("Stop Scheduler....");
                                    plc.StopPrograms();

                                    // Erase Flash
                                    App.Channel.EraseFlash(deviceaddress,
                                        flashaddress / 1024,
                                        rtconfigurationbuffer.Length / 1024);
                                    // Write In Flash
                                    App.Channel.WriteFlash(deviceaddress, 
                                        flashaddress,
                                        rtconfigurationbuffer);

                                    // Reset
                                    App.AddOutputString("Reset....");
                                    if (plc.Reset())
                                    {
                                        plc.LastWrittenCode = plc.Code;

                                        App.AddOutputString(string.Format(
                                             App.Resources.GetString("STRING_CHANGECODE_OK"),
                                            DateTime.Now.ToLongTimeString()));
                                    }
                                    else
                                    {
                                        App.AddOutputString(string.Format(
                                             App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                            DateTime.Now.ToLongTimeString()));
                                    }
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_ALREADYHASCODE"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                            }
                            else
                            {
                                // No
                                // Write resources and config
                                // Erase All pages (1 page of core + 1 page of configuration)

                                // Update code
                                plc.Settings.Kernel.Code = plc.Code;

                                //Build buffer 
                                compiler.FillConfigurationBuffer(plc, out buffer);

                                // The rebuilt buffer decides how many pages are erased:
                                // buffer.Length / 1024, rounded down.
                                App.AddOutputString("Stop RTOS....");
                                plc.StopOS();

                                App.AddOutputString("Stop Scheduler....");
                                plc.StopPrograms();

                                // Erase
                                App.Channel.EraseFlash(deviceaddress,
                                    flashaddress / 1024,
                                    buffer.Length / 1024);

                                // Write
                                App.Channel.WriteFlash(deviceaddress,
                                    flashaddress, buffer);

                                // Reset
                                App.AddOutputString("Reset....");
                                if (plc.Reset())
                                {
                                    plc.LastWrittenCode = plc.Code;

                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_OK"),
                                        DateTime.Now.ToLongTimeString()));
                                }
                                else
                                {
                                    App.AddOutputString(string.Format(
                                         App.Resources.GetString("STRING_CHANGECODE_BAD"),
                                        DateTime.Now.ToLongTimeString()));
                                }          
                            }
                        }
                      }
                    else
                    {
                        // This branch runs when no address answered or the scan was aborted.
                        App.AddOutputString(string.Format(
                            App.Resources.GetString("STRING_CHANGECODE_BAD"),
                            DateTime.Now.ToLongTimeString()));
                    }
                }
                catch (LorleLor.IO.IOException el)
                {
                    // Error

                    // Visualize Errors
                    App.OutputComChannelError(el, plc);

                    // Communication errors are reported in detail first, and then the overall
                    // failure is logged.
                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_CHANGECODE_BAD"),
                        DateTime.Now.ToLongTimeString()));
                }
                catch
                {
                    // Error
                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_RUN_BAD"),
                        DateTime.Now.ToLongTimeString()));
                }
                finally
                {
                    // Reset cursor
                    this.Cursor = Cursors.Arrow;

                    // Set Action
                    App.SetAction("");

                    // The channel opened at the start is always closed here, whatever path the
                    // method took.
                    App.Channel.Close();
                }
            }
            
          }

        private void m_mnuPLCModify_Click(object sender, EventArgs ev) {
            // Try to Get Current PLC
            PLC plc = GetCurrentPLC();

            // Get modify form
            UIModifyPLC uimodifyplc = new UIModifyPLC(plc, true);

            if (uimodifyplc.ShowDialog(this) == DialogResult.OK) {
                // Iterate for search programs node
                if (this.trwExplorer.Nodes.Count > 0) {
                    // Only the direct children of the first root node are searched, and the search
                    // stops at the first node bound to this PLC.
                    foreach (TreeNode child in this.trwExplorer.Nodes[0].Nodes) {
                        if (child is PLCNode && (child as PLCNode).Tag == plc) {
                            // The label shows the code as two lowercase hex digits. For example,
                            // code 10 gives "(0aH) " followed by the name.
                            child.Text = string.Format("({0:x2}H) ", plc.Code) + plc.Name;
                            break;
                        }
                    }
                }

                // Refill
                RefillPLC();

                // Refill allarm
                RefillTeleAllarm();
            }
        }

        private void m_mnuPLCSetClock_Click(object sender, EventArgs ev) {
            // isopen remembers whether the channel was already open. If it was, this method
            // neither opens nor closes it.
            bool isopen = false;

            // Try to Get Current PLC
            PLC plc = GetCurrentPLC();

            // With no current PLC there is nothing to set, so the method returns quietly.
            if (plc == null) {
                return;
            }

            try {
                // Get set calendar form
                UISetClock uisetclock = new UISetClock(plc);

                // The dialog may return Abort to mean the clock could not be set.
                DialogResult result = uisetclock.ShowDialog();

                // Check if communication channel is open
                isopen = App.Channel.IsOpen;

                if (result == DialogResult.OK) {
                    App.OutputWindow.Text = "";

                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_SETCLOCK_START"),
                        DateTime.Now.ToLongTimeString()));

                    // Open Channel
                    if (!isopen) {
                        App.Channel.Open(App.ConnectionType);
                    }

                    // Lock
                    if(isopen)
                        System.Threading.Monitor.Enter(DebugSemaphore);

                    try {
                        // The matching Exit below runs even if this call throws.
                        plc.SetClock(uisetclock.DateTime);
                    }
                    finally {
                        // Unlock
                        if(isopen)
                            System.Threading.Monitor.Exit(DebugSemaphore);
                    }

                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_SETCLOCK_OK"),
                        DateTime.Now.ToLongTimeString()));
                }
                else if (result == DialogResult.Abort) {
                    App.AddOutputString(string.Format(
                        App.Resources.GetString("STRING_SETCLOCK_ERROR"),
                        DateTime.Now.ToLongTimeString()));
                }
            }
            catch (LorleLor.IO.IOException e) {
                // Error

                // Visualize Errors
                App.OutputComChannelError(e, plc);
            }
            catch {
                // Error
                App.AddOutputString(string.Format(
                    App.Resources.GetString("STRING_SETCLOCK_BAD"),
                    DateTime.Now.ToLongTimeString()));
            }
            finally {
                // Close Channel
                if (!isopen) {
                    // The channel is closed only if this method opened it, so an existing session
                    // stays open.
                    App.Channel.Close();
                }
            }
        }

        private void m_mnuHelpGuide_Click(object sender, EventArgs e) {
            Help.ShowHelp(this, help.HelpNamespace);
        }

        private void m_mnuHelpIndex_Click(object sender, EventArgs e) {
            Help.ShowHelpIndex(this, help.HelpNamespace);
        }

        private void m_mnuProgramRename_Click(object sender, EventArgs e) {
            // Get program node
            if (trwExplorer.SelectedNode is ProgramNode) {
                // Get Program
                Program program = (trwExplorer.SelectedNode as ProgramNode).Tag;

                // Check if file name exists
                FileInfo fileinfo = new FileInfo(program.FileName);

                // Exists ?
                if (fileinfo.Exists) {
                    // Yes
                    // Get window for input the name
                    Rename rename = new Rename(program.Name);

                    if (rename.ShowDialog(this) == DialogResult.OK) {
                        // Create new program with new file name
                        Program newprogram = new Program();

                        newprogram.PLC = program.PLC;
                        // The new program gets the PLC first and then the name, since its FileName
                        // is derived from them.
                        newprogram.Name = rename.txtName.Text;

                        // Check if it already exists
                        FileInfo newfileinfo = new FileInfo(newprogram.FileName);

                        // No
                        if (!newfileinfo.Exists) {
                            // Copy old to new and delete old program
                            fileinfo.CopyTo(newfileinfo.FullName, true);
                            // The copy is made before the old file is deleted, so a failed copy
                            // never loses the original.
                            fileinfo.Delete();

                            // Change name in tree
                            (trwExplorer.SelectedNode as ProgramNode).Text = newprogram.Name;

                            // Change Name in plc
                            int index = program.PLC.ProgramsFile.IndexOf(program.Name);

                            // Inserting the new name before removing the old one keeps the program
                            // in the same position in ProgramsFile.
                            program.PLC.ProgramsFile.Insert(index, newprogram.Name);
                            program.PLC.ProgramsFile.Remove(program.Name);

                            // Change in object
                            program.Name = newprogram.Name;

                            // Resave 
                            program.Save();
                            // The program file and the project are both saved, so the project list
                            // and the file on disk agree.
                            SaveOnlyProject();

                            // Rename open windows
                            foreach (Form formwindow in MdiChildren) {
                                if (formwindow is UIFBDProgram) {
                                    if ((formwindow as UIFBDProgram).Program.Name == program.Name) {
                                        // Open editor windows are matched by name after the
                                        // rename, so the title shows the new name.
                                        formwindow.Text = program.Name;
                                    }
                                }
                            }
                        }
                        else {
                            // Yes, Already exists
                            MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTRENAMEPROGRAM_ALREADYEXISTS"),
                                App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"),
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
                else {
                    // No, the program not exists, remove it

                    // Find plc

                    PLC plc = GetCurrentPLC();
                    // A program whose file is gone is dropped from the PLC lists. The same index
                    // is removed from both lists to keep them parallel.
                    int index = plc.ProgramsFile.IndexOf(program.Name);

                    plc.ProgramsFile.RemoveAt(index);
                    plc.ProgramsFileTypes.RemoveAt(index);

                    // Report to user
                    MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTRENAMEPROGRAM_NOTEXISTS"),
                        App.Resources.GetString("MESSAGE_CAPTION_PROGRAM"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void m_mnuProgramCopy_Click(object sender, EventArgs e) {


        }

        private void m_mnuProgramProperties_Click(object sender, EventArgs e) {
            // Get program node
            if (trwExplorer.SelectedNode is ProgramNode) {
                // Get Program
                Program program = (trwExplorer.SelectedNode as ProgramNode).Tag;

                // Create Modify window
                UIProgramProperties modify = new UIProgramProperties(program);

                if (modify.ShowDialog() == DialogResult.OK) {
                    // Change Image
                    trwExplorer.SelectedNode.ImageIndex = program.GetExplorerImage();
                    // The selected image is kept the same as the normal image, so the icon does
                    // not change when the node is selected.
                    trwExplorer.SelectedNode.SelectedImageIndex = trwExplorer.SelectedNode.ImageIndex;

                    // Save Program
                    program.Save();

                    // Check Cycle time
                    GetCurrentPLC() .CheckProgramsCycles();
                }
            }
        }

        private void m_mnuProgramDelete_Click(object sender, EventArgs e) {
            // Get program node
            if (trwExplorer.SelectedNode is ProgramNode) {
                // Get Program
                Program program = (trwExplorer.SelectedNode as ProgramNode).Tag;

                if (MessageBox.Show(string.Format(
                    App.Resources.GetString("QUESTION_DELETEPROGRAM"), program.Name),
                    App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) == DialogResult.Yes) {
                    // Delete Program Saved in file system

                    FileInfo fileinfo = new FileInfo(program.FileName);

                    try {
                        // A file that is already missing is not treated as an error. The program
                        // is still removed from the tree and from the PLC.
                        if (fileinfo.Exists) {
                            fileinfo.Delete();
                        }

                        // Remove from tree
                        trwExplorer.SelectedNode.Remove();

                        // Remove from plc
                        program.PLC.RemoveProgram(program);

                        // Save Project
                        SaveOnlyProject();
                        // Save PLC
                        program.PLC.Save();

                        // Remove from window
                        foreach (Form formwindow in MdiChildren) {
                            if (formwindow is UIFBDProgram) {
                                // Editor windows are matched by program name and closed without
                                // prompting.
                                if ((formwindow as UIFBDProgram).Program.Name == program.Name) {
                                    (formwindow as UIFBDProgram).CloseAnyway();
                                }
                            }
                        }
                    }
                    catch {
                        // Report to user
                        MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTDELETEPROGRAM"),
                        App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
        }

        private void m_mnuProgramExclude_Click(object sender, EventArgs e) {
            // Get program node
            if (trwExplorer.SelectedNode is ProgramNode) {
                // Get Program
                Program program = (trwExplorer.SelectedNode as ProgramNode).Tag;

                if (MessageBox.Show(string.Format(
                    App.Resources.GetString("QUESTION_EXCLUDEPROGRAM"), program.Name),
                    App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question) == DialogResult.Yes) {
                    // Remove from tree
                    trwExplorer.SelectedNode.Remove();

                    // Remove from plc
                    program.PLC.RemoveProgram(program);

                    // Save Project
                    SaveProject();

                    // Remove from window
                    foreach (Form formwindow in MdiChildren) {
                        // Excluding removes the program from the project but leaves its file on
                        // disk.
                        if (formwindow is UIFBDProgram) {
                            if ((formwindow as UIFBDProgram).Program.Name == program.Name) {
                                (formwindow as UIFBDProgram).CloseAnyway();
                            }
                        }
                    }
                }
            }
        }

        private void CreateLibrary() {
            Library.CreateLibrary();
        }

        /// <summary>
        /// Init Drop for modules in library
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event args</param>
        private void trwLibrary_MouseMove(object sender, MouseEventArgs e) {
            // A drag starts only while the left button is held on a selected node.
            if (e.Button == MouseButtons.Left && (trwLibrary.SelectedNode != null)) {
                // Is Module ?
                if (trwLibrary.SelectedNode is ModuleNode) {
                    // Yes, Set For Editor compatibility (for perfomance reasons)
                    RalroVio.Controls.FBD.m_compatiblecopysource = m_compatiblecopysource;

                    // The editor compatibility source is set before the drag begins. The module
                    // itself travels as the payload.
                    DataObject d = new DataObject();
                    d.SetData((trwLibrary.SelectedNode as ModuleNode).Tag);

                    trwLibrary.DoDragDrop(d, DragDropEffects.All);
                }
            }
        }

        /// <summary>
        /// Drag Drop for Tele
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event args</param>
        private void trwTele_MouseMove(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Left && (trwTele.SelectedNode != null)) {
                // Is Node ?
                if (trwTele.SelectedNode.Tag is HMINode) {
                    HMINode node = (trwTele.SelectedNode.Tag as HMINode);

                    // Look for parent 
                    TreeNode parent = null;

                    // LookParent fills in parent. The node's OPC path is built relative to
                    // parent.Text.
                    LookParent(trwTele.SelectedNode, ref parent);

                    // Found ?
                    if ((parent != null) && (node.Xaml != "")) {
                        // An empty Xaml template or a missing parent means nothing is dragged.
                        string dropinfo = "";

                        // Simple digital ?
                        if (node.Category == HMI.Categories.PONOFF_NODE) {
                            // Yes
                            // Output
                            dropinfo = string.Format(node.Xaml,
                                    node.OPCPath(parent.Text) + "[Y]");

                        }
                        // Is Start/Stop digital ?
                        else if (node.Category == HMI.Categories.PONOFFSA_NODE) {
                            // Yes

                            // Check if start/stop or off/on
                            if ((node as HMINodeGroup).GetSubNode("Y") is HMIDigitalNode) {
                                // Start/Stop
                                dropinfo = string.Format(node.Xaml,
                                    node.OPCPath(parent.Text) + "[Y]");
                            }
                            else {
                                // off/on
                                dropinfo = string.Format(node.Xaml,
                                    node.OPCPath(parent.Text) + "[Y1]");

                            }
                        }
                        // Is PID
                        else if (node.Category == HMI.Categories.PID_NODE) {
                            // Yes
                            HMINodeGroup group = (node as HMINodeGroup);

                            // The PID template takes ten arguments in a fixed order. Xp is
                            // optional and is passed as "True" or "False" for whether it is
                            // present.
                            HMIAnalogNode xwpnode = (group.GetSubNode("Xwp") as HMIAnalogNode);
                            HMIAnalogNode xpnode = (group.GetSubNode("Xp") as HMIAnalogNode);


                            dropinfo = string.Format(node.Xaml,
                                node.OPCPath(parent.Text) + "[AutoMan]",
                                node.OPCPath(parent.Text) + "[Xwp]",
                                xwpnode.EU,
                                xwpnode.Digits == 0 ? "0" : ("0." + new string('0', xwpnode.Digits)),
                                xwpnode.MinValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xwpnode.MaxValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                (node as HMINodeGroup).Info[0] == '0' ? "True" : "False",
                                xwpnode.MinFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xwpnode.MaxFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xpnode != null ? "True" : "False");
                        }
                        // Is START/STOP
                        else if (node.Category == HMI.Categories.RONOFF_NODE) {
                            // Yes
                            HMINodeGroup group = (node as HMINodeGroup);

                            HMIAnalogNode xwpnode = (group.GetSubNode("Xwp") as HMIAnalogNode);
                            HMIAnalogNode xpnode = (group.GetSubNode("Xp") as HMIAnalogNode);

                            // outcount counts which of the digital outputs Y1 to Y4 exist, from 0
                            // to 4, and is passed as the tenth argument.
                            int outcount = 0;

                            // Calculate Out count
                            if ((group.GetSubNode("Y1") as HMIDigitalNode) != null) {
                                outcount++;
                            }
                            if ((group.GetSubNode("Y2") as HMIDigitalNode) != null) {
                                outcount++;
                            }
                            if ((group.GetSubNode("Y3") as HMIDigitalNode) != null) {
                                outcount++;
                            }
                            if ((group.GetSubNode("Y4") as HMIDigitalNode) != null) {
                                outcount++;
                            }

                            // The numbers are formatted with the invariant culture, so the XAML
                            // always uses '.' as the decimal separator. For example, Digits 2
                            // gives the format "0.00".
                            dropinfo = string.Format(node.Xaml,
                                node.OPCPath(parent.Text) + "[AutoMan]",
                                node.OPCPath(parent.Text) + "[Xwp]",
                                xwpnode.EU,
                                xwpnode.Digits == 0 ? "0" : ("0." + new string('0', xwpnode.Digits)),
                                xwpnode.MinValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xwpnode.MaxValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                (node as HMINodeGroup).Info[0] == '0' ? "True" : "False",
                                xwpnode.MinFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xwpnode.MaxFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                outcount,
                                xpnode != null ? "True" : "False");
                        }
                        // Is Compensator
                        else if (node.Category == HMI.Categories.COMPENSATOR_NODE) {
                            // Yes
                            HMINodeGroup group = (node as HMINodeGroup);


                            // The compensator template uses the Xp1 range, the Yp1 unit and
                            // format, and the Yp1 formula range.
                            HMIAnalogNode xp1node = (group.GetSubNode("Xp1") as HMIAnalogNode);
                            HMIAnalogNode yp1node = (group.GetSubNode("Yp1") as HMIAnalogNode);

                            dropinfo = string.Format(node.Xaml,
                                node.OPCPath(parent.Text) + "[Y]",
                                xp1node.EU,
                                xp1node.Digits == 0 ? "0" : ("0." + new string('0', xp1node.Digits)),
                                xp1node.MinValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xp1node.MaxValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xp1node.MinFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                xp1node.MaxFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                yp1node.EU,
                                yp1node.Digits == 0 ? "0" : ("0." + new string('0', yp1node.Digits)),
                                yp1node.MinFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture),
                                yp1node.MaxFormulaValue.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        }
                        // Datalogger
                        else if (node.Category == HMI.Categories.DATAOGGER_NODE) {
                            // Yes
                            (node as HMINodeGroup).GetSubNode("Clear");

                            // The datalogger template takes the node name, not an OPC path.
                            dropinfo = string.Format(node.Xaml, node.Name);
                        }
                        // Standard node
                        else {
                            dropinfo = string.Format(node.Xaml,
                                node.OPCPath(parent.Text));
                        }


                        // The widget travels through SynopticEditor.DropObject. The DataObject
                        // passed to DoDragDrop only carries a placeholder object.
                        SynopticEditor.DropObject = new ToolBoxItem("", dropinfo, null, null);

                        DataObject o = new DataObject(new object());

                        trwTele.DoDragDrop(o, DragDropEffects.All);
                    }
                }
            }
        }

        /// <summary>
        /// Init Drop for modules in standard resources
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void trwResources_MouseMove(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Left && (trwResources.SelectedNode != null)) {
                // Is Module ?
                if (trwResources.SelectedNode is ModuleNode) {
                    // Yes, initialize drag drop
                    UIFBDProgram.AvoidWizardWindow = true;

                    DataObject d = new DataObject();
                    d.SetData((trwResources.SelectedNode as ModuleNode).Tag);

                    trwResources.DoDragDrop(d, DragDropEffects.All);
                }
            }
        }

        /// <summary>
        /// Init Drop for modules in favourites resources
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event args</param>
        private void trwFavourites_MouseMove(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Left && (trwFavourites.SelectedNode != null)) {
                // Is Module ?
                if (trwFavourites.SelectedNode is ModuleNode) {
                    // Yes, initialize drag drop
                    UIFBDProgram.AvoidWizardWindow = true;

                    DataObject d = new DataObject();
                    d.SetData((trwFavourites.SelectedNode as ModuleNode).Tag);

                    trwFavourites.DoDragDrop(d, DragDropEffects.All);
                }
            }
        }
    }
}
