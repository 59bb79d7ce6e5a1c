/*
 * Turns a project's PLCs into HEX image files for their controllers. Rebuild runs the project-wide
 * checks and then calls RebuildPLC for every PLC, or for one chosen PLC; after a run with no
 * errors it refreshes panels, tele-alarms, HMIs and trends. RebuildPLC loads the PLC's linker map
 * into the shared table m_symbols, whose values are hexadecimal strings. It then runs three steps,
 * picked by PLC family (DDCWce, DDCCompact or the generic path): a program step, a configuration
 * step and a field step. The program step compiles each program, schedules its code blocks,
 * allocates work, backup and setpoint memory, resolves absolute addresses and packs each block's
 * configuration. Every generator records the App.Errors count at entry and writes its file only if
 * no new error appeared since then.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Windows.Forms;
using PLCSketch.Resources;


using RalroVio.Controls;
using LorleLor.Serialization;
using LorleLor.Protocols;


namespace PLCSketch
{

    /// <summary>
    ///Classe per la compilazione dei progetti (.gplproj)
    /// </summary>
    public class Compiler
    {
        /// <summary>
        /// Static, so it is shared by all Compiler instances. Rebuild sets it to each PLC just
        /// before calling RebuildPLC, but only in the loop over all PLCs; the single-PLC branch
        /// does not assign it.
        /// </summary>
        public static PLC CurrentCompilingPLC;

        /// <summary>
        /// Version and family text appear only in the welcome line that Rebuild prints.
        /// </summary>
        private string m_version;
        private string m_PLCfamily;
        /// <summary>
        /// Linker map of the PLC being built. ReadLinkerFile replaces it at the start of every
        /// RebuildPLC: keys are symbol names, values are hexadecimal strings parsed with
        /// Convert.ToInt32(value, 16). Every later step for that PLC reads it, so it must be loaded
        /// before any generator runs.
        /// </summary>
        private Hashtable m_symbols;
        /// <summary>
        /// Project from the last Rebuild call. CheckDuplicatePLC and CheckMasterPLC read this field
        /// rather than taking a parameter, which is why Rebuild stores it before calling them.
        /// </summary>
        private Project m_project;
        /// <summary>
        /// Programs compiled for the PLC in progress. Each program step clears it before loading.
        /// FillAbsoluteVariablesAddress, the constant-buffer builders and the final saves all read
        /// the same list afterwards.
        /// </summary>
        private ArrayList ProgramsToCompile;

        public Compiler()
        {
            // The program list starts empty. m_symbols is not set here, so Symbols returns null
            // until the first RebuildPLC has read a linker file.
            this.ProgramsToCompile = new ArrayList();
            this.m_version = "1.0";
            this.m_PLCfamily = "Espando";
        }

        /// <summary>
        /// Tabella con la corrispondenza tra le labels del mapa di memoria (.macro)
        /// e gli indirizzi effettivi.
        /// </summary>
        public Hashtable Symbols
        {
            // Returns the live table that RebuildPLC replaces for each PLC, so any value read
            // during a build belongs to the PLC currently compiling.
            get { return this.m_symbols; }
            set { this.m_symbols = value; }
        }




        /// <summary>
        /// Compilazione e generazione dei files di rom (.algo...etc)
        /// </summary>
        /// <param name="project">Progetto di esame</param>
        public void Rebuild(Project project, PLC compileoneplc)
        {
            // Stored first because the two project checks below read m_project instead of taking
            // the project as an argument.
            this.m_project = project;

            App.Clear(true);
            // The welcome line is filled with the fixed version and family strings set in the
            // constructor.
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_WELCOME_STRING"),
                                              this.m_version, this.m_PLCfamily));

            string sFormatSave = App.Resources.GetString("REBUILD_DATE_STRING");
            float fInc, fProgress;
            // The date and time of the build are printed with the current culture's short formats.
            App.AddOutputString(string.Format(sFormatSave, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
            App.AddOutputString("");

            // These checks run once for the whole project, before any PLC. A duplicate PLC code
            // only adds a warning. A missing master or a shared variable without a source adds
            // errors, and those errors later block the success branch for the whole rebuild.
            CheckDuplicatePLC();
            CheckMasterPLC();
            fInc = 100;
            // Progress share per PLC. With no single target and 4 PLCs, each PLC gets 100 / 4 = 25
            // points. When one PLC is compiled, it gets all 100.
            if (compileoneplc == null)
            {
                fInc = 100f / project.PLCs.Count;
            }
            else
            {
                fInc = 100;
            }

            // Running total passed by ref into RebuildPLC, which adds a quarter of fInc four times
            // for each PLC.
            fProgress = 0;

            //--------------------------------------------------------------------
            //Determina l'indirizzo della prima PLC con indice più basso di codice
            //--------------------------------------------------------------------
            project.CompilerSettings.SharedAreaFirstPLC = 255;

            // Starts at 255 and keeps the lowest PLC code found. With codes 12, 3 and 7 the result
            // is 3. With no PLCs it stays at 255.
            foreach (PLC p in project.PLCs)
            {
                if (p.Code < project.CompilerSettings.SharedAreaFirstPLC)
                { project.CompilerSettings.SharedAreaFirstPLC = p.Code; }

            }//foreach

            // A null compileoneplc means every PLC is rebuilt. Otherwise only the given PLC is
            // rebuilt, although the project-wide checks above still looked at all PLCs.
            if (compileoneplc == null)
            {
                foreach (PLC plc in project.PLCs)
                {
                    // Each PLC has its own try. An exception, for example a full buffer thrown by
                    // an allocator or an unreadable linker file, becomes one error for that PLC,
                    // and the loop moves on to the next PLC.
                    try
                    {
                        Compiler.CurrentCompilingPLC = plc;
                        this.RebuildPLC(plc, ref fProgress, fInc);
                    }
                    catch (Exception ex)
                    {
                        // The error text carries the PLC name, the code and the exception message;
                        // the context string names the PLC being compiled.
                        App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTCONTINUE"), plc.Name, plc.Code, ex.Message),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }//foreach
            }//if
            else
            {
                try
                {
                    // Reset to the full 100 so the single PLC fills the whole progress bar.
                    fInc = 100;
                    this.RebuildPLC(compileoneplc, ref fProgress, fInc);
                }
                catch (Exception ex)
                {
                    App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTCONTINUE"), compileoneplc.Name, compileoneplc.Code, ex.Message),
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), compileoneplc.Name, compileoneplc.Code)));
                }
            }//else

            App.AddOutputString("");
            // The counts cover the whole run, including anything added by the project checks
            // before the first PLC.
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_RESULTS"), App.Messages.Count,
                                              App.Warnings.Count, App.Errors.Count));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_END")));
            App.AddOutputString("");

            // Post-build updates run only if no error was recorded anywhere in this rebuild.
            // Warnings and messages do not block them.
            if (App.Errors.Count == 0)
            {
                #region Aggiorna panels--------------------------------------------------------
                //Sincronizza tutti i pannelli
                if (m_project.Panels.Count > 0)
                {
                    App.AddOutputString(App.Resources.GetString("REBUILD_PANELS"));

                    // These static counters are zeroed so that, after UpdatePanelTrees, the
                    // summary line reports only this synchronisation.
                    OperatorPanel.AnalyzedNodes = 0;
                    OperatorPanel.SyncronizedNodes = 0;
                    OperatorPanel.AddedNodes = 0;
                    OperatorPanel.UserNodes = 0;

                    m_project.UpdatePanelTrees();

                    App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SYNCROPANELS"),
                                                      OperatorPanel.AnalyzedNodes,
                                                      OperatorPanel.SyncronizedNodes,
                                                      OperatorPanel.UserNodes));
                }
                #endregion Aggiorna panels-----------------------------------------------------

                #region Aggiorna TeleAllarmi--------------------------------------------------
                // Every alarm variable with a non-empty Remark, on every PLC in the project, is
                // synchronised into the tele-alarm list. This happens even when only one PLC was
                // compiled.
                foreach (PLC plc in project.PLCs)
                {
                    foreach (Variable v in plc.Variables)
                    {
                        if (v is AlarmVariable && v.Remark != "")
                        {
                            project.SyncronizeTeleAlarm(plc, v as AlarmVariable);
                        }
                    }
                }

                // The main form's alarm list is refilled once, after all alarms have been
                // synchronised.
                App.MainForm.RefillTeleAllarm();

                #endregion Aggiorna TeleAllarmi-----------------------------------------------

                #region Aggiorna HMIs--------------------------------------------------------
                if (m_project.HMIs.Count > 0)
                {
                    App.AddOutputString(App.Resources.GetString("REBUILD_HMI"));

                    m_project.UpdateHMITrees();
                }

                #endregion Aggiorna HMIs------------------------------------------------------

                #region Aggiorna TeleTrends-----------------------------------------------------
                // The test is made on the data logger of the WPF project, while the object saved
                // below is project.DataLogger.
                if (m_project.WPFProject.DataLogger != null)
                {
                    if (m_project.WPFProject.DataLogger.Trends.Count > 0)
                    {
                        // Trends are saved as datalogger.xml in the project folder. The empty
                        // catch swallows any failure, so a failed save adds no error and does not
                        // change the success message.
                        FileInfo fileInfo = new FileInfo(project.Path + "\\datalogger.xml");
                        try
                        {
                            SelriVo.DataLogger.TrendsNamespace.Save(fileInfo.FullName, project.DataLogger);

                            App.MainForm.RefillTeleTrends();
                        }
                        catch
                        {
                        }
                    }
                }
                #endregion Aggiorna TeleTrends--------------------------------------------------

                // The compile date is stamped only on a successful rebuild.
                m_project.CompiledDate = DateTime.Now;

                // RebuildVersion counts successful rebuilds and wraps from 9999 back to 1. For
                // example 9998 becomes 9999, and the next success gives 1.
                if (m_project.RebuildVersion < 9999)
                { m_project.RebuildVersion++; }
                else
                { m_project.RebuildVersion = 1; }

                App.AddOutputString(App.Resources.GetString("REBUILD_SUCCEDEED"));
            }
            else
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_FAILED"));
            }//else

            // The progress bar is reset whatever the outcome.
            App.SetProgress(0);
        }






        /// <summary>
        /// Compilazione delle PLC
        /// </summary>
        /// <param name="plc">Oggetto PLC da compilare</param>
        /// <param name="progress">Riferimento alla progress bar</param>
        /// <param name="span">Quanto incrementare la progress bar una volta terminata l'operazione</param>
        public void RebuildPLC(PLC plc, ref float progress, float span)
        {
            // The PLC's compiler settings are copied into PLCCompilerSettings first. The packing
            // flags that ScheduleFBDBlocks reads come from this copy, so this must happen before
            // scheduling.
            plc.PLCCompilerSettings.Fill(plc.CompilerSettings);
            // For GPANEL PLCs the static order counter of ScreenX is reset before anything else is
            // compiled.
            if (plc is PLC_GPANEL)
            {
                ScreenX.ExecOrders = 0;
            }



            // Four progress steps per PLC. With a span of 25, each step adds 6.25 points.
            float spanpart = span / 4;

            App.SetAction(App.Resources.GetString("ACTION_COMPILING"));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_BEGIN"), plc.Name, plc.Code));
            App.AddOutputString("");

            // First quarter of the progress, before the linker file is read.
            progress += spanpart;
            App.SetProgress(progress);

            //Carica il linker file e prepara una tabella hash con
            //la corrispondenza tra simboli e indirizzi.
            this.ReadLinkerFile(plc, out m_symbols);

            // The symbol table is now loaded. If reading failed, ReadLinkerFile threw and
            // Rebuild's catch ends this PLC, because every generator below depends on the table.
            progress += spanpart;
            App.SetProgress(progress);

            //Crea il file HEX di programmazione
            if (plc is DDCWce)
                this.CreateProgramsHEXDDCWceFile((DDCWce)plc);
            else if (plc is DDCCompact)
                this.CreateProgramsHEXDDCCompactFile((DDCCompact)plc);
            else
                this.CreateProgramsHEXPLCFile(plc);

            // The program step ran first. It writes Serial2.EnableModbus and the ExchangeData
            // buffer in plc.Settings, and the generic configuration step copies settings buffers
            // afterwards, so the two steps must keep this order.
            progress += spanpart;
            App.SetProgress(progress);

            if (plc is DDCWce)
                this.CreateConfigurationHEXPLCFileDDCWce((DDCWce)plc);
            else if (plc is DDCCompact)
                this.CreateConfigurationHEXPLCFileDDCCompact((DDCCompact)plc);
            else
                this.CreateConfigurationHEXPLCFile(plc);

            // The configuration image is done; the field image is built next.
            progress += spanpart;
            App.SetProgress(progress);


            //Crea il file HEX per i valori delle variabili analogiche
            if (plc is DDCWce)
                this.CreateFieldHEXDDCWceFile(plc as DDCWce);
            else if (plc is DDCCompact)
                this.CreateFieldHEXDDCCompactFile(plc as DDCCompact);
            else
                this.CreateFieldHEXPLCFile(plc);




            ArrayList notRespectIC;
            // IntegrityVariableControl returns false and lists the offending variables. Each one
            // becomes a warning with its name and address, so it does not stop the files from
            // being written.
            if (plc.IntegrityVariableControl(out notRespectIC) == false)
            {
                foreach (Variable v in notRespectIC)
                {
                    App.AddWarning(new Warning(string.Format(App.Resources.GetString("REBUILD_WARNING_BADVARIABLE"), v.Name, v.Address), plc.Name));
                }
            }

            // The higher limit is tested first, so at most one notice appears. Above
            // MAXBUSCURRENTLIMIT2 a warning is added. Between LIMIT1 and LIMIT2 a message is
            // added, built from a Warning object.
            if (plc.LocalBusCurrentmA() > plc.MAXBUSCURRENTLIMIT2)
            {
                App.AddWarning(new Warning(String.Format(App.Resources.GetString("REBUILD_WARNING_BUSCURRENTLIMIT2"), plc.LocalBusCurrentmA(), plc.MAXBUSCURRENTLIMIT2), plc.Name));
            }
            else if (plc.LocalBusCurrentmA() > plc.MAXBUSCURRENTLIMIT1)
            {
                App.AddMessage(new Warning(String.Format(App.Resources.GetString("REBUILD_MESSAGE_BUSCURRENTLIMIT1"), plc.LocalBusCurrentmA(), plc.MAXBUSCURRENTLIMIT1), plc.Name));
            }

            App.AddOutputString("");
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_END"), plc.Name, plc.Code));

            // Clears the status action that was set at the start of this PLC's build.
            App.SetAction("");
        }



        /// <summary>
        /// Crea il file <plc>.HEX con l'immagine di configurazione della PLC.
        /// </summary>
        private void CreateConfigurationHEXPLCFile(PLC plc)
        {
            string file;
            // Error count at entry. The HEX file is written only if no error was added while the
            // image was being built.
            int oldErrors = App.Errors.Count;
            INHX32 inhx32 = new INHX32();
            string msg;
            byte[] buffer = null;

            file = plc.ConfigurationHEXFilePath;
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));
            //
            //InitBuffer
            //
            if (plc is StandAlonePLC)
            {
                // Stand-alone PLCs add their fixed-address blocks straight into the HEX object.
                // All other PLCs build one 1024-byte image, which is placed at
                // CONFIGURATION_BLOCK.
                this.FillConfigurationBufferSA(plc, ref inhx32);
            }
            else
            {
                this.FillConfigurationBuffer(plc, out buffer);

                //Controlla la presenza del simbolo
                string symbol = "CONFIGURATION_BLOCK";
                // A missing symbol adds a "cannot allocate" error. A value that fails to parse, or
                // a failure inside AddBlock, is caught and reported as a linker syntax error.
                if (m_symbols.Contains(symbol) == true)
                {
                    try
                    {
                        // Linker values are hexadecimal text; for example "1F00" gives 7936.
                        int address = Convert.ToInt32((string)this.m_symbols[symbol], 16);

                        msg = string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), symbol, address, buffer.Length);
                        App.AddOutputString(msg);

                        inhx32.AddBlock(address, buffer);
                    }
                    catch
                    {
                        msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }

            // A write failure below is recorded as an error too. It comes after this comparison,
            // so it only affects Rebuild's final success test.
            if (App.Errors.Count == oldErrors)
            {
                msg = string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file);
                App.AddOutputString(msg);

                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }
        }




        /// <summary>
        /// Riempie il buffer di configurazione del plc
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="buffer"></param>
        public void FillConfigurationBuffer(PLC plc, out byte[] buffer)
        {
            // The 1024-byte image is pre-filled with 0xFF, so any byte not covered by a block
            // keeps that value. The last two bytes are overwritten with the CRC at the end.
            buffer = new byte[1024];
            for (int i = 0; i < buffer.Length; i++) { buffer[i] = 0xFF; }

            // The settings object is given its PLC before any of its buffers are read.
            plc.Settings.Plc = plc;
            string offset;
            string size;

            //************
            //Kernel block
            //************

            offset = "KERNEL_OFFSET";
            // Every block below follows the same pattern. OFFSET and SIZE are looked up and parsed
            // as hex, then SIZE bytes from a settings buffer are copied into the image at OFFSET.
            // A missing symbol adds an error naming that symbol. A parse failure, or a copy out of
            // range, is caught as a linker syntax error naming OFFSET. Either way the remaining
            // blocks are still filled.
            size = "KERNEL_SIZE";

            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // For example, KERNEL_OFFSET "10" and KERNEL_SIZE "20" copy 32 bytes of
                        // the kernel buffer into image bytes 16 to 47. A SIZE longer than
                        // Kernel.Buffer, or OFFSET plus SIZE above 1024, makes Array.Copy throw.
                        Array.Copy(plc.Settings.Kernel.Buffer, 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }

            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //***************
            //Serial1 block=
            //***************

            offset = "COM1_OFFSET";
            // The first serial port block follows the same lookup, parse and copy pattern.
            size = "COM1_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // The copy takes bytes from the start of Serial1.Buffer.
                        Array.Copy(plc.Settings.Serial1.Buffer, 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //***************
            //Serial2 block=
            //***************

            offset = "COM2_OFFSET";
            // The second serial port block follows the same lookup, parse and copy pattern.
            size = "COM2_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // The copy takes bytes from the start of Serial2.Buffer. The program step
                        // has already set EnableModbus on this settings object.
                        Array.Copy(plc.Settings.Serial2.Buffer, 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //*********************
            //FlashPassword block=
            //*********************

            offset = "FLASHPASSWORDPROTECTION_OFFSET";
            // FlashProtection.Buffer feeds three blocks, each starting at a different source
            // position: 0 here, 2 for write protection and 32 for cancel protection.
            size = "FLASHPASSWORDPROTECTION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // The source buffer must hold at least SIZE bytes from position 0, or the
                        // copy throws and a syntax error is reported.
                        Array.Copy(plc.Settings.FlashProtection.Buffer, 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //********************
            //FlashWrite block=
            //********************
            offset = "FLASHWRITEPROTECTION_OFFSET";
            // This block reads the same protection buffer as the password block, but starts at
            // source byte 2.
            size = "FLASHWRITEPROTECTION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // With a SIZE of 4, source bytes 2 to 5 are copied. These overlap the
                        // password block when the password SIZE is larger than 2.
                        Array.Copy(plc.Settings.FlashProtection.Buffer, 2, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //************************
            //FlashCancelProtection block=
            //************************

            offset = "FLASHCANCELPROTECTION_OFFSET";
            // The third slice of FlashProtection.Buffer starts at source byte 32.
            size = "FLASHCANCELPROTECTION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // FLASHCANCELPROTECTION_SIZE bytes are taken from position 32, so the
                        // source must be at least 32 + SIZE bytes long.
                        Array.Copy(plc.Settings.FlashProtection.Buffer, 32, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //**********************
            //MemProtection block=
            //**********************

            offset = "MEMPROTECTION_OFFSET";
            // MemIOProtection.Buffer feeds two blocks: memory protection starts at source byte 0,
            // IO protection at source byte 30.
            size = "MEMPROTECTION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // The memory protection block copies from the start of the shared
                        // protection buffer.
                        Array.Copy(plc.Settings.MemIOProtection.Buffer, 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //************************
            //IOProtection block=
            //************************

            offset = "IOPROTECTION_OFFSET";
            // IO protection copies from MemIOProtection.Buffer starting at byte 30.
            size = "IOPROTECTION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // With an IOPROTECTION_SIZE of 8, source bytes 30 to 37 are copied; the
                        // source needs at least 30 + SIZE bytes.
                        Array.Copy(plc.Settings.MemIOProtection.Buffer, 30, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }


            //*******************
            //DAC board ahndling - Programma
            //*******************
            offset = "DACPROGRAMSCONFIGURATION_OFFSET";
            // The DAC and ADC program blocks build their content through a settings method instead
            // of copying a stored buffer.
            size = "DACPROGRAMSCONFIGURATION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));

                        byte[] output;
                        // The DAC buffer is requested at exactly iSize bytes. A false return adds
                        // a "cannot allocate" error naming the SIZE symbol, nothing is copied, and
                        // that region keeps its 0xFF bytes.
                        if (plc.Settings.GetDACBoardBuffer(out output, iSize))
                        {
                            Array.Copy(output, 0, buffer, iOffset, iSize);
                        }
                        else
                        {
                            App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size),
                                                   string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        }
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //*******************
            //ADC Board Handling - Programma
            //*******************
            offset = "ADCPROGRAMSCONFIGURATION_OFFSET";
            // The ADC programs block uses the same request-then-copy flow as the DAC block.
            size = "ADCPROGRAMSCONFIGURATION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));

                        byte[] output;
                        // A false return leaves the region at 0xFF and adds an error naming
                        // ADCPROGRAMSCONFIGURATION_SIZE.
                        if (plc.Settings.GetADCBoardBuffer(out output, iSize))
                        {
                            Array.Copy(output, 0, buffer, iOffset, iSize);
                        }
                        else
                        {
                            App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size),
                                                   string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        }
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //*****************
            //Scheduler block
            //*****************
            offset = "SCHEDULER_OFFSET";
            // The scheduler settings block is a plain copy from the start of Scheduler.Buffer.
            size = "SCHEDULER_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));
                        // Scheduler.Buffer must hold at least SCHEDULER_SIZE bytes.
                        Array.Copy(plc.Settings.Scheduler.Buffer, 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //*********************
            //ADCProcessing block
            //*********************
            offset = "ADCPROCESSINGCONFIGURATION_OFFSET";
            // The ADC processing block is built on request, like the DAC and ADC program blocks.
            size = "ADCPROCESSINGCONFIGURATION_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));

                        byte[] output;
                        // Unlike the other two builders, iSize is passed by ref here, so the
                        // builder may change it, and the copy below uses the length it returns.
                        if (plc.Settings.GetADCProcessBoardBuffer(out output, ref iSize))
                        {
                            Array.Copy(output, 0, buffer, iOffset, iSize);
                        }
                        else
                        {
                            App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size),
                                                   string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        }
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //*********************
            //ExchangeData block
            //*********************
            offset = "EXCHANGEDATA_OFFSET";
            // The exchange-data block carries what the program step wrote into plc.Settings
            // earlier in RebuildPLC.
            size = "EXCHANGEDATA_SIZE";
            if (m_symbols.Contains(offset))
            {
                if (m_symbols.Contains(size))
                {
                    try
                    {
                        int iOffset = Convert.ToInt32((string)this.m_symbols[offset], 16);
                        int iSize = Convert.ToInt32((string)this.m_symbols[size], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), offset, iOffset, iSize));

                        // The exchange-data buffer is requested at SIZE bytes and copied from its
                        // start. Any exception is reported as a syntax error for
                        // EXCHANGEDATA_OFFSET.
                        Array.Copy(plc.Settings.GetExchangeDataBuffer(iSize), 0, buffer, iOffset, iSize);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), offset);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), size);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), offset);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //compile CRC
            ushort iCRC = Modbus.CRC16(buffer, buffer.Length - 2);
            // CRC16 covers bytes 0 to 1021 and is stored low byte first. A CRC of 0xABCD gives
            // buffer[1022] = 0xCD and buffer[1023] = 0xAB.
            buffer[buffer.Length - 2] = (byte)(iCRC & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC & 0xFF00) >> 8);
        }



        /// <summary>
        /// Copia il buffer di configurazione per i plc tipo smart
		/// E il buffer di configurazione per i plc tipo SA
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="hexfile"></param>
        public void FillConfigurationBufferSA(PLC plc, ref INHX32 hexfile)
        {
            // Only the first board of the PLC is used. Each section is a copy of one board buffer
            // whose last two bytes are replaced by the CRC16 of the bytes before them; the result
            // is then added at its own address.
            BoardBase brd = plc.Boards.boardslist[0] as BoardBase;
            // Every length must be at least 2 and no larger than its source buffer. A shorter
            // source makes Array.Copy throw, and a length below 2 makes the CRC indices negative.
            byte[] buffer = new byte[brd.ProtocolBuffer1Len];
            /*PRIMO PROTOCOLLO*/
            Array.Copy(brd.ProtocolBuffer1, buffer, brd.ProtocolBuffer1Len);
            // The CRC covers every byte except the last two, which receive it low byte first.
            ushort iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
            // The five sections that every stand-alone PLC gets go to 0x4100, 0x4200, 0x4300,
            // 0x4400 and 0x4500, in that order.
            hexfile.AddBlock(0x4100, buffer);

            /*SECONDO PROTOCOLLO*/
            buffer = new byte[brd.ProtocolBuffer2Len];
            // The second protocol section is built exactly like the first, from ProtocolBuffer2.
            Array.Copy(brd.ProtocolBuffer2, buffer, brd.ProtocolBuffer2Len);
            iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
            hexfile.AddBlock(0x4200, buffer);

            /*COM BUFFER*/
            buffer = new byte[brd.ComBufferLen];
            // The COM section copies ComBufferLen bytes from the board's ComBuffer.
            Array.Copy(brd.ComBuffer, buffer, brd.ComBufferLen);
            iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
            hexfile.AddBlock(0x4300, buffer);

            /*CORE BUFFER*/
            buffer = new byte[brd.CoreBufferLen];
            // SWCode is assigned before CoreBuffer is read. Moving this line after the copy would
            // copy the core bytes before the PLC code had been assigned.
            brd.SWCode = plc.Code;
            Array.Copy(brd.CoreBuffer, buffer, brd.CoreBufferLen);
            iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
            hexfile.AddBlock(0x4400, buffer);
            /*APPLICATION mandatory parameters*/
            buffer = new byte[brd.ConfigScheduleLen];
            // The schedule configuration section is the last one that every stand-alone PLC
            // receives.
            Array.Copy(brd.ConfigSchedule, buffer, brd.ConfigScheduleLen);
            iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
            hexfile.AddBlock(0x4500, buffer);
            /*ANALOG INPUT*/
            if (plc is PLC_IO22MIX010V || plc is PLC_IO22MIXR1700
                || plc is PLC_A202R1700 || plc is PLC_A202R55K || plc is PLC_A202R10K || plc is PLC_A202010V || plc is PLC_IO22MIXR10K || plc is PLC_IO22MIXR55K)
            {
                // The analog input and output sections are sliced out of TargetBuffer at their
                // Begin offsets, not taken from dedicated buffers. Only the PLC types listed above
                // get them, each at the address the board reports.
                buffer = new byte[brd.ConfigAIBufferLen];
                Array.Copy(brd.TargetBuffer, brd.ConfigAIBufferBegin, buffer, 0, buffer.Length);
                iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
                buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
                buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
                hexfile.AddBlock(brd.ConfigAIBufferAddress, buffer);

                /*ANALOG OUTPUT*/
                buffer = new byte[brd.ConfigAOBufferLen];
                Array.Copy(brd.TargetBuffer, brd.ConfigAOBufferBegin, buffer, 0, buffer.Length);
                iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
                buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
                buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
                hexfile.AddBlock(brd.ConfigAOBufferAddress, buffer);
            }
            /*DIGITAL INPUT*/
            if (plc is PLC_IO22MIX010V || plc is PLC_IO22MIXR1700 || plc is PLC_IN8 || plc is PLC_IO44)
            {
                // The digital input section is added only for the four types listed. PLC_IN8 gets
                // inputs here but is not in the output list below.
                buffer = new byte[brd.ConfigDIBufferLen];
                Array.Copy(brd.TargetBuffer, brd.ConfigDIBufferBegin, buffer, 0, buffer.Length);
                iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
                buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
                buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
                hexfile.AddBlock(brd.ConfigDIBufferAddress, buffer);
            }
            // The digital output list differs from the input list: PLC_OUT8 gets outputs but no
            // inputs, and the A202 types get outputs but no digital inputs.
            if (plc is PLC_IO22MIX010V || plc is PLC_IO22MIXR1700 || plc is PLC_OUT8 || plc is PLC_IO44
                || plc is PLC_A202R1700 || plc is PLC_A202R55K || plc is PLC_A202R10K || plc is PLC_A202010V || plc is PLC_IO22MIXR10K || plc is PLC_IO22MIXR55K)
            {
                /*DIGITAL OUTPUT*/
                buffer = new byte[brd.ConfigDOBufferLen];
                // The output section is another TargetBuffer slice, starting at
                // ConfigDOBufferBegin, with its CRC written into its own last two bytes.
                Array.Copy(brd.TargetBuffer, brd.ConfigDOBufferBegin, buffer, 0, buffer.Length);
                iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
                buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
                buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
                hexfile.AddBlock(brd.ConfigDOBufferAddress, buffer);
            }
        }







        /// <summary>
        /// Legge la lista dei simboli dal file <plc>.map
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="symbols"></param>
        public void ReadLinkerFile(PLC plc, out Hashtable symbols)
        {
            // Assigned at once, as an out parameter must be. Because RebuildPLC passes the
            // m_symbols field itself, that field becomes null here and stays null if the read
            // fails.
            symbols = null;

            App.AddOutputString(App.Resources.GetString("REBUILD_PLC_READLINKERFILE"));

            INIFile iniFile = new INIFile();
            string file = plc.LinkerFilePath;
            // If the file is missing, a default linker file is created in the PLC folder and the
            // read is tried once more. A failure on that second try is not caught here. Any other
            // read failure becomes an ApplicationException, which Rebuild records as an error for
            // this PLC.
            try
            {
                iniFile.ReadFile(file);
            }
            catch (FileNotFoundException)
            {
                //File non trovato -> Viene creato uno di esempio.
                plc.CreateDefaultLinkerFile(plc.Path);
                App.AddMessage(new Message(App.Resources.GetString("REBUILD_MESSAGE_CREATEDEFAULTLINKERFILE"), plc.Name));
                iniFile.ReadFile(file);
            }
            catch
            {
                throw new ApplicationException(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTREADLINKERFILE"), file));
            }
            // The table handed back is the INI parser's symbol collection.
            symbols = iniFile.Symbols;
        }




        /// <summary>
        /// Controlla la presenza di 2 PLC a pari indirizzo
        /// </summary>
        private void CheckDuplicatePLC()
        {
            // Every pair is compared in both orders, and break stops at the first match for each
            // outer PLC. Two PLCs sharing code 5 therefore give two warnings, one from each side.
            // Three PLCs sharing a code give three warnings, not six.
            foreach (PLC mite1 in m_project.PLCs)
            {
                foreach (PLC mite2 in m_project.PLCs)
                {
                    if (mite1 != mite2 && mite1.Code == mite2.Code)
                    {
                        App.AddWarning(new Warning(string.Format(App.Resources.GetString("REBUILD_WARNING_DUPLICATEPLC"),
                                                                 mite1.Name, mite1.Code,
                                                                 mite2.Name, mite2.Code),
                                                   App.Resources.GetString("REBUILD_CONTEXT_PROJECT")));
                        break;
                    }
                }//foreach
            }//foreach
        }




        /// <summary>
        /// Controlla se ci sono errori del tipo condivisione,
        /// ma non e' stato definito nessun master
        /// </summary>
        private void CheckMasterPLC()
        {
            // The checks run only when the project has shared variables.
            if (this.m_project.SharedVariables.Variables.Count > 0)
            {
                bool controlla = false;

                // The first PLC flagged Master sets the project's MasterPLCCode, and any later
                // master flags are ignored. If no PLC is flagged, one error is added.
                foreach (PLC plc in this.m_project.PLCs)
                {
                    if (plc.Master)
                    {
                        this.m_project.CompilerSettings.MasterPLCCode = plc.Code;
                        controlla = true;
                        break;
                    }
                }

                if (controlla == false) { App.AddError(new Error(App.Resources.GetString("REBUILD_WARNING_MISSINGMASTER"), "")); }

                // The flag is reused for the second check, so it is reset before each shared
                // variable is tested.
                controlla = false;
                // Every shared variable's Source must equal the Code of some PLC in the project.
                // Otherwise an error names that variable.
                foreach (SharedMemoryVariable var in this.m_project.SharedVariables.Variables)
                {
                    controlla = false;
                    foreach (PLC plc in this.m_project.PLCs)
                    {
                        if (var.Source == plc.Code)
                        {
                            controlla = true;
                            break;
                        }
                    }

                    if (controlla == false) { App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_WARNING_MISSINGSOURCE"), var.Name), "")); }

                }//foreach

            }//if
        }




        /// <summary>
        /// Crea il file <plc>.HEX con l'immagine dei valori delle variabili analogiche.
        /// </summary>
        private void CreateFieldHEXPLCFile(PLC plc)
        {
            // Error count at entry. The field file is written only if nothing was added while the
            // image was being built.
            int oldErrors = App.Errors.Count;
            string file = plc.FieldHEXFilePath;
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));
            INHX32 inhx32 = new INHX32();
            string symbol;
            string sizesymbol;

            //*************************************************
            //Inserimento tabelle di transcodifica della PLC=
            //*************************************************
            symbol = "FIELDAREA_ADDRESS";
            sizesymbol = "ENGAREA_ADDRESS";

            // Both FIELDAREA_ADDRESS and ENGAREA_ADDRESS must be present. If either is missing,
            // one error naming ENGAREA_ADDRESS is added and no block is built.
            if (m_symbols.Contains(sizesymbol) && m_symbols.Contains(symbol))
            {
                if (plc is StandAlonePLC)
                {
                    // Stand-alone layout: bytes 0 to 7 hold one EU-position byte per ADC (0xFF
                    // when unused), bytes 8 and 9 packed sample settings, bytes 10 to 79 EU
                    // tables, then one offset byte per ADC from byte 80, then a 2-byte CRC. With 4
                    // ADCs the buffer is 80 + 4 + 2 = 86 bytes.
                    byte[] buffer = new byte[80 + plc.Boards.ADCs.Count + 2];
                    // In this branch the ENGAREA value is used only in the log line. The block
                    // itself goes to FIELDAREA_ADDRESS.
                    int address = Convert.ToInt32((string)m_symbols[sizesymbol], 16);
                    int iFieldAddress = Convert.ToInt32((string)m_symbols[symbol], 16);

                    App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"),
                                                      sizesymbol, address, plc.SchedulerProgramList.Length));

                    byte[] sensorbuffer;
                    int iOffset = 0;

                    int EUArea = 10;//Posizione in cui copiare le EU
                    int EUOffset = 0;
                    int availableEU = 0;

                    // The first loop writes only the offset bytes from position 80 on. The EU data
                    // are filled by the second loop below.
                    foreach (ADC padc in plc.Boards.ADCs)
                    {
                        // Offset byte: the rounded Offset shifted right by 2. For example 1023.4
                        // rounds to 1023, and 1023 >> 2 gives 255.
                        buffer[iOffset + 80] = (byte)((int)Math.Round(padc.Offset, 0) >> 2);
                        iOffset += 1;
                    }

                    // Bytes 8 and 9 hold a 2-bit Samples field for up to eight ADCs, four per byte
                    // from the low bits up. ADC0 uses bits 0-1 of byte 8, ADC1 bits 2-3, and ADC4
                    // bits 0-1 of byte 9. A Samples value of 5 contributes 5 & 3 = 1. ADCs past
                    // the eighth get no field.
                    buffer[8] = 0x0;
                    buffer[9] = 0x0;
                    if (plc.Boards.ADCs.Count >= 1)
                    {
                        buffer[8] |= (byte)((plc.Boards.ADCs[0] as ADC).Samples & 0x03);
                    }
                    if (plc.Boards.ADCs.Count >= 2)
                    {
                        buffer[8] |= (byte)(((plc.Boards.ADCs[1] as ADC).Samples & 0x03) << 2);
                    }
                    if (plc.Boards.ADCs.Count >= 3)
                    {
                        buffer[8] |= (byte)(((plc.Boards.ADCs[2] as ADC).Samples & 0x03) << 4);
                    }
                    if (plc.Boards.ADCs.Count >= 4)
                    {
                        buffer[8] |= (byte)(((plc.Boards.ADCs[3] as ADC).Samples & 0x03) << 6);
                    }
                    if (plc.Boards.ADCs.Count >= 5)
                    {
                        buffer[9] |= (byte)((plc.Boards.ADCs[4] as ADC).Samples & 0x03);
                    }
                    if (plc.Boards.ADCs.Count >= 6)
                    {
                        buffer[9] |= (byte)(((plc.Boards.ADCs[5] as ADC).Samples & 0x03) << 2);
                    }
                    if (plc.Boards.ADCs.Count >= 7)
                    {
                        buffer[9] |= (byte)(((plc.Boards.ADCs[6] as ADC).Samples & 0x03) << 4);
                    }
                    if (plc.Boards.ADCs.Count >= 8)
                    {
                        buffer[9] |= (byte)(((plc.Boards.ADCs[7] as ADC).Samples & 0x03) << 6);
                    }

                    iOffset = 0;
                    // The EU-position bytes start as 0xFF. The loop below overwrites one byte per
                    // ADC that has an EU definition.
                    buffer[0] = 0xFF;
                    buffer[1] = 0xFF;
                    buffer[2] = 0xFF;
                    buffer[3] = 0xFF;
                    buffer[4] = 0xFF;
                    buffer[5] = 0xFF;
                    buffer[6] = 0xFF;
                    buffer[7] = 0xFF;

                    iOffset = 0;
                    EUArea = 10;
                    availableEU = 0;
                    // placedSensors records sensor IDs whose table is already in the buffer. ADCs
                    // that share a sensor share one table and write the same position byte.
                    Hashtable placedSensors = new Hashtable();

                    foreach (ADC p in plc.Boards.ADCs)
                    {
                        EU eu = App.GetEU(p.SensorID);

                        // An ADC without an EU definition adds an error and continues without
                        // advancing iOffset, so the position bytes of later ADCs shift down by
                        // one. Because an error was added, the file is not written.
                        if (eu == null)
                        {
                            App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_SENSORDEFINITIONMISSING"), p.Name),
                                                   string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                            continue;
                        }
                        else
                        {
                            if (!placedSensors.ContainsKey(p.SensorID))
                            {
                                // availableEU counts 7-byte slots used in the table area. The
                                // limit of 10 slots matches the 70 bytes from byte 10 to byte 79.
                                if (availableEU < 10)
                                {

                                    placedSensors.Add(p.SensorID, "dummy");

                                    sensorbuffer = eu.GetBinTableSA();                      //Genera la sequenza binaria
                                    System.Array.Copy(sensorbuffer, 0, buffer, EUArea, sensorbuffer.Length);   // Copia la tabella nel buffer di interscambio
                                    EUArea += sensorbuffer.Length;                      // Aumenta l'indice dell'area dati della PLC
                                    // Worked example: a first table of 21 bytes uses 3 slots, so
                                    // EUOffset = 0 + 3 - 1 = 2, Offset = 2 << 4 | 0 = 0x20 and
                                    // availableEU becomes 3. A second table of 14 bytes gives
                                    // EUOffset = 3 + 2 - 1 = 4 and Offset = 0x43. The high nibble
                                    // holds the last slot, the low nibble the first.
                                    EUOffset = availableEU + (sensorbuffer.Length / 7) - 1;     // Calcola la prossima area disponibile
                                    eu.Offset = (byte)(EUOffset << 4 | (availableEU));  // Assegna la posizione della tabell nell'area dati della PLC
                                    availableEU = EUOffset + 1;                         // Calcola la prossima area disponibile
                                }
                                else
                                {
                                    // Once the slots are used up, an error is added. The position
                                    // byte written below still uses whatever Offset the EU object
                                    // already had.
                                    App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_SENSORMAXEUPOINTS"), p.Name, eu.Name),
                                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                                }
                            }

                            // Writes this ADC's table-position byte. ADCs that reuse a placed
                            // sensor write the same value.
                            buffer[iOffset] = (byte)eu.Offset;
                            iOffset += 1;
                        }
                    }

                    // The CRC covers all but the last two bytes. BitConverter uses the host byte
                    // order, so on little-endian hosts the low byte comes first, as elsewhere in
                    // this file.
                    sensorbuffer = BitConverter.GetBytes(Modbus.CRC16(buffer, buffer.Length - 2));
                    buffer[buffer.Length - 2] = sensorbuffer[0];
                    buffer[buffer.Length - 1] = sensorbuffer[1];

                    inhx32.AddBlock(iFieldAddress, buffer);
                }
                else
                {
                    // Layout for PLCs that are not stand-alone, in 1024 bytes: Samples per ADC
                    // from byte 0, offset bytes from byte 48, three-byte table addresses from byte
                    // 96, and EU tables starting at ENGAREA minus FIELDAREA. Any exception, such
                    // as a parse error or a table running past byte 1024, is reported as a linker
                    // syntax error.
                    byte[] buffer = new byte[1024];
                    try
                    {
                        int address = Convert.ToInt32((string)m_symbols[sizesymbol], 16);
                        int iFieldAddress = Convert.ToInt32((string)m_symbols[symbol], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), sizesymbol, address, plc.SchedulerProgramList.Length));

                        byte[] sensorbuffer;
                        // Relative start of the tables. For example, FIELDAREA 0x8000 and ENGAREA
                        // 0x8100 give 0x100, so the first table is copied to byte 256.
                        int offset = address - iFieldAddress;
                        int iOffset = 0;

                        foreach (ADC padc in plc.Boards.ADCs)
                        {
                            //General filter
                            buffer[iOffset] = padc.Samples;
                            //Ingr filter
                            buffer[iOffset + 48] = (byte)((int)Math.Round(padc.Offset, 0) >> 2);

                            // One Samples byte and one offset byte per ADC, 48 bytes apart.
                            iOffset += 1;

                        }

                        // From byte 96 on, each ADC that has an EU gets three bytes: the absolute
                        // address of its table.
                        iOffset = 96;

                        Hashtable placedSensors = new Hashtable();
                        foreach (ADC p in plc.Boards.ADCs)
                        {
                            EU eu = App.GetEU(p.SensorID);

                            if (eu == null)
                            {
                                App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_SENSORDEFINITIONMISSING"), p.Name),
                                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                                continue;
                            }
                            else
                            {
                                // Each sensor's table is copied only once. Later ADCs with the
                                // same sensor point at the first copy.
                                if (!placedSensors.ContainsKey(p.SensorID))
                                {
                                    placedSensors.Add(p.SensorID, "dummy");

                                    sensorbuffer = eu.GetBinTable();
                                    System.Array.Copy(sensorbuffer, 0, buffer, offset, sensorbuffer.Length);
                                    // Offset is the table's position relative to FIELDAREA. It
                                    // becomes absolute only in the three-byte pointer below.
                                    eu.Offset = offset;
                                    offset += sensorbuffer.Length;
                                }

                                //Punta all'area dati della PLC
                                sensorbuffer = BitConverter.GetBytes(eu.Offset + iFieldAddress);
                                // For example, eu.Offset 256 plus iFieldAddress 0x8000 gives
                                // 0x8100, written as the bytes 00 81 00. The fourth byte of the
                                // int is dropped.
                                buffer[iOffset] = sensorbuffer[0];
                                buffer[iOffset + 1] = sensorbuffer[1];
                                buffer[iOffset + 2] = sensorbuffer[2];

                                iOffset += 3;

                            }//if-else
                        }//foreach

                        sensorbuffer = BitConverter.GetBytes(Modbus.CRC16(buffer, buffer.Length - 2));
                        // The CRC sits in the last two bytes of the 1024-byte block, low byte
                        // first on little-endian hosts.
                        buffer[1024 - 2] = sensorbuffer[0];
                        buffer[1024 - 1] = sensorbuffer[1];

                        inhx32.AddBlock(iFieldAddress, buffer);
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), sizesymbol);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
            }
            else
            {
                // This error also covers the case where only FIELDAREA_ADDRESS is missing, because
                // the message names ENGAREA_ADDRESS.
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), sizesymbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }


            if (App.Errors.Count == oldErrors)
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file);
                App.AddOutputString(msg);

                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }//if
        }






        /// <summary>
        /// Crea il file <plc>.HEX con l'immagine dei parametri delle variabili intermedie.
        /// </summary>
        /// <param name="plc"></param>
        private void CreateSetpointsHEXPLCFile(PLC plc, ref ArrayList primitivemodules, ref ArrayList allmodules)
        {
            // Every CodeBlock in allmodules takes the SetpointsBufferAddress its PrimitiveModule
            // holds at this point. This includes packed and unscheduled blocks.
            foreach (object o in allmodules)
            {
                if (o is CodeBlock)
                {
                    ((CodeBlock)o).SetpointAddress = ((CodeBlock)o).PrimitiveModule.SetpointsBufferAddress;
                }
            }

            // This file is written without comparing the error count. Only a failure of the write
            // itself adds an error.
            INHX32 inhx32 = new INHX32();
            string file = plc.SetpointsHEXFilePath;

            App.AddOutputString(App.Resources.GetString("REBUILD_PLC_GENERATEDEFAULTSETPOINTS"));

            // Default setpoints are added only for scheduled modules whose setpoint length is not
            // zero, at the absolute address AllocateSetpointBuffer gave them.
            foreach (object o in primitivemodules)
            {
                if (o is CodeBlock)
                {
                    PrimitiveModule pm = ((CodeBlock)o).PrimitiveModule;
                    if (pm.SetpointsBufferLen > 0)
                    {
                        inhx32.AddBlock(pm.SetpointsBufferAddress, pm.DefaultSetpointBuffer);
                    }
                }
            }

            //NOT VOLATILE VARIABLES WITH DEFAULT VALUE
            foreach (Variable v in plc.Variables)
            {
                // A non-volatile memory variable contributes its value only when GetDefaultBuffer
                // reports isdefault as false and returns a buffer. BIT variables set one bit at
                // AbsoluteAddress/Bit, and any non-zero first byte counts as true.
                if (v is MemoryVariable && v.MemoryType == Variable.MemoryTypes.NOTVOLATILE)
                {
                    bool isdefault;
                    byte[] buffer = ((MemoryVariable)v).GetDefaultBuffer(out isdefault);
                    if (isdefault == false)
                    {
                        if (buffer != null)
                        {
                            if (v.Type == Pin.Types.BIT)
                            {
                                inhx32.AddBitBlock(v.AbsoluteAddress, (buffer[0] == 0 ? false : true), v.Bit);
                            }
                            else
                            {
                                inhx32.AddBlock(v.AbsoluteAddress, buffer);
                            }
                        }
                    }
                }
            }

            // The same rule applies to the variables declared inside each program of the PLC.
            // These need absolute addresses, which AbsFBDBlockAllocation resolved earlier.
            foreach (object o in plc.GetAllPrograms())
            {
                Program program = (Program)o;
                foreach (Variable v in program.Variables)
                {
                    if (v is MemoryVariable && v.MemoryType == Variable.MemoryTypes.NOTVOLATILE)
                    {
                        bool isdefault;
                        byte[] buffer = ((MemoryVariable)v).GetDefaultBuffer(out isdefault);
                        if (isdefault == false)
                        {
                            if (buffer != null)
                            {
                                if (v.Type == Pin.Types.BIT)
                                {
                                    inhx32.AddBitBlock(v.AbsoluteAddress, (buffer[0] == 0 ? false : true), v.Bit);
                                }
                                else
                                {
                                    inhx32.AddBlock(v.AbsoluteAddress, buffer);
                                }
                            }
                        }
                    }
                }
            }

            try
            {
                inhx32.WriteFile(file);
            }
            catch (Exception ex)
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
            }//try
        }





        /// <summary>
        /// Crea il file <plc>.HEX con l'immagine del codice eseguibile compilato
        /// </summary>
        /// <param name="plc"></param>
        private void CreateProgramsHEXPLCFile(PLC plc)
        {
            // The scheduler capacity symbols are parsed as bytes, so a value above FF fails
            // Convert.ToByte and is reported as a syntax error.
            const string TXT_SCHEDULER_MAXSCHEDULEDMODULES = "SCHEDULER_MAXSCHEDULEDMODULES";
            const string TXT_SCHEDULER_MAXSCHEDULEDMODULETYPES = "SCHEDULER_MAXSCHEDULEDMODULETYPES";
            string file;
            ArrayList primitivemodules;
            ArrayList allmodules;

            // Error count at entry. Both the Scheduling rows and the program HEX file depend on no
            // error being added from here on.
            int oldErrors = App.Errors.Count;
            // The shared program list and the diagnostics are reset, so counts from a previous PLC
            // do not carry over.
            ProgramsToCompile.Clear();
            plc.CompilerDiagnostic.Reset();

            #region Scheduler
            //Carica il numero di modules allocabili
            if (this.m_symbols.Contains(TXT_SCHEDULER_MAXSCHEDULEDMODULES))
            {
                try
                {
                    plc.CompilerDiagnostic.MaxScheduledModules =
                        Convert.ToByte((string)this.m_symbols[TXT_SCHEDULER_MAXSCHEDULEDMODULES], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), TXT_SCHEDULER_MAXSCHEDULEDMODULES);
                    App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), TXT_SCHEDULER_MAXSCHEDULEDMODULES);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //Carica il numero di modules types allocabili
            if (this.m_symbols.Contains(TXT_SCHEDULER_MAXSCHEDULEDMODULETYPES))
            {
                try
                {
                    plc.CompilerDiagnostic.MaxScheduledModuleTypes =
                        Convert.ToByte((string)this.m_symbols[TXT_SCHEDULER_MAXSCHEDULEDMODULETYPES], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), TXT_SCHEDULER_MAXSCHEDULEDMODULETYPES);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), TXT_SCHEDULER_MAXSCHEDULEDMODULETYPES);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }
            #endregion Scheduler





            //Libera i moduli PID
            plc.VMArea.ClearAllocations();
            // The VM byte and bit allocations are dropped before the programs compile, so blocks
            // allocate them afresh.
            plc.VMBitArea.ClearAllocations();

            App.AddOutputString(App.Resources.GetString("REBUILD_PLC_GENERATEPROGRAMS"));

            // i walks ProgramsFileTypes in step with ProgramsFile. It therefore has to advance on
            // every path, including the skip after a load error.
            int i = 0;

            foreach (string name in plc.ProgramsFile)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_COMPILEPROGRAM"), name));

                Program program = null;

                //Controlla se il programma è stato precaricato dopo un focususercontrol evento
                foreach (Program openp in plc.OpenPrograms)
                {
                    // A copy already open in an editor is preferred over the file. Programs are
                    // matched by Name.
                    if (openp.Name == name)
                    {
                        program = openp;
                        break;
                    }
                }

                if (program == null)
                {
                    //Carica il programma dal path di compilazione
                    try
                    {
                        // Only the type tag "FBDProgram" is loaded from disk, and program.PLC
                        // links the result to this PLC. Any exception in this block reports the
                        // file as unloadable, and the program is left out of the build.
                        if ((string)plc.ProgramsFileTypes[i] == "FBDProgram")
                        {
                            program = FBDProgram.Load(Program.GetFileName(plc, name));
                        }
                        program.PLC = plc;
                    }
                    catch
                    {
                        App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTLOADPROGRAM"), Program.GetFileName(plc, name)),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        i++;
                        continue;
                    }
                }

                // Saved before compiling. ClearCompile then drops any earlier compile state, and
                // Compile receives this compiler instance.
                program.Save();  //E' sempre necessario provocare un salvataggio per avere la copia del .gbl attuale

                //Compila il programma
                program.ClearCompile();
                program.Compile(this);
                //Accoda il programma alla lista dei programmi compilati.

                ProgramsToCompile.Add(program);

                // Only programs that loaded reach the list, so ProgramsToCompile can be shorter
                // than ProgramsFile.
                i++;
            }

            ///Inizia la fase di scheduling specializzata in base al PLC
            FillScheduler(plc, ProgramsToCompile, out primitivemodules, out allmodules);

            //
            //Check DUPLICATE NAMES
            //
            for (int j = 0; j < primitivemodules.Count; j++)
            {
                // Only the five block types listed are checked as the first block of a pair. Names
                // are compared after ToLower, and each pair is reported once because k starts
                // after j. A match adds a warning that names both programs.
                Block blockJ = primitivemodules[j] as Block;

                if (blockJ is TimerBlock || blockJ is PIDBlock ||
                    blockJ is ROnOffBlock || blockJ is CompensatorBlock || blockJ is POnOffBlock)
                {
                    for (int k = j + 1; k < primitivemodules.Count; k++)
                    {
                        Block blockK = primitivemodules[k] as Block;

                        if (blockJ != null && blockK != null)
                        {
                            if (blockJ.Name.ToLower() == blockK.Name.ToLower())
                            {
                                App.AddWarning(new Warning(string.Format(ResStrings.REBUILD_WARNING_DUPLICATENAME, blockJ.Name),
                                                       plc.Name + "(" + ((Program)blockJ.Diagram.Parent).Name + "-" + ((Program)blockK.Diagram.Parent).Name + ")"));
                            }
                        }
                    }//for k
                }//if
            }//for j

            //
            //Alloca il buffer di configurazione
            //
            AllocateWorkingBuffer(plc, ref primitivemodules);

            //Copia i valori dei setpoints di default e
            //ne assegna gli indirizzi nell'area di memoria
            AllocateSetpointBuffer(plc, ref primitivemodules);

            // Order matters here. Work and setpoint buffers are allocated first, so the module
            // addresses exist when blocks fill in absolute addresses. The configuration buffer is
            // then assembled from the filled blocks, and the setpoints image is written last.
            AbsFBDBlockAllocation(plc, ref allmodules);

            //
            //Copia la configurazione dei Blocks al posto giusto
            //in base agli indirizzi calcolati
            //
            this.FillConfigurationBuffer(plc, ref primitivemodules);

            //
            //Crea il file di configurazione per i setpoints
            //
            this.CreateSetpointsHEXPLCFile(plc, ref primitivemodules, ref allmodules);


            // Summary of each capacity used against its maximum, taken from CompilerDiagnostic and
            // the buffers.
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALPROGRAMS"), plc.CompilerDiagnostic.TotalScheduledModules, plc.CompilerDiagnostic.MaxScheduledModules));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALTYPESPROGRAMS"), plc.CompilerDiagnostic.TotalScheduledModuleTypes, plc.CompilerDiagnostic.MaxScheduledModuleTypes));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALWORKBUFFER"), plc.CompilerDiagnostic.TotalWorkingBufferFilled, plc.WorkBuffer.MaxLength));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALBACKUPWORKBUFFER"), plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled, plc.BackupWorkBuffer.MaxLength));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALSETPOINTBUFFER"), plc.CompilerDiagnostic.TotalSetpointBufferFilled, plc.SetpointsBuffer.MaxLength));

            //-------------------------------------------------------------
            //Genera il file .HEX
            //Inserimento tabelle di transcodifica e tempi di scansione=
            //-------------------------------------------------------------
            file = plc.ProgramsHEXFilePath;
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));

            INHX32 inhx32 = new INHX32();
            int address, modulesAddress, typesAddress;
            string symbol, sizesymbol;
            int iFieldAddress;

            // Base addresses of the two scheduler lists. They stay 0 if a symbol is missing, and
            // they serve as bases for the Scheduling rows built at the end.
            modulesAddress = 0;
            typesAddress = 0;
            symbol = "SCHEDULERPROGRAMLISTBUFFER_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    address = Convert.ToInt32((string)m_symbols[symbol], 16);
                    modulesAddress = address;

                    App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), symbol, address, plc.SchedulerProgramList.Length));
                    // The list FillScheduler filled is placed as it is: one ISC byte per module, a
                    // 0 terminator and a CRC.
                    inhx32.AddBlock(address, plc.SchedulerProgramList);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "SCHEDULERPROGRAMTYPELISTBUFFER_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    address = Convert.ToInt32((string)m_symbols[symbol], 16);
                    typesAddress = address;

                    App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), symbol, address, plc.SchedulerProgramList.Length));
                    // The ISC type list built by FillScheduler goes at its own linker address. The
                    // log line reports the length of the program list.
                    inhx32.AddBlock(address, plc.SchedulerTypeList);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }


            symbol = "CONFIGURATIONBUFFER_ADDRESS";
            sizesymbol = "CONFIGURATIONBUFFER_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    // ConfigurationBufferMaxLen comes from CONFIGURATIONBUFFER_LEN inside the same
                    // try, without a Contains test.
                    iFieldAddress = Convert.ToInt32((string)m_symbols[symbol], 16);

                    plc.ConfigurationBufferAddress = iFieldAddress;
                    plc.ConfigurationBufferMaxLen = Convert.ToInt32((string)m_symbols[sizesymbol], 16);

                    App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), symbol, iFieldAddress, plc.ConfigurationBuffer.Length));

                    // Stand-alone PLCs get a fixed 256-byte block. All of ConfigurationBuffer
                    // except its last two CRC bytes is copied in, the rest stays zero, and a new
                    // CRC is computed over bytes 0 to 253. A buffer longer than 256 bytes is an
                    // error.
                    if (plc is StandAlonePLC)
                    {
                        byte[] buffer = new byte[256];
                        if (plc.ConfigurationBuffer.Length <= buffer.Length)
                        {
                            System.Array.Copy(plc.ConfigurationBuffer, buffer, plc.ConfigurationBuffer.Length - 2);
                            ushort iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
                            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0x00FF);
                            buffer[buffer.Length - 1] = (byte)(iCRC16 >> 8);
                            inhx32.AddBlock(iFieldAddress, buffer);
                        }
                        else
                        {
                            //errore
                            App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_CONFIGBUFFERFULL"),
                                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        }
                    }
                    else
                    {
                        // Other PLCs get the buffer as built, with its own length header and CRC.
                        inhx32.AddBlock(iFieldAddress, plc.ConfigurationBuffer);
                    }

                    //Traslo il campo dei moduli dello scheduler riportando
                    //gli indirizzi in posizione relativa al buffer di configurazione delle PLC
                    int moduleAddress = iFieldAddress + 2;
                    // FillConfigurationBuffer stored block offsets relative to the first data
                    // byte. Adding the address plus 2, to skip the length header, makes them
                    // absolute: address 0x6000 and offset 40 give 0x602A. Packed blocks share
                    // their head's offset and are shifted too. Adding twice would move them again.
                    foreach (CodeBlock c in primitivemodules)
                    {
                        c.PrimitiveModule.ConfigurationBufferAddress += moduleAddress;
                        if (c.PackedBlocks != null)
                        {
                            foreach (CodeBlock cpacked in c.PackedBlocks)
                            {
                                cpacked.PrimitiveModule.ConfigurationBufferAddress += moduleAddress;
                            }
                        }
                    }

                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }


            //CONFIGURATION BUFFER - VERSIONS BUFFER
            symbol = "CONFIGURATIONBUFFERVERSIONS_ADDRESS";
            sizesymbol = "CONFIGURATIONBUFFERVERSIONS_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    //Versions offset
                    address = Convert.ToInt32((string)m_symbols[symbol], 16);
                    int size = Convert.ToInt32((string)m_symbols[sizesymbol], 16);

                    App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), symbol, address, size));

                    // The versions buffer comes from the PLC. The size symbol is only logged.
                    inhx32.AddBlock(address, plc.GetVersionsBuffer());
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                //Il dato non c'è più passo a tabelle hash in .h
                string msg = string.Format(App.Resources.GetString("REBUILD_MESSAGE_VERSIONMESSAGE"), symbol);
                // A missing versions symbol adds only a message, not an error.
                App.AddMessage(new Message(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }



            //
            //Condivisione variabili
            //

            //Identifica se ci sono variabili condivise impostate
            //determinando se esiste un indirizzo valido per il primo "slot dati"
            int nivvsAddress = 0;
            // Address and length of the shared-variable area. If the symbols are missing they stay
            // 0, and errors are added.
            int nivvsMaxLen = 0;
            int RS485len = 0;

            symbol = "SVAREA_ADDRESS";
            sizesymbol = "SVAREA_LEN";

            if (this.m_symbols.Contains(symbol))
            {
                try
                {
                    nivvsAddress = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            if (this.m_symbols.Contains(sizesymbol))
            {
                try
                {
                    nivvsMaxLen = Convert.ToInt32((string)this.m_symbols[sizesymbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), sizesymbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), sizesymbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }


            // IOPointer gathers the unpacked I2C area addresses that CreateI2CBuffer and
            // Create485IOBuffer need.
            IOPointer ioOffsets = new IOPointer();

            #region i2cloading
            symbol = "I2C_DI_UNPACKED_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    // Every I2C area address below follows the same rule: a missing symbol adds a
                    // "missing variable" error, and a bad value adds a syntax error.
                    ioOffsets.DIAddress = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "I2C_DO_UNPACKED_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    ioOffsets.DOAddress = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "I2C_AI_UNPACKED_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    ioOffsets.AIAddress = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "I2C_AO_UNPACKED_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    ioOffsets.AOAddress = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            #endregion i2cloading


            byte[] sharedBuffer;
            // Only the master builds the shared buffer, and it sets RS485len from it. Other PLCs
            // use 672 zero bytes, and RS485len stays 0 at this point.
            if (plc.Master)
            {
                // BUILD SHARED SETTINGS
                sharedBuffer = plc.Project.CreateSharedBuffer(out RS485len, nivvsAddress, nivvsMaxLen);
            }
            else
            {
                // BUILD SHARED SETTINGS FOR DUMMY
                sharedBuffer = new byte[672];
            }

            // Twelve-byte AI and DO buffers that the I2C and 485 builders fill. They are later
            // copied to fixed offsets in the exchange data.
            byte[] i2cAIbuffer = new byte[12];
            byte[] i2cDObuffer = new byte[12];

            int i2clen;

            byte[] i2cbuffvars;
            i2cbuffvars = plc.CreateI2CBuffer(out i2clen, ref ioOffsets, ref i2cAIbuffer, ref i2cDObuffer);

            int var_messaggi_nivv_addr;
            int var_messaggi_nivv_iodata;

            // Records are 14 bytes each. With RS485len 3 from the shared buffer,
            // var_messaggi_nivv_addr is 42. Create485IOBuffer may then raise RS485len, for example
            // to 5, which puts var_messaggi_nivv_iodata at 70.
            var_messaggi_nivv_addr = RS485len * 14;
            byte[] d485ioBuff = plc.Create485IOBuffer(ref RS485len, ref ioOffsets, ref i2cAIbuffer, ref i2cDObuffer);
            var_messaggi_nivv_iodata = RS485len * 14;
            int messageOffset;
            // I2C records are 11 bytes each, so with 4 entries the message blocks start at byte
            // 44. The offset is taken before the message loop adds to i2clen.
            messageOffset = i2clen * 11;

            byte[] pBuffer = null;
            byte[] localbuffer = null;

            #region AddRest

            // Every MessageBlock in the diagrams of every FBD program adds one entry: an I2C entry
            // (pBuffer and i2clen) when I2CMode is set, otherwise an RS485 entry (localbuffer and
            // RS485len).
            foreach (Program programtocompile in plc.GetAllPrograms()) //Legge per tutti i programmi del PLC
            {
                if (programtocompile is FBDProgram) //Se il programma è di tipo FBD
                {
                    foreach (Diagram dgr in ((FBDProgram)programtocompile).Diagrams) //Legge tutti i subblocks del diagram selezionato
                    {
                        foreach (Block b in dgr.Blocks)
                        {
                            if (b is MessageBlock) //Se il blocco analizzato è di tipo messaggio, prende i campi di istanza
                            {
                                if (((MessageBlock)b).I2CMode) //Se è stato settato I2C tra i parametri
                                {
                                    ((MessageBlock)b).AddI2CBuffer(ref pBuffer, ref i2clen);
                                }
                                else
                                {
                                    ((MessageBlock)b).AddRS485Buffer(ref localbuffer, ref RS485len);
                                }
                            }
                        }
                    }
                }
            }

            // Everything below shares one try. Any failure, such as a buffer too short for an
            // Array.Copy or a count above 255, adds a single "cannot allocate" error.
            try
            {
                //Now added the I2CMessages
                System.Array.Copy(d485ioBuff, var_messaggi_nivv_addr, sharedBuffer, var_messaggi_nivv_addr, d485ioBuff.Length - var_messaggi_nivv_addr);

                // The 485 IO records from var_messaggi_nivv_addr on have just been copied over the
                // same region of the shared buffer. The RS485 message entries now go after the IO
                // records, at var_messaggi_nivv_iodata.
                if (localbuffer != null)
                {
                    Array.Copy(localbuffer, 0, sharedBuffer, var_messaggi_nivv_iodata, localbuffer.Length);
                }

                // I2C message entries are appended after the existing I2C records, at
                // messageOffset.
                if (pBuffer != null)
                {
                    Array.Copy(pBuffer, 0, i2cbuffvars, messageOffset, pBuffer.Length);
                }

                //copy the nivvs no matter what so addr gets initialized
                Array.Copy(sharedBuffer, 0, plc.Settings.ExchangeData.Buffer, 336, sharedBuffer.Length);

                //set some plc settings for IO
                plc.I2CMessages = i2clen;
                // The final I2C and RS485 counts, after the message blocks were added, are kept on
                // the PLC.
                plc.RS485CMessages = RS485len;

                // Modbus on the second serial port is switched off (EnableModbus 0) when RS485
                // messages exist, and on otherwise.
                if (RS485len > 0)
                {
                    plc.Settings.Serial2.EnableModbus = 0;
                }
                else
                {
                    plc.Settings.Serial2.EnableModbus = 1;
                }

                // builbs the original i2c memory layout utilized to current
                Array.Copy(i2cbuffvars, 0, plc.Settings.ExchangeData.Buffer, 2, i2cbuffvars.Length);
                // builbs the new ai i2c memory layout
                Array.Copy(i2cAIbuffer, 0, plc.Settings.ExchangeData.Buffer, 320, i2cAIbuffer.Length);
                // builbs the new do i2c memory layout
                Array.Copy(i2cDObuffer, 0, plc.Settings.ExchangeData.Buffer, 304, i2cDObuffer.Length);

                // set count for i2cops
                plc.Settings.ExchangeData.Buffer[1] = Convert.ToByte(RS485len);
                // Exchange-data layout: byte 0 is the I2C count, byte 1 the RS485 count, I2C
                // records start at byte 2, DO at 304, AI at 320, and the shared buffer at 336.
                // Convert.ToByte throws above 255. CalcCRC has to follow all of these writes.
                plc.Settings.ExchangeData.Buffer[0] = Convert.ToByte(i2clen);
                plc.Settings.ExchangeData.CalcCRC();

                #region AddI2CVALUES WHEN NO PROGRAM
                // The finished exchange-data buffer is placed at EXCHANGEDATATABLE_ADDRESS. If
                // that symbol is missing, an error is added.
                symbol = "EXCHANGEDATATABLE_ADDRESS";
                if (m_symbols.Contains(symbol))
                {
                    int iAddress = 0;
                    try
                    {
                        iAddress = Convert.ToInt32((string)m_symbols[symbol], 16);

                        App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_ALLOCATEBLOCK"), symbol, iAddress, plc.Settings.ExchangeData.Buffer.Length));
                    }
                    catch
                    {
                        string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                        App.AddError(new Error(msg,
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }

                    inhx32.AddBlock(iAddress, plc.Settings.ExchangeData.Buffer);
                }
                else
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
                #endregion AddI2CVALUES WHEN NO PROGRAM

            }
            catch
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTALLOCATEBLOCK"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }
            #endregion AddRest


            #region ADD CONST
            // Constant values: stand-alone PLCs use the PLC's own CVAREA_ADDRESS and
            // GetConstantBuffer2. Other PLCs use the CVArea address that AbsFBDBlockAllocation
            // read from the linker.
            if (plc is StandAlonePLC)
            {
                inhx32.AddBlock((plc as StandAlonePLC).CVAREA_ADDRESS, plc.GetConstantBuffer2(ref ProgramsToCompile));
            }
            else
            {
                inhx32.AddBlock(plc.CVArea.Address, plc.GetConstantBuffer(ref ProgramsToCompile));
            }

            #endregion ADD CONST


            //Effettua un altro salvataggio => Provoca ricompilazione => FBDBlocks variables get defined
            //Serve per inserire le variabili definite dalle funzioni nella lista delle variabili.
            foreach (Program program in ProgramsToCompile)
            {
                // Runs even when errors were found, so the saved programs reflect this compile
                // whatever the outcome.
                program.Save();
            }

            if (App.Errors.Count == oldErrors)
            {
                // The Scheduling rows are rebuilt only if no error was added. Each row mirrors one
                // scheduled module. ProgramPositionAddress is the list base plus the module's
                // index: with base 0x5000, the third module gets 0x5002.
                plc.Scheduling.Clear();
                int j = 0;
                plc.LastPLCSchedulingTime = plc.SchedulingMilliseconds();
                foreach (CodeBlock cb in primitivemodules)
                {
                    Schedulated scheduling = new Schedulated();
                    scheduling.Name = cb.Name;
                    scheduling.ModuleType = cb.GetType().Name;
                    scheduling.TimeToRun = cb.TimeToRun;
                    scheduling.ISC = cb.PrimitiveModule.ISC;
                    // TypeListPosition is the record's byte position from FillScheduler, made
                    // absolute with the type list base.
                    scheduling.TypeListPosition = cb.TypeListPosition + typesAddress;
                    scheduling.ProgramPositionAddress = modulesAddress + j;
                    scheduling.EntryPoint = cb.EntryPoint;
                    scheduling.RunMode = cb.RunMode;
                    scheduling.QuantumTime = cb.QuantumTime;
                    // Blocks whose diagram does not belong to a Program get an empty program name.
                    if (cb.Diagram.Parent is Program)
                    {
                        scheduling.ProgramName = ((Program)cb.Diagram.Parent).Name;
                    }
                    else
                    {
                        scheduling.ProgramName = "";
                    }
                    scheduling.Cycles = cb.Cycles;
                    scheduling.MultipleRun = cb.MultipleRun;

                    // The configuration address is already absolute, because it was shifted when
                    // the buffer was placed above.
                    scheduling.ConfigurationBufferAddress = cb.PrimitiveModule.ConfigurationBufferAddress;
                    scheduling.ConfigurationBufferLen = cb.PrimitiveModule.ConfigurationBufferLen;

                    scheduling.SetpointsBufferAddress = cb.PrimitiveModule.SetpointsBufferAddress;
                    scheduling.SetpointsBufferLen = cb.PrimitiveModule.SetpointsBufferLen;

                    scheduling.WorkingBufferAddress = cb.PrimitiveModule.WorkingBufferAddress;
                    scheduling.WorkingBufferLen = cb.PrimitiveModule.WorkingBufferLen;

                    scheduling.BackupWorkingBufferAddress = cb.PrimitiveModule.BackupWorkingBufferAddress;
                    scheduling.BackupWorkingBufferLen = cb.PrimitiveModule.BackupWorkingBufferLen;


                    scheduling.ParentBlock = cb;

                    plc.Scheduling.Add(scheduling);
                    j++;
                }

                // If the schedule is too slow, cycle counts from SchedulerCycle + 1 upward are
                // tried until ExecutionTimeValid accepts the time. The search gives up once the
                // count passes 250. The error reports the computed, current and recommended times.
                if (!plc.ExecutionTimeValid())
                {
                    double calcTime = plc.CalcExecutionTime();
                    double LastPLCSchedulingTime = plc.SchedulingMilliseconds();
                    double RecommendedTime = LastPLCSchedulingTime;
                    int SchedulerCycles = plc.Settings.Scheduler.SchedulerCycle + 1;
                    while (!plc.ExecutionTimeValid((int)RecommendedTime))
                    {
                        RecommendedTime = plc.SchedulingMilliseconds(SchedulerCycles);
                        if (SchedulerCycles > 250) { break; }
                        SchedulerCycles++;
                    }

                    App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_EXECUTIONTIMEEXECEDED"),
                                               calcTime, LastPLCSchedulingTime, RecommendedTime),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }

            if (App.Errors.Count == oldErrors)
            {
                // The program image is written only if neither the build nor the timing check
                // added an error.
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file));
                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }
        }





        /// <summary>
        /// Riempie il buffer di configurazione del plc
        /// Dalla revisione 3 i dati di FS non vengono più memorizzati
        /// ViceVersa viene memorizzata la variabile di versione
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="primitivemodules"></param>
        private void FillConfigurationBuffer(PLC plc, ref ArrayList primitivemodules)
        {

            int offset;
            // Concatenates the configuration bytes of each unpacked module. Packed blocks add no
            // bytes of their own; they take their head's offset and length.
            ArrayList configurationBytes = new ArrayList(1024);

            offset = 0;

            ushort iDataCRC16;

            foreach (CodeBlock cb in primitivemodules)
            {
                if (!cb.Packed)
                {
                    byte[] subbuffer = cb.GetConfigurationBuffer();
                    configurationBytes.AddRange(subbuffer);
                    // Offsets are relative to the byte after the 2-byte length header.
                    // CreateProgramsHEXPLCFile later adds the absolute base.
                    cb.PrimitiveModule.ConfigurationBufferAddress = offset;
                    cb.PrimitiveModule.ConfigurationBufferLen = subbuffer.Length;

                    if (cb.PackedBlocks != null)
                    {
                        foreach (CodeBlock packed in cb.PackedBlocks)
                        {
                            packed.PrimitiveModule.ConfigurationBufferAddress = offset;
                            packed.PrimitiveModule.ConfigurationBufferLen = subbuffer.Length;
                        }
                    }

                    offset += subbuffer.Length;
                }
            }

            // Layout: a 2-byte length, the data, then a 2-byte CRC. The length counts the data
            // plus 2: 100 data bytes give a header of 102 in a 104-byte buffer.
            plc.ConfigurationBuffer = new byte[configurationBytes.Count + 2 + 2];

            //Mette la lunghezza dei messaggi
            plc.ConfigurationBuffer[0] = (byte)((configurationBytes.Count + 2) & 0xFF);
            plc.ConfigurationBuffer[1] = (byte)(((configurationBytes.Count + 2) & 0xFF00) >> 8);
            for (int j = 0; j < configurationBytes.Count; j++)
            {
                plc.ConfigurationBuffer[j + 2] = (byte)configurationBytes[j];
            }

            // The CRC covers the header and the data, and is stored low byte first.
            iDataCRC16 = Modbus.CRC16(plc.ConfigurationBuffer, plc.ConfigurationBuffer.Length - 2);
            plc.ConfigurationBuffer[plc.ConfigurationBuffer.Length - 2] = (byte)(iDataCRC16 & 0xFF);
            plc.ConfigurationBuffer[plc.ConfigurationBuffer.Length - 1] = (byte)((iDataCRC16 & 0xFF00) >> 8);
        }








        /// <summary>
        /// Prepara l'area di scheduling con i moduli da eseguire
        /// </summary>
        /// <param name="programsToSchedule">Lista dei programmi da schedulare</param>
        /// <param name="primitivemodules">IN/OUT Contiene in uscita la lista dei blocchi primitivi</param>
        /// <param name="allmodules">Contiene in uscita la lista di tutti i moduli (primitivi e non)</param>
        private void FillScheduler(PLC plc, ArrayList programsToSchedule, out ArrayList primitivemodules, out ArrayList allmodules)
        {
            // Both lists are new on each call; the out parameters replace the caller's lists.
            primitivemodules = new ArrayList(50);
            allmodules = new ArrayList(50);


            App.AddOutputString(App.Resources.GetString("REBUILD_SCHEDULE_START"));

            // Next free index in SchedulerProgramList. ScheduleFBDBlocks advances it for every
            // unpacked module, sub-diagrams included.
            int nextISCtoinsert = 0;

            // The distinct ISC codes seen, in first-seen order, fed by ScheduleFBDBlocks.
            ArrayList ISCs = new ArrayList(); //Contiene la lista degli ISC incontrati

            //Azzera l'array utilizzato per lo scheduling
            Array.Clear(plc.SchedulerProgramList, 0, plc.SchedulerProgramList.Length);


            foreach (Program p in programsToSchedule)
            {
                if (p is FBDProgram)
                {
                    FBDProgram f = (FBDProgram)p;
                    foreach (Diagram d in f.Diagrams)
                    {
                        this.ScheduleFBDBlocks(plc, d, ISCs, ref nextISCtoinsert, ref primitivemodules);
                        // allmodules gets every block of each program diagram, including packed
                        // and non-code blocks. Blocks of sub-diagrams that ScheduleFBDBlocks
                        // reaches are not added here.
                        foreach (Block b in d.Blocks)
                        {
                            allmodules.Add(b);
                        }
                    }
                }
            }

            // Two bytes past the terminator must fit: with a 64-byte list, the module bytes must
            // end by index 61 for the 0 and the CRC to follow.
            if (nextISCtoinsert <= plc.SchedulerProgramList.Length - 3)
            {

                // A 0 byte ends the list of ISC codes.
                plc.SchedulerProgramList[nextISCtoinsert++] = 0; //Aggiunge lo 0 terminatore di lista
                ushort iCRC16 = 0;

                // Stand-alone PLCs take the CRC of the first 14 bytes and store it at the end of
                // the array. Other PLCs take the CRC of the entries plus the terminator and store
                // it right after them.
                if (plc is StandAlonePLC)
                {
                    iCRC16 = Modbus.CRC16(plc.SchedulerProgramList, 14);
                    plc.SchedulerProgramList[plc.SchedulerProgramList.Length - 2] = (byte)(iCRC16 & 0xFF);
                    plc.SchedulerProgramList[plc.SchedulerProgramList.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
                }
                else
                {
                    //Calcolo del CRC della lista
                    iCRC16 = Modbus.CRC16(plc.SchedulerProgramList, nextISCtoinsert);
                    plc.SchedulerProgramList[nextISCtoinsert++] = (byte)(iCRC16 & 0xFF);
                    plc.SchedulerProgramList[nextISCtoinsert] = (byte)((iCRC16 & 0xFF00) >> 8);
                }

                // The number of distinct ISCs becomes the scheduled module-type count.
                plc.CompilerDiagnostic.TotalScheduledModuleTypes = ISCs.Count;
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_SCHEDULERPROGRAMLIST_CALCCRC"), iCRC16));

                int entrypoint;
                int position;  //Posizione dei campi dell'ISC sulla lista
                int listLength = 2;

                byte iscMax = 0;
                Array.Clear(plc.SchedulerTypeList, 0, plc.SchedulerTypeList.Length);
                //Allocazione del vettore che ospita la lista degli ISC da richiamare
                //e le informazioni correlate {[isc][Entrypoint][configaddr][wrkaddr][bwrkaddr]}

                foreach (byte isc in ISCs)
                {
                    if (isc > iscMax)
                    {
                        iscMax = isc;
                    }
                }

                // Type list: a 2-byte length, then one 7-byte record per ISC up to the highest one
                // seen, indexed by ISC, even where codes in between are unused. A highest ISC of 5
                // gives 2 + 35 = 37. ISC 3's record starts at 2 + 2 × 7 = 16. Each record holds
                // flags, a 3-byte entry point, the config size, the work size and the backup size.
                listLength = 2 + (iscMax * 7);

                foreach (byte isc in ISCs)
                {
                    position = 2 + ((isc - 1) * 7);

                    // The per-ISC symbols end in two hex digits plus H. ISC 10 gives "_0AH", so
                    // the lookups are MODULE_FLAGS_0AH, MODULE_CFGB_0AH and so on.
                    string iscsymbol = "_" + string.Format("{0:X2}H", isc);

                    string flagssymbol = "MODULE_FLAGS" + iscsymbol;
                    string cfgsymbol = "MODULE_CFGB" + iscsymbol;
                    string wrksymbol = "MODULE_WRKB" + iscsymbol;
                    string bwrksymbol = "MODULE_BWRKB" + iscsymbol;

                    if (m_symbols.Contains(flagssymbol)==false || m_symbols.Contains(cfgsymbol)==false
                        || m_symbols.Contains(wrksymbol)==false || m_symbols.Contains(bwrksymbol)==false)
                    {
                        // A missing table symbol adds an error, and this record stays zero.
                        App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGSCHEDULETABLE"), string.Format("{0:X2}H", isc)),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                    else
                    {

                        //Configuration
                        plc.SchedulerTypeList[position] = Convert.ToByte((string)m_symbols[flagssymbol], 16);

                        //Entity point
                        entrypoint = Convert.ToInt32((string)m_symbols["MODULE_CALLADDRESS" + iscsymbol], 16);
                        // MODULE_CALLADDRESS is not tested with Contains. Only the low three bytes
                        // of the entry point are kept, low byte first: 0x012345 is stored as 45 23
                        // 01.
                        byte[] entrbuff = new byte[4];
                        entrbuff = BitConverter.GetBytes(entrypoint);
                        plc.SchedulerTypeList[position + 1] = entrbuff[0];
                        plc.SchedulerTypeList[position + 2] = entrbuff[1];
                        plc.SchedulerTypeList[position + 3] = entrbuff[2];

                        //Configuration Block size
                        plc.SchedulerTypeList[position + 4] = Convert.ToByte((string)m_symbols[cfgsymbol], 16);

                        //Working Block size
                        plc.SchedulerTypeList[position + 5] = Convert.ToByte((string)m_symbols[wrksymbol], 16);

                        //Backup Working Block size
                        plc.SchedulerTypeList[position + 6] = Convert.ToByte((string)m_symbols[bwrksymbol], 16);

                        // Every scheduled module with this ISC receives the entry point, the
                        // record position, and a run mode taken from the low two bits of the flags
                        // (flags 0x07 give 3).
                        foreach (CodeBlock p in primitivemodules)
                        {
                            if (p.PrimitiveModule.ISC == isc)
                            {
                                p.EntryPoint = entrypoint;
                                p.TypeListPosition = position;
                                p.RunMode = plc.SchedulerTypeList[position] & 0x03;
                            }
                        }
                    }
                }//foreach

                //Il buffer comincia con 2 byte di lunghezza ed è seguito dal CRC
                plc.SchedulerTypeList[0] = (byte)(listLength & 0xFF);
                plc.SchedulerTypeList[1] = (byte)((listLength & 0xFF00) >> 8);

                // The CRC covers the header and the records, and is stored right after them, so
                // the array needs at least listLength + 2 bytes.
                iCRC16 = Modbus.CRC16(plc.SchedulerTypeList, listLength);
                plc.SchedulerTypeList[listLength] = (byte)(iCRC16 & 0xFF);
                plc.SchedulerTypeList[listLength + 1] = (byte)((iCRC16 & 0xFF00) >> 8);

                App.AddOutputString(App.Resources.GetString("REBUILD_SCHEDULE_END"));
            }
            else
            {
                // When the list is full, the error reports the capacity as the length minus 3, and
                // the type list is not built.
                App.AddError(new Error(string.Format(ResStrings.REBUILD_SCHEDULERFULL, plc.SchedulerProgramList.Length - 3)));
            }
        }





        /// <summary>
        /// Decides packing for the logic gates of one diagram, then appends the ISC of every
        /// unpacked code block to the program list. It recurses into a sub-diagram right after that
        /// sub-diagram's block, so a parent's modules come before its children's.
        /// </summary>
        private void ScheduleFBDBlocks(PLC plc, Diagram diagram, ArrayList ISCs, ref int nextISCtoinsert, ref ArrayList primitivemodules)
        {



            // Packing state is reset on the logic gates first, so flags from an earlier build do
            // not survive.
            foreach (Block b in diagram.Blocks)
            {
                if (b is CodeBlock && b is LogicGateBlock)
                {
                    ((CodeBlock)b).PackedBlocks = null;
                    ((CodeBlock)b).Packed = false;
                }
            }


            CodeBlock last = null;
            CodeBlock current = null;

            // With PackedFull, gates need not be next to each other. last is the current head, and
            // each later gate that IsEqualToPack it joins its PackedBlocks until MaxPacked is
            // reached. When the head is full, last becomes null and the next gate starts a new
            // head. A gate that does not match stays unpacked but does not end the head.
            if (plc.PLCCompilerSettings.DisablePacking == false)
            {
                //
                //Packing Full ON ->
                //Impacchetamento Package tra tutti i blocchi del diagram
                //anche a cavallo delle funzioni
                if (plc.PLCCompilerSettings.PackedFull == true)
                {
                    for (int j = 0; j < diagram.Blocks.Count; j++)
                    {
                        if (diagram.Blocks[j] is CodeBlock && diagram.Blocks[j] is LogicGateBlock)
                        {
                            if (last == null) { last = (CodeBlock)diagram.Blocks[j]; }
                            else
                            {
                                current = (CodeBlock)diagram.Blocks[j];
                                if (last.IsEqualToPack(current) && last.Diagram == current.Diagram)
                                {
                                    if (last.PackedBlocks == null) { last.PackedBlocks = new ArrayList(); }
                                    if (last.PackedBlocks.Count < last.MaxPacked)
                                    {
                                        current.Packed = true;
                                        last.PackedBlocks.Add(current);
                                    }
                                    else
                                    {
                                        last = null;
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    //
                    //Packing Package Full OFF -> Impacchetamento in modo placcato.
                    for (int j = 0; j < diagram.Blocks.Count; j++)
                    {
                        // Otherwise only runs of code blocks pack. A non-gate code block ends the
                        // run; non-code blocks do not. A mismatch or a full head ends the run too,
                        // and the gate that broke it becomes the new head. Example: AND1 AND2 AND3
                        // TIMER AND4 with MaxPacked 1 gives heads AND1 (packing AND2), AND3 and
                        // AND4.
                        if(diagram.Blocks[j] is CodeBlock)
                        {
                            if(diagram.Blocks [j] is LogicGateBlock)
                            {

                                if(last!=null)
                                {
                                    current=(CodeBlock)diagram.Blocks [j];
                                    if(last.IsEqualToPack(current) && last.Diagram == current.Diagram)
                                    {
                                        if(last.PackedBlocks==null){ last.PackedBlocks=new ArrayList();}

                                        if(last.PackedBlocks.Count < last.MaxPacked)
                                        {
                                            current.Packed=true;
                                            last.PackedBlocks.Add(current);
                                        }
                                        else
                                        {
                                            last=null;
                                        }
                                    }
                                    else
                                    {
                                        last=null;
                                    }

                                }

                                if(diagram.Blocks [j] is CodeBlock && last==null)
                                {
                                    last=(CodeBlock) diagram.Blocks [j];
                                }
                            }//if
                            else
                            {
                                last=null;
                            }//else
                        }//if
                    }//for
                }//else

            }

            //Inserisce i moduli nell'array dello scheduling
            foreach (Block b in diagram.Blocks)
            {
                // Only unpacked code blocks are scheduled. Each one writes its ISC byte and adds
                // one to TotalScheduledModules.
                if (b is CodeBlock)
                {
                    if (((CodeBlock)b).Packed == false)
                    {
                        primitivemodules.Add(b);
                        plc.CompilerDiagnostic.TotalScheduledModules++;
                        plc.SchedulerProgramList[nextISCtoinsert++] = ((CodeBlock)b).PrimitiveModule.ISC;
                        if (ISCs.Contains(((CodeBlock)b).PrimitiveModule.ISC) == false)
                        {
                            ISCs.Add(((CodeBlock)b).PrimitiveModule.ISC);
                        }

                        if (b.SubDiagram != null)
                        {
                            this.ScheduleFBDBlocks(plc, b.SubDiagram, ISCs, ref nextISCtoinsert, ref primitivemodules);
                        }
                    }
                }
            }//foreach
        }




        /// <summary>
        /// Top function to allocate all the blocks
        /// owning a PrimitiveModule
        /// </summary>
        /// <param name="plc">PLC Instance</param>
        /// <param name="primitivemodules"></param>
        private void AllocateWorkingBuffer(PLC plc, ref ArrayList primitivemodules)
        {
            // All previous allocations are dropped, so every module gets a fresh address on each
            // build.
            plc.WorkBuffer.ClearAllocations();
            plc.BackupWorkBuffer.ClearAllocations();

            int dummy;

            string symbol = "WORKBUFFER_ADDRESS";

            if (this.m_symbols.Contains(symbol))
            {
                try
                {
                    // The work and backup area addresses and lengths come from four linker
                    // symbols, each with the usual missing and syntax errors.
                    plc.WorkBuffer.Address = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "WORKBUFFER_LEN";
            if (this.m_symbols.Contains(symbol))
            {
                try
                {
                    plc.WorkBuffer.MaxLength = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "BACKUPWORKBUFFER_ADDRESS";
            if (this.m_symbols.Contains(symbol))
            {
                try
                {
                    plc.BackupWorkBuffer.Address = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "BACKUPWORKBUFFER_LEN";
            if (this.m_symbols.Contains(symbol))
            {
                try
                {
                    plc.BackupWorkBuffer.MaxLength = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            // The loop stops at the first entry that is not a CodeBlock.
            foreach (Object o in primitivemodules)
            {
                if (!(o is CodeBlock)) { break; }

                PrimitiveModule pm = ((CodeBlock)o).PrimitiveModule;

                // Position of the module's ISC record in SchedulerTypeList, as FillScheduler
                // computed it. Bytes +5 and +6 hold the default work and backup sizes. ISC 3 gives
                // 16, so bytes 21 and 22. FillScheduler must therefore run first.
                int position = 2 + ((pm.ISC - 1) * 7);

                #region aggiorna len in caso di buffer configurabili
                if (o != null && o is CodeBlock)
                {
                    // Blocks with a configurable buffer report their own length. The others use
                    // the size from the type record.
                    if ((o as CodeBlock).VariableWorkBuffer() == true)
                    {
                        pm.WorkingBufferLen = (o as CodeBlock).LenVariableWorkBuffer();
                    }
                    else
                    {
                        pm.WorkingBufferLen = plc.SchedulerTypeList [position + 5];//default value
                    }

                    if ((o as CodeBlock).VariableBackupWorkBuffer() == true)
                    {
                        pm.BackupWorkingBufferLen = (o as CodeBlock).LenVariableBackupWorkBuffer();
                    }
                    else
                    {
                        pm.BackupWorkingBufferLen = plc.SchedulerTypeList [position + 6];//default value
                    }
                }
                #endregion

                // Allocate returns a relative offset, and adding the area base makes it absolute.
                // The work total adds 3 per module on top of its length, so the summary exceeds
                // the plain sum of lengths. Running out throws, which ends this PLC's build in
                // Rebuild's catch.
                if (plc.WorkBuffer.Allocate(pm.WorkingBufferLen, out pm.WorkingBufferAddress, out dummy))
                {
                    pm.WorkingBufferAddress += plc.WorkBuffer.Address;
                    plc.CompilerDiagnostic.TotalWorkingBufferFilled += pm.WorkingBufferLen + 3;
                }
                else
                {
                    throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_WORKINGBUFFERFULL"));
                }

                // The backup buffer is allocated the same way, but its total counts only the
                // lengths.
                if (plc.BackupWorkBuffer.Allocate(pm.BackupWorkingBufferLen, out pm.BackupWorkingBufferAddress, out dummy))
                {
                    pm.BackupWorkingBufferAddress += plc.BackupWorkBuffer.Address;
                    plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled += pm.BackupWorkingBufferLen;
                }
                else
                {
                    throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_BACKUPWORKINGBUFFERFULL"));
                }
            }
        }

        /// <summary>
        /// Unlike work buffers, setpoint slots persist across builds. A module keeps its slot,
        /// found through SetpointsBufferAddressRef, for as long as its length does not change.
        /// </summary>
        private void AllocateSetpointBuffer(PLC plc, ref ArrayList primitivemodules)
        {
            string symbol = "SETPOINTBUFFER_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.SetpointsBuffer.Address = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "SETPOINTBUFFER_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.SetpointsBuffer.MaxLength = Convert.ToInt32((string)this.m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg,
                                       string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            // The loop stops at the first entry that is not a CodeBlock.
            foreach (Object o in primitivemodules)
            {
                if (!(o is CodeBlock)) { break; }

                PrimitiveModule pm = ((CodeBlock)o).PrimitiveModule;

                //Get the existing one if exists
                Pointer p = plc.SetpointsBuffer.GetReference(pm.SetpointsBufferAddressRef);
                //Is an existing one but the size was changed
                if (p != null && p.Length != pm.SetpointsBufferLen)
                {
                    //deallocate it
                    plc.SetpointsBuffer.Deallocate(p.Reference);
                    p = null;
                }

                // Modules with a zero length get no slot. After a size change their old slot has
                // already been freed above.
                if (pm.SetpointsBufferLen != 0)
                {
                    //Do not exists =>allocate a new one
                    if (p == null)
                    {
                        if (plc.SetpointsBuffer.Allocate(pm.SetpointsBufferLen, out pm.SetpointsBufferAddress, out pm.SetpointsBufferAddressRef))
                        {
                            plc.CompilerDiagnostic.TotalSetpointBufferFilled += pm.SetpointsBufferLen;
                            // The relative offset from Allocate is made absolute, and the block's
                            // own SetpointAddress is kept in step with it.
                            pm.SetpointsBufferAddress += plc.SetpointsBuffer.Address;
                            ((CodeBlock)o).SetpointAddress = pm.SetpointsBufferAddress;
                        }
                        else
                        {
                            throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_SETPOINTBUFFERFULL"));
                        }
                    }
                    else
                    {
                        // A reused slot keeps the absolute address from the earlier build, and it
                        // still counts toward the total.
                        plc.CompilerDiagnostic.TotalSetpointBufferFilled += pm.SetpointsBufferLen;
                        ((CodeBlock)o).SetpointAddress = pm.SetpointsBufferAddress; //Do not change nothing
                    }
                }//if
            }//foreach-ProgBlocks

            //Check memory used
            if (plc.CompilerDiagnostic.TotalSetpointBufferFilled > plc.SetpointsBuffer.MaxLength)
            {
                // Final check on the summed lengths after all modules. A total above MaxLength
                // throws even if every single Allocate succeeded.
                throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_SETPOINTBUFFERFULL"));
            }
        }



        /// <summary>
        /// Carica i parametri dei blocchi con gli indirizzi assoluti
        /// </summary>
        /// <param name="allmodules"></param>
        private void AbsFBDBlockAllocation(PLC plc, ref ArrayList allmodules)
        {
            #region AregionCVAREA_ADDRESS,CVAREA_LEN,VMAREA_ADDRESS,VMAREA_LEN,NVVAREA_ADDRESS,NVVAREA_LEN,VVAREA_ADDRESS,VVAREA_LEN,SVAREA_ADDRESS,SVBITAREA_LEN,CVBITAREA_ADDRESS,CVBITAREA_LEN
            // Each area's address and length come from the linker table. A missing or bad symbol
            // adds an error and leaves that property at its previous value.
            string symbol = "CVAREA_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.CVArea.Address = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "CVAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.CVArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }



            // The VM area values feed VMBitArea's start further down.
            symbol = "VMAREA_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.VMArea.Address = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "VMAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.VMArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }



            // The NVV area address and length come from the linker; its bit area is placed right
            // after it below.
            symbol = "NVVAREA_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.NVVArea.Address = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "NVVAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.NVVArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }



            // The VV area address and length come from the linker; its bit area is placed right
            // after it below.
            symbol = "VVAREA_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.VVArea.Address = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "VVAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.VVArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }



            symbol = "SVAREA_ADDRESS";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.SVArea.Address = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }
            symbol = "SVBITAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    // The SV area length is the slot size minus the bit-area length: a slot of 64
                    // and an SVBITAREA_LEN of 8 give 56. The bit area takes the end of the slot,
                    // see below.
                    plc.SVArea.MaxLength = plc.Project.CompilerSettings.SharedAreaSlotSize - Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }



            symbol = "CVBITAREA_ADDRESS";
            // Bit areas sit right after their byte areas. A CV area of 0x100 bytes at 0x4000 puts
            // CVBitArea at 0x4100.
            plc.CVBitArea.Address = plc.CVArea.Address + plc.CVArea.MaxLength;

            symbol = "CVBITAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.CVBitArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }




            symbol = "VMBITAREA_ADDRESS";
            // VMBitArea follows the VM area in the same way: its address is the VM address plus
            // the VM length.
            plc.VMBitArea.Address = plc.VMArea.Address + plc.VMArea.MaxLength;

            symbol = "VMBITAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.VMBitArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            //
            //Setto l'indirizzo ed il numero di bit dell'area dummy True
            //
            CodeBlock.DummyShortZeroAddress = plc.CVArea.Address;
            // Static dummy addresses shared by all CodeBlocks. True and false are bits 0 and 1 of
            // the first CV bit byte, and the zero short is the start of the CV area. They are set
            // before any FillAbsoluteAddress call.
            CodeBlock.DummyTrueAddress = plc.CVBitArea.Address;
            CodeBlock.DummyTrueBit = 0;
            CodeBlock.DummyFalseAddress = plc.CVBitArea.Address;
            CodeBlock.DummyFalseBit = 1;

            symbol = "NVVBITAREA_ADDRESS";
            // NVVBitArea follows the NVV area: its address is the NVV address plus the NVV length.
            plc.NVVBitArea.Address = plc.NVVArea.Address + plc.NVVArea.MaxLength;

            symbol = "NVVBITAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.NVVBitArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "VVBITAREA_ADDRESS";
            // VVBitArea follows the VV area: its address is the VV address plus the VV length.
            plc.VVBitArea.Address = plc.VVArea.Address + plc.VVArea.MaxLength;

            symbol = "VVBITAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.VVBitArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }

            symbol = "VVBITAREA_ADDRESS";
            plc.VVBitArea.Address = plc.VVArea.Address + plc.VVArea.MaxLength;

            symbol = "SVBITAREA_LEN";
            if (m_symbols.Contains(symbol))
            {
                try
                {
                    plc.SVBitArea.MaxLength = Convert.ToInt32((string)m_symbols[symbol], 16);
                }
                catch
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_SYNTAXERRORLINKERFILE"), symbol);
                    App.AddError(new Error(msg,
                                           string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }
            else
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_MISSINGVARIABLE"), symbol);
                App.AddError(new Error(msg, string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
            }
            // SV bits take the last SVBITAREA_LEN bytes of the slot: SVArea at 0x3000, a slot of
            // 64 and a bit length of 8 give 0x3038.
            plc.SVBitArea.Address = plc.SVArea.Address + plc.Project.CompilerSettings.SharedAreaSlotSize - plc.SVBitArea.MaxLength;
            #endregion
            // Variable addresses are resolved before the blocks' own FillAbsoluteAddress calls
            // below.
            this.FillAbsoluteVariablesAddress(plc);

            // Packed blocks are filled through their head and also appear in allmodules
            // themselves, so FillAbsoluteAddress can run twice for one packed gate. Any entry that
            // is not a CodeBlock is cast to SketchBlock.
            foreach (Object o in allmodules)
            {
                if (o is CodeBlock)
                {
                    CodeBlock cb = (CodeBlock)o;
                    cb.FillAbsoluteAddress(plc, ref allmodules);
                    if (cb.PackedBlocks != null)
                    {
                        foreach (Object opacked in cb.PackedBlocks)
                        {
                            ((CodeBlock)opacked).FillAbsoluteAddress(plc, ref allmodules);
                        }
                    }
                }
                else
                {
                    ((SketchBlock)o).FillAbsoluteAddress(plc, ref allmodules);
                }
            }

            int usawaitcomm = 0;

            foreach (Object obj in allmodules)
            {
                if (obj is CodeBlock)
                {
                    CodeBlock cb = (CodeBlock)obj;
                    // After the block analyses its pins, bytes 0 to 4 of its configuration are set
                    // from the execution mode of the program that owns it.
                    cb.AnalyzePinAndFillCfgBuffer();

                    Program cbProgram = null;
                    if (cb.Diagram.Parent is Program)
                    {
                        cbProgram = (Program)cb.Diagram.Parent;
                    }

                    // EVENT mode with a run variable: bytes 0 to 2 hold the variable's absolute
                    // address, low byte first, and byte 3 holds its bit mask, so bit 5 gives 0x20.
                    // An unknown ID zeroes all four bytes.
                    if (cbProgram != null && cbProgram.ExecutionMode == Program.ExecutionModes.EVENT && cbProgram.RunVariableID >= 0)
                    {
                        //Leggo l'assoluto della markerboolean
                        Variable v = plc.GetVariableByID(cbProgram.RunVariableID);
                        if (v != null)
                        {
                            byte[] buff;
                            buff = BitConverter.GetBytes(v.AbsoluteAddress);
                            cb.PrimitiveModule.ConfigurationBuffer[0] = buff[0];
                            cb.PrimitiveModule.ConfigurationBuffer[1] = buff[1];
                            cb.PrimitiveModule.ConfigurationBuffer[2] = buff[2];
                            cb.PrimitiveModule.ConfigurationBuffer[3] = (byte)(0x01 << v.Bit);
                        }
                        else
                        {
                            cb.PrimitiveModule.ConfigurationBuffer[0] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[1] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[2] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[3] = 0;
                        }
                    }
                    else if (cbProgram != null && cbProgram.ExecutionMode == Program.ExecutionModes.ONE_SHOOT)
                    {
                        // ONE_SHOOT and ONE_3SHOOT write fixed address bytes and a fixed mask,
                        // chosen by whether the PLC is stand-alone. The constants are used as
                        // given.
                        byte[] buff;
                        if (plc is StandAlonePLC)
                        {
                            buff = BitConverter.GetBytes(1330);
                            cb.PrimitiveModule.ConfigurationBuffer[3] = 2;
                        }
                        else
                        {
                            buff = BitConverter.GetBytes(193537);
                            cb.PrimitiveModule.ConfigurationBuffer[3] = 64;
                        }
                        cb.PrimitiveModule.ConfigurationBuffer[0] = buff[0];
                        cb.PrimitiveModule.ConfigurationBuffer[1] = buff[1];
                        cb.PrimitiveModule.ConfigurationBuffer[2] = buff[2];
                    }
                    else if (cbProgram != null && cbProgram.ExecutionMode == Program.ExecutionModes.ONE_3SHOOT)
                    {
                        byte[] buff;
                        if (plc is StandAlonePLC)
                        {
                            buff = BitConverter.GetBytes(1330);
                            cb.PrimitiveModule.ConfigurationBuffer[3] = 4;
                        }
                        else
                        {
                            buff = BitConverter.GetBytes(193537);
                            cb.PrimitiveModule.ConfigurationBuffer[3] = 32;
                        }
                        cb.PrimitiveModule.ConfigurationBuffer[0] = buff[0];
                        cb.PrimitiveModule.ConfigurationBuffer[1] = buff[1];
                        cb.PrimitiveModule.ConfigurationBuffer[2] = buff[2];
                    }
                    else
                    {
                        // Other modes, and blocks outside a program, get zeros in bytes 0 to 3.
                        cb.PrimitiveModule.ConfigurationBuffer[0] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[1] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[2] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[3] = 0;
                    }

                    // Byte 4 takes the larger of the diagram's and the block's Cycles; 3 and 5
                    // give 5.
                    if (cb.Diagram.Cycles > cb.Cycles)
                    {
                        cb.PrimitiveModule.ConfigurationBuffer[4] = cb.Diagram.Cycles;
                    }
                    else
                    {
                        cb.PrimitiveModule.ConfigurationBuffer[4] = cb.Cycles;
                    }

                    if (cb.QuantumTime > 0)
                    {
                        usawaitcomm++;
                    }
                }
            }

            // A second pass, run once every block has been configured.
            foreach (Object obj in allmodules)
            {
                if (obj is CodeBlock)
                {
                    (obj as CodeBlock).AnalyzePinAndFillCfgBufferPostCompile();
                }
            }
        }//func  






        /// <summary>
        /// Riporta gli indirizzi + bit delle variabili elencate nel  GBL di Area e Bit.
        /// </summary>
        /// <param name="plc"></param>
        private void FillAbsoluteVariablesAddress(PLC plc)
        {
            // Covers the PLC's variables, the DDCWce TX and RX lists, and each compiled program's
            // variables. Each program is saved after its variables are done.
            foreach (Variable v in plc.Variables)
            { this.FillAbsoluteVariableAddress(plc, v); }

            if (plc is DDCWce)
            {
                foreach (Variable v in ((DDCWce)plc).TXVariables)
                { this.FillAbsoluteVariableAddress(plc, v); }

                foreach (Variable v in ((DDCWce)plc).RXVariables)
                { this.FillAbsoluteVariableAddress(plc, v); }
            }

            foreach (Program program in ProgramsToCompile)
            {
                foreach (Variable v in program.Variables)
                { this.FillAbsoluteVariableAddress(plc, v); }

                //Salva il programma per aggiornarlo con le variabili definite dai nuovi moduli
                program.Save();
            }
        }

        /// <summary>
        /// Resolves address text such as "VV.10" or "VVB.3.5" into AbsoluteAddress and Bit, using
        /// the area bases. The prefix before the first dot picks an area from one of two tables,
        /// one for non-bit types and one for BIT, and the first match wins. An unmatched prefix
        /// leaves both values at 0.
        /// </summary>
        private void FillAbsoluteVariableAddress(PLC plc, Variable v)
        {
            String[] Areas;
            String area;
            Int32 arealen;
            Int32 dotpos;
            string remainder;
            int bitJumper, byteJumper;

            //complete areas list
            Areas = new string[14] { "VV", "NVV", "CV", "AI", "ADC", "AO", "AOM",
                                         "XI", "XO", "VTX", "VRX", "AOMa",
                                         "MTX", "MRX"
                                       };

            //Corresponding addresses list
            Int32[] areaoffset = new Int32[14] { plc.VVArea.Address, plc.NVVArea.Address, plc.CVArea.Address,
                                                     plc.AIEUAREA_ADDRESS,
                                                     plc.AIBINAREA_ADDRESS, plc.AOAREA_ADDRESS,
                                                     plc.AOBAREA_ADDRESS,
                                                     plc.XIAREA_ADDRESS, plc.XOAREA_ADDRESS,
                                                     plc.XTXAREA_ADDRESS, plc.XRXAREA_ADDRESS,
                                                     0,
                                                     plc.XTXAREA_ADDRESS, plc.XRXAREA_ADDRESS
                                                };

            // The two bit-area arrays are parallel: name t goes with address t, so both must be
            // edited together. DOMa maps to 0 here.
            string[] Areasb = new string[23] { "VVB", "NVVB", "CVB", "SVB", "SV", "AI", "ADC", "AO", "AOM",
                                                     "SWAO", "DO", "DI","SWDO", "DOM", "AOD", "EV", "XDI",
                                                     "XDO", "VRX", "VTX", "DOMa", "MBTX", "MBRX"};
            // The order follows Areasb entry by entry: SVB takes the SVArea base and SV takes the
            // SV bit-area base.
            Int32[] areaoffsetb = new Int32[23] {plc.VVBitArea.Address, plc.NVVBitArea.Address, plc.CVBitArea.Address,
                                                     plc.SVArea.Address, plc.SVBitArea.Address, plc.AIEUAREA_ADDRESS,
                                                     plc.AIBINAREA_ADDRESS, plc.AOAREA_ADDRESS, plc.AOBAREA_ADDRESS,
                                                     plc.AOSWAREA_ADDRESS, plc.DOAREA_ADDRESS, plc.DIAREA_ADDRESS,
                                                     plc.DOSWAREA_ADDRESS, plc.DOBAREA_ADDRESS, plc.AODIGITALAREA_ADDRESS,
                                                     plc.ALARMSAREA_ADDRESS, plc.XDIAREA_ADDRESS, plc.XDOAREA_ADDRESS,
                                                     plc.XRXBITAREA_ADDRESS, plc.XTXBITAREA_ADDRESS, 0,
                                                     plc.XTXAREA_ADDRESS, plc.XRXAREA_ADDRESS
                                                };
            // Reset first, so an address that matches no area ends at 0 and bit 0.
            v.AbsoluteAddress = 0;
            v.Bit = 0;

            if (v.Type != Pin.Types.BIT)
            {
                //check if variable address match to one of the areas defined.
                for (int t = 0; t < Areas.Length; t++)
                {
                    area = Areas[t];

                    arealen = area.Length;
                    // An address with no dot makes IndexOf return -1, and the Substring call
                    // throws.
                    dotpos = v.Address.IndexOf(".");

                    // The prefix must equal the area name exactly, so "AOM.2" does not match "AO",
                    // and "AOMa" is its own entry.
                    if (v.Address.Length > arealen && (v.Address.Substring(0, dotpos) == area))
                    {
                        //Aree analogiche interne del DDCCompact
                        if (plc is DDCCompact && (area == "AI" || area == "ADC" || area == "AO" || area == "AOM" || area == "AOMa"))
                        {
                            // On DDCCompact, channels up to the first board's ADC or DAC count map
                            // into that board's internal areas, 1-based: AI.3 with 2-byte values
                            // gives INTERNAL_AIEUAREA_ADDRESS + 4. Higher channels use the
                            // external layout.
                            int total = 0;

                            if (area == "ADC" || area == "AI")
                            {
                                total = (plc.Boards.boardslist[0] as SmartBoard).ADCs.Count;
                            }
                            else if (area == "AO" || area == "AOM")
                            {
                                total = (plc.Boards.boardslist[0] as SmartBoard).DACs.Count;
                            }

                            remainder = v.Address.Substring(arealen + 1);
                            if (plc.Boards.Count >= 1 && System.Convert.ToInt32(remainder) <= total) //existing  ai or adc
                            {
                                if (area == "ADC")
                                {
                                    v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AIBINAREA_ADDRESS + (System.Convert.ToInt32(remainder) - 1) * v.ByteLen;
                                }
                                else if (area == "AI")
                                {
                                    v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AIEUAREA_ADDRESS + (System.Convert.ToInt32(remainder) - 1) * v.ByteLen;
                                }
                                else if (area == "AO")
                                {
                                    if ((plc.Boards.boardslist[0] as SmartBoard).IsSpecial)
                                    {
                                        v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AOSPECAREA_ADDRESS + (System.Convert.ToInt32(remainder) - 1) * v.ByteLen;
                                    }
                                    else
                                    {
                                        v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AOAREA_ADDRESS + (System.Convert.ToInt32(remainder) - 1) * v.ByteLen;
                                    }

                                }
                                else if (area == "AOM")
                                {
                                    v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AOBAREA_ADDRESS + (System.Convert.ToInt32(remainder) - 1) * v.ByteLen;
                                }

                            }
                            else
                            {
                                // AOMa always maps into the internal AO area, even past the
                                // board's channel count.
                                if (area == "AOMa")
                                {
                                    v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AOAREA_ADDRESS + (System.Convert.ToInt32(remainder) - 1) * v.ByteLen;
                                }
                                else
                                {
                                    v.AbsoluteAddress = areaoffset[t] + ((System.Convert.ToInt32(remainder) - 1) * v.ByteLen); //single vv,nvv
                                }
                            }

                        }
                        else if (area == "AI" || area == "ADC" || area == "AO" || area == "AOM")
                        {
                            // AI, ADC, AO and AOM are 1-based channels times ByteLen: AO.4 with
                            // ByteLen 2 gives base + 6.
                            remainder = v.Address.Substring(arealen + 1);
                            v.AbsoluteAddress = areaoffset[t] + ((System.Convert.ToInt32(remainder) - 1) * v.ByteLen);
                        }
                        else if (area == "XI" || area == "XO" || area == "VTX" || area == "VRX")
                        {
                            // The X and V transfer areas use the same 1-based channel rule.
                            remainder = v.Address.Substring(arealen + 1);
                            v.AbsoluteAddress = areaoffset[t] + ((System.Convert.ToInt32(remainder) - 1) * v.ByteLen);
                        }
                        else
                        {
                            remainder = v.Address.Substring(arealen + 1);
                            // Memory areas such as VV use the number as a 0-based byte offset:
                            // VV.10 gives base + 10.
                            v.AbsoluteAddress = areaoffset[t] + System.Convert.ToInt32(remainder);
                        }

                        return;
                    }
                }

            }
            else//dealing with bit of digital io and analogs
            {
                for (int t = 0; t < Areasb.Length; t++)
                {
                    area = Areasb[t];

                    arealen = area.Length;
                    dotpos = v.Address.IndexOf(".");

                    if (v.Address.Length > arealen && (v.Address.Substring(0, dotpos) == area))
                    {

                        //variabili non di I/O: <area>.<byte>.<bit>
                        if ((v as IOVariable) == null)
                        {
                            // Non-IO bit variables read <area>.<byte>.<bit>: VVB.12.3 gives base +
                            // 12 and bit 3. The bit is taken from the last character only, so it
                            // must be a single digit.
                            int startl = arealen + 1;
                            int endl = v.Address.IndexOf(".", arealen + 1) - 1;
                            remainder = v.Address.Substring(startl, endl - startl + 1);
                            v.AbsoluteAddress = areaoffsetb[t] + System.Convert.ToInt32(remainder);
                            v.Bit = System.Convert.ToByte(v.Address.Substring(v.Address.Length - 1, 1));
                            return;
                        }


                        // An analog channel read as a bit: the number is a byte offset, and the
                        // bit is fixed at 6.
                        if (area == "AI" || area == "ADC")
                        {
                            remainder = v.Address.Substring(arealen + 1);
                            v.AbsoluteAddress = areaoffsetb[t] + System.Convert.ToInt32(remainder);//add offset then convert to byte offset
                            v.Bit = 6;//default sensor bit
                            return;
                        }
                        else
                        {
                            if (plc is DDCCompact)
                            {
                                // DDCCompact digital channels are 1-based, 8 per byte: DI.11 gives
                                // byte (11 - 1) / 8 = 1 and bit 10 % 8 = 2 in the internal DI
                                // area. Channels past the board count go to the external area
                                // after subtracting the count: with 8 internal DOs, DO.12 gives 12
                                // - 1 - 8 = 3, so byte 0, bit 3.
                                if (area == "DI" || area == "DO" || area == "SWDO" || area == "DOM" || area == "SWAO" || area == "DOMa")
                                {
                                    remainder = v.Address.Substring(arealen + 1);
                                    int total = 0;

                                    if (area == "DI")
                                    {
                                        total = (plc.Boards.boardslist[0] as SmartBoard).DIs.Count;
                                    }
                                    else if (area == "DO" || area == "SWDO" || area == "DOM")
                                    {
                                        total = (plc.Boards.boardslist[0] as SmartBoard).DOs.Count;
                                    }
                                    else if (area == "SWAO")
                                    {
                                        total = (plc.Boards.boardslist[0] as SmartBoard).DACs.Count;
                                    }
                                    if (plc.Boards.Count >= 1 && System.Convert.ToInt32(remainder) <= total)//existing di or do
                                    {
                                        bitJumper = (System.Convert.ToInt32(remainder) - 1) % 8; //0-8
                                        byteJumper = (System.Convert.ToInt32(remainder) - 1) / 8; //8bit,16bit 32,64
                                        if (area == "DI")
                                        {
                                            v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DIAREA_ADDRESS + byteJumper;
                                        }
                                        else if (area == "DO")
                                        {
                                            if ((plc.Boards.boardslist[0] as SmartBoard).IsSpecial)
                                            {
                                                v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOSPECAREA_ADDRESS + byteJumper;
                                            }
                                            else
                                            {
                                                v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOAREA_ADDRESS + byteJumper;
                                            }
                                        }
                                        else if (area == "SWDO")
                                        {
                                            v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOSWAREA_ADDRESS + byteJumper;
                                        }
                                        else if (area == "DOM")
                                        {
                                            v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOBAREA_ADDRESS + byteJumper;
                                        }
                                        else if (area == "SWAO")
                                        {
                                            v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_AOSWAREA_ADDRESS + byteJumper;
                                        }

                                    }
                                    else
                                    {
                                        if (area == "DOMa")
                                        {
                                            bitJumper = (System.Convert.ToInt32(remainder) - 1) % 8; //0-8
                                            byteJumper = (System.Convert.ToInt32(remainder) - 1) / 8; //8bit,16bit 32,64
                                            v.AbsoluteAddress = (plc as DDCCompact).INTERNAL_DOAREA_ADDRESS + byteJumper;
                                        }
                                        else
                                        {
                                            bitJumper = (System.Convert.ToInt32(remainder) - 1 - total) % 8; //0-8
                                            byteJumper = (System.Convert.ToInt32(remainder) - 1 - total) / 8; //8bit,16bit 32,64
                                            v.AbsoluteAddress = areaoffsetb[t] + byteJumper; // single vv,nvv
                                        }

                                    }
                                    v.Bit = (byte)bitJumper;


                                    return;
                                }
                            }
                            // On other boards the same 1-based packing goes straight into the area
                            // base: DO.9 gives byte 1, bit 0.
                            if (area == "AOM" || area == "SWAO" || area == "DI" || area == "DO" || area == "SWDO" || area == "DOM" ||
                                area == "AOD" || area == "EV" || area == "XDI" || area == "XDO"
                                )
                            {
                                remainder = v.Address.Substring(arealen + 1);
                                bitJumper = (System.Convert.ToInt32(remainder) - 1) % 8; //0-8
                                byteJumper = (System.Convert.ToInt32(remainder) - 1) / 8; //8bit,16bit 32,64
                                v.AbsoluteAddress = areaoffsetb[t] + byteJumper;
                                v.Bit = (byte)bitJumper;
                            }
                            else
                            {
                                // The remaining bit areas use the <area>.<byte>.<bit> form, like
                                // non-IO variables.
                                remainder = v.Address.Substring(arealen + 1, v.Address.IndexOf(".", arealen + 1) - arealen - 1);
                                v.AbsoluteAddress = areaoffsetb[t] + System.Convert.ToInt32(remainder);
                                v.Bit = System.Convert.ToByte(v.Address.Substring(v.Address.Length - 1, 1));
                            }
                            return;
                        }
                    }
                }
            }

        }





        /// <summary>
        /// Creates the new FIELD FOR DDC003 BOARDS
        /// Dalla PLC3 Last Samples non è più memorizzato su PLC
        /// </summary>
        /// <param name="plc"></param>
        private void CreateFieldHEXDDCCompactFile(DDCCompact plc)
        {
            // Builds each board's DI and AI buffers in memory (DIBuffer and AIBuffer) and writes
            // no file. Any exception adds one generic field error.
            try
            {
                foreach (SmartBoard board in plc.Boards)
                {
                    if (!(board is SmartBoardCOM))
                    {
                        if (board.DIs.Count > 0)
                        {
                            // Ten bytes: one filter value per DI from byte 0, and the CRC in bytes
                            // 8 and 9.
                            byte[] buffer = new byte[10];
                            int j = 0;
                            foreach (DIExtended di in board.DIs)
                            {
                                buffer[j] = (byte)di.FilterSamples;
                                j++;
                            }

                            byte[] crc = BitConverter.GetBytes(Modbus.CRC16(buffer, buffer.Length - 2));
                            buffer[buffer.Length - 2] = crc[0];
                            buffer[buffer.Length - 1] = crc[1];
                            board.DIBuffer = buffer;
                        }

                        if (board.ADCs.Count > 0 && !(board is SmartBoardCOM) && !(board is SmartBoardCOMEx))
                        {
                            Hashtable placedSensors = new Hashtable();

                            int availableEU = 0;
                            int EUOffset = 0;

                            int EUArea, Numsens, padding;

                            EUArea = 4;
                            Numsens = 12;//Numsens risulta offset a sensori in base al numero di canali abilitati
                            padding = 124;

                            byte[] sensorbuffer;
                            // Size: 4 header bytes, one EU position per ADC, 112 bytes of EU
                            // tables, one offset byte per ADC, and 2 CRC bytes. Four ADCs give 4 +
                            // 4 + 112 + 4 + 2 = 126 bytes.
                            byte[] buffer = new byte[4 + board.ADCs.Count + 112 + board.ADCs.Count + 2];
                            buffer[0] = 0xFF;
                            buffer[1] = 0xFF;      //Vengono sempre medianizzati i campioni, si spegne bit 1 per medianizzazione

                            int AllSamples = 1;

                            // Where the tables start (Numsens) and where the offset bytes start
                            // (padding) depend on the channel count: 2 channels give 6 and 118, 4
                            // give 8 and 120, any other count 12 and 124. With 4 ADCs the
                            // positions are bytes 4 to 7, the tables 8 to 119, the offsets 120 to
                            // 123 and the CRC 124 and 125.
                            if (board.ADCs.Count == 2) { padding = 118; Numsens = 6; }
                            else if (board.ADCs.Count == 4) { padding = 120; Numsens = 8; }
                            else { padding = 124; Numsens = 12; }

                            foreach (ADC padc in board.ADCs)
                            {
                                // Two bits per channel, four channels per byte. An average time of
                                // 500 sets both bits, 1000 keeps the 0xAA bits of the mask, 1500
                                // keeps the 0x55 bits, and anything else sets 0. For channel 0,
                                // with mask 3, 1000 gives 2 and 1500 gives 1. After four channels
                                // the mask reaches 0x300 and moves on to byte 3.
                                int shift = 3;
                                int sampleindex = 2;
                                //General filter
                                buffer[2] = 0;
                                buffer[3] = 0;

                                for (int i = 0; i < Math.Min(board.ADCs.Count, 8); i++)
                                {
                                    ADC adci = board.ADCs[i] as ADC;
                                    if (adci.AverageTime(plc) == 500) { buffer[sampleindex] |= (byte)shift; }
                                    else if (adci.AverageTime(plc) == 1000) { buffer[sampleindex] |= (byte)(shift & 0xAA); }
                                    else if (adci.AverageTime(plc) == 1500) { buffer[sampleindex] |= (byte)(shift & 0x55); }
                                    else { buffer[sampleindex] |= 0x00; }

                                    shift <<= 2;
                                    if (shift == 0x0300) { sampleindex++; shift = 0x03; }
                                }

                                // Bytes 2 and 3 are recomputed in full for every ADC, so their
                                // final value is the one from the last iteration.
                                EU eu = App.GetEU(padc.SensorID);

                                if (eu == null)
                                {
                                    #region EUSENSOR==NULL
                                    if (!placedSensors.ContainsKey(padc.SensorID))
                                    {
                                        placedSensors.Add(padc.SensorID, "dummy");
                                    }

                                    // A missing EU clears this channel's bit in byte 1, where
                                    // AllSamples starts at bit 0 and moves left per channel. It
                                    // writes 0 at the current position without advancing EUArea,
                                    // so the next ADC's position overwrites it, and no error is
                                    // added.
                                    buffer[1] &= (byte)~AllSamples;
                                    buffer[EUArea] = 0; //Linear delle frequenze

                                    availableEU = EUOffset;

                                    #endregion eu==null
                                }
                                else
                                {
                                    #region EUSENSOR!=NULL
                                    if (!placedSensors.ContainsKey(padc.SensorID))
                                    {
                                        //aggiunge la eu in uso alla cache
                                        if (availableEU < 16)
                                        {
                                            try
                                            {
                                                placedSensors.Add(padc.SensorID, "dummy");

                                                sensorbuffer = eu.GetBinTableSA();
                                                Array.Copy(sensorbuffer, 0, buffer, Numsens, sensorbuffer.Length);
                                                Numsens += sensorbuffer.Length;

                                                EUOffset = availableEU + (sensorbuffer.Length / 7) - 1;
                                                eu.Offset = (byte)(EUOffset << 4 | (availableEU));
                                                availableEU = EUOffset + 1;
                                            }
                                            catch
                                            {
                                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SENSORMAXEUPOINTS"), padc.Name, eu.Name),
                                                String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                                            }
                                        }
                                        else
                                        {
                                            App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_SENSORMAXEUPOINTS"), padc.Name, eu.Name),
                                                                   String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                                        }
                                    }

                                    // The position byte is written for every ADC with an EU,
                                    // including those whose sensor was placed earlier.
                                    buffer[EUArea] = (byte)eu.Offset;
                                    EUArea++;
                                    #endregion eu!=null

                                }

                                //Salta al primo Eu
                                buffer[padding] = (byte)((int)Math.Round(padc.Offset, 0) >> 2);
                                // One offset byte per ADC from padding on, holding the rounded
                                // offset shifted right by 2.
                                padding++;

                                AllSamples <<= 1;
                            }

                            //CrcBuffer
                            sensorbuffer = BitConverter.GetBytes(Modbus.CRC16(buffer, buffer.Length - 2));
                            buffer[buffer.Length - 2] = sensorbuffer[0];
                            buffer[buffer.Length - 1] = sensorbuffer[1];

                            // The CRC covers all but the last two bytes, and the finished buffer
                            // is kept on the board.
                            board.AIBuffer = buffer;
                        }
                    }

                }


            }
            catch
            {
                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_CANNOTBUILDFIELD"),
                                       App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
            }
        }





        /// <summary>
        /// Function to create program HEX for DDC003 PLCS
        /// </summary>
        private void CreateProgramsHEXDDCCompactFile(DDCCompact plc)
        {
            int oldErrors = App.Errors.Count;
            ProgramsToCompile.Clear();

            // The capacity comes from the PLC constant MAX_PROGRAMS, not from the linker file.
            plc.CompilerDiagnostic.MaxScheduledModules = plc.MAX_PROGRAMS;
            plc.CompilerDiagnostic.Reset();

            //Libera i moduli PID
            plc.VMArea.ClearAllocations();
            plc.VMBitArea.ClearAllocations();

            App.AddOutputString(App.Resources.GetString("REBUILD_PLC_GENERATEPROGRAMS"));

            int i = 0;

            foreach (string name in plc.ProgramsFile)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_COMPILEPROGRAM"), name));

                Program program = null;

                //Controlla se il programma è stato precaricato dopo un focususercontrol evento
                foreach (Program openp in plc.OpenPrograms)
                {
                    if (openp.Name == name)
                    {
                        program = openp;
                        break;
                    }
                }

                if (program == null)
                {
                    //Carica il programma dal path di compilazione
                    try
                    {
                        if ((string)plc.ProgramsFileTypes[i] == "FBDProgram")
                        {
                            program = FBDProgram.Load(Program.GetFileName(plc, name));
                        }
                        program.PLC = plc;
                    }
                    catch
                    {
                        App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTLOADPROGRAM"), Program.GetFileName(plc, name)),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        i++;
                        continue;
                    }
                }

                program.Save();  //E' sempre necessario provocare un salvataggio per avere la copia del .gbl attuale

                //Compila il programma
                program.ClearCompile();
                program.Compile(this);
                //Accoda il programma alla lista dei programmi compilati.
                ProgramsToCompile.Add(program);
                i++;
            }

            ///Inizia la fase di scheduling specializzata in base al PLC
            FillSchedulerDDCCompact(plc, ProgramsToCompile, out ArrayList primitivemodules, out ArrayList allmodules);

            // Serial blocks get counters 0 to 7 in schedule order, and blocks after the eighth get
            // none. ComMasterC blocks get IDs from 2 upward, the first ComSlaveC gets ID 1, and
            // later slaves get 0.
            byte CounterSerial = 0;
            byte CounterComm = 2;
            bool isSlave0 = false;
            for (int o = 0; o < primitivemodules.Count; o++)
            {
                Block blockO = primitivemodules[o] as Block;
                if (blockO is TimerBlock || blockO is PIDBlockWce || blockO is ROnOffBlockWce || blockO is CompensatorBlockWce || blockO is POnOffBlock)
                {
                    //check for duplicate names
                    for (int k = o + 1; k < primitivemodules.Count; k++)
                    {
                        Block blockK = primitivemodules[k] as Block;

                        if (blockO != null && blockK != null)
                        {
                            if (blockO.Name.ToLower() == blockK.Name.ToLower())
                            {
                                App.AddWarning(new Warning(string.Format(ResStrings.REBUILD_WARNING_DUPLICATENAME, blockO.Name),
                                                       plc.Name + "(" + ((Program)blockO.Diagram.Parent).Name + "-" + ((Program)blockK.Diagram.Parent).Name + ")"));
                            }
                        }
                    }//for k
                }//if

                if (blockO is SerialBlockc && CounterSerial < 8)
                {
                    (blockO as SerialBlockc).Counter = CounterSerial; CounterSerial++;
                    if (CounterSerial > 8)
                    {
                        App.AddError(new Error(String.Format(ResStrings.REBUILD_ERROR_TOOMANYBLOCKS, blockO.Name),
                                               plc.Name + "(" + ((Program)blockO.Diagram.Parent).Name + ")"));
                    }
                }

                if (blockO is ComMasterC)
                {
                    ComMasterC b = ((blockO as ComMasterC));
                    byte c = CounterComm++;
                    b.nID = c;
                }
                else if (blockO is ComSlaveC && isSlave0 == false)
                {
                    (blockO as ComSlaveC).nID = 1;
                    isSlave0 = true;
                }
                else if (blockO is ComSlaveC & isSlave0 == true)
                {
                    (blockO as ComSlaveC).nID = 0;
                }
            }


            // Same order as the generic path: work and setpoint buffers, then absolute addresses,
            // then the configuration buffer and the setpoints file.
            AllocateWorkingBufferDDCCompact(plc, ref primitivemodules);

            //Copia i valori dei setpoints di default e
            //ne assegna gli indirizzi nell'area di memoria
            AllocateSetpointBufferDDCCompact(plc, ref primitivemodules);

            AbsFBDBlockAllocationDDCCompact(plc, ref allmodules);

            //
            //Copia la configurazione dei Blocks al posto giusto
            //in base agli indirizzi calcolati
            //
            FillConfigurationBufferDDCCompact(plc, ref primitivemodules);

            //
            //Crea il file di configurazione per i setpoints
            //
            CreateSetpointsHEXPLCFile(plc, ref primitivemodules, ref allmodules);



            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALPROGRAMS"), plc.CompilerDiagnostic.TotalScheduledModules, plc.CompilerDiagnostic.MaxScheduledModules));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALWORKBUFFER"), plc.CompilerDiagnostic.TotalWorkingBufferFilled, plc.WorkBuffer.MaxLength));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALBACKUPWORKBUFFER"), plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled, plc.BackupWorkBuffer.MaxLength));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALSETPOINTBUFFER"), plc.CompilerDiagnostic.TotalSetpointBufferFilled, plc.SetpointsBuffer.MaxLength));


            //-------------------------------------------------------------
            //Genera il file .HEX
            //Inserimento tabelle di transcodifica e tempi di scansione=
            //-------------------------------------------------------------
            string file = plc.ProgramsHEXFilePath;
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));

            INHX32 inhx32 = new INHX32();
            // Both bases stay 0, so the Scheduling rows hold positions relative to the lists.
            int modulesAddress = 0, typesAddress = 0;

            // A fixed layout is used instead of linker symbols: the program list at 0x1000, the
            // configuration at 0x2000, the constants at 0x3000 and the user area at 0x9000.
            inhx32.AddBlock(0x1000, plc.SchedulerProgramList);
            inhx32.AddBlock(0x2000, plc.ConfigurationBuffer);
            inhx32.AddBlock(0x3000, plc.GetConstantBuffer(ref ProgramsToCompile));
            inhx32.AddBlock(0x9000, UserAreaDDCCompact.GetUsersBuffer(plc));

            foreach (Program program in ProgramsToCompile)
            {
                program.Save();
            }
            
            // Scheduling rows and the timing check follow the generic rules, except that
            // QuantumTime is not copied here.
            if (App.Errors.Count == oldErrors)
            {
                plc.Scheduling.Clear();
                int j = 0;

                plc.LastPLCSchedulingTime = plc.SchedulingMilliseconds();

                foreach (CodeBlock cb in primitivemodules)
                {
                    Schedulated scheduling = new Schedulated();
                    scheduling.Name = cb.Name;
                    scheduling.ModuleType = cb.GetType().Name;
                    scheduling.TimeToRun = cb.TimeToRun;
                    scheduling.ISC = cb.PrimitiveModule.ISC;
                    scheduling.TypeListPosition = cb.TypeListPosition + typesAddress;
                    scheduling.ProgramPositionAddress = modulesAddress + j;
                    scheduling.EntryPoint = cb.EntryPoint;
                    scheduling.RunMode = cb.RunMode;
                    if (cb.Diagram.Parent is Program)
                    {
                        scheduling.ProgramName = ((Program)cb.Diagram.Parent).Name;
                    }
                    else
                    {
                        scheduling.ProgramName = "";
                    }
                    scheduling.Cycles = cb.Cycles;
                    scheduling.MultipleRun = cb.MultipleRun;

                    scheduling.ConfigurationBufferAddress = cb.PrimitiveModule.ConfigurationBufferAddress;
                    scheduling.ConfigurationBufferLen = cb.PrimitiveModule.ConfigurationBufferLen;

                    scheduling.SetpointsBufferAddress = cb.PrimitiveModule.SetpointsBufferAddress;
                    scheduling.SetpointsBufferLen = cb.PrimitiveModule.SetpointsBufferLen;

                    scheduling.WorkingBufferAddress = cb.PrimitiveModule.WorkingBufferAddress;
                    scheduling.WorkingBufferLen = cb.PrimitiveModule.WorkingBufferLen;

                    scheduling.BackupWorkingBufferAddress = cb.PrimitiveModule.BackupWorkingBufferAddress;
                    scheduling.BackupWorkingBufferLen = cb.PrimitiveModule.BackupWorkingBufferLen;

                    scheduling.ParentBlock = cb;

                    plc.Scheduling.Add(scheduling);
                    j++;
                }

                if (!plc.ExecutionTimeValid())
                {
                    double calcTime = plc.CalcExecutionTime();
                    double LastPLCSchedulingTime = plc.SchedulingMilliseconds();
                    double RecommendedTime = LastPLCSchedulingTime;
                    int SchedulerCycles = plc.Settings.Scheduler.SchedulerCycle + 1;
                    while (!plc.ExecutionTimeValid((int)RecommendedTime))
                    {
                        RecommendedTime = plc.SchedulingMilliseconds(SchedulerCycles);
                        if (SchedulerCycles > 250) { break; }
                        SchedulerCycles++;
                    }

                    App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_EXECUTIONTIMEEXECEDED"),
                                               calcTime, LastPLCSchedulingTime, RecommendedTime),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }


            if (App.Errors.Count == oldErrors)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file));
                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }
        }







        /// <summary>
        /// Riempie il buffer di configurazione del plc 
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="buffer"></param>
        public void FillConfigurationBufferDDCCompact(DDCCompact plc, out byte[] buffer)
        {
            // buffer stays null. The data go into the first board's ConfigDeviceBuffer and through
            // CalcCRCs, so the caller's HEX object receives no block from this method.
            buffer = null;

            SmartBoard smartboard = plc.Boards.boardslist[0] as SmartBoard;

            smartboard.ConfigCode = plc.Code;

            // Stand-alone PLCs get only the filter bytes 2 to 4: the general filter, then the
            // data-buffer flags low byte first.
            if (plc.IsStandAlone())
            {
                smartboard.ConfigDeviceBuffer[2] = plc.AllFsGeneralFilter;
                smartboard.ConfigDeviceBuffer[3] = (byte)(plc.AllFsDataBufOK_Filter & 0x00FF);
                smartboard.ConfigDeviceBuffer[4] = (byte)(plc.AllFsDataBufOK_Filter >> 8);
            }
            else if (plc.IsSlave() == false || plc.Expandable)
            {
                //Calc message length word
                smartboard.ConfigDeviceBuffer[0] = 10;
                // PLCs that are not slaves, or that are expandable, get byte 0 = 10. If there are
                // at most 8 extra boards, byte 1 becomes a mask with one bit per extra board, and
                // bytes from 3 hold slot and ID pairs. Three extra boards give byte 1 = 0b111 and
                // pairs at bytes 3-4, 5-6 and 7-8.
                if ((plc.Boards.Count - 1) <= 8)
                {
                    //Build the boards list
                    int offset = 1;
                    int i = 0;
                    int j = 1;
                    int a = 0;

                    smartboard.ConfigDeviceBuffer[1] = 0;
                    Array.Clear(smartboard.CallSlavesCom, 0, smartboard.CallSlavesCom.Length);

                    foreach (SmartBoard md in plc.Boards)
                    {
                        i = i + 1;
                        //Skip the master
                        if (i != 1)
                        {
                            // Each extra board compiles its own buffers before its slot and ID are
                            // read.
                            md.Compile();

                            smartboard.ConfigDeviceBuffer[1] = (byte)(smartboard.ConfigDeviceBuffer[1] | offset);
                            smartboard.ConfigDeviceBuffer[2 + j] = (byte)(md.Slot & 0x0F);
                            smartboard.ConfigDeviceBuffer[2 + j + 1] = md.BoardID;
                            offset = offset << 1;
                            j = j + 2;

                            // COM boards also add a 5-byte record to CallSlavesCom: the slot, then
                            // four call bytes.
                            if (md is SmartBoardCOM)
                            {
                                SmartBoardCOM md1 = (md as SmartBoardCOM);
                                smartboard.CallSlavesCom[a] = (byte)md1.Slot;
                                smartboard.CallSlavesCom[1 + a] = md1.CallsBuffer[0];
                                smartboard.CallSlavesCom[2 + a] = md1.CallsBuffer[1];
                                smartboard.CallSlavesCom[3 + a] = md1.CallsBuffer[2];
                                smartboard.CallSlavesCom[4 + a] = md1.CallsBuffer[3];
                                a = a + 5;
                            }
                        }//skipmaster
                    }//foreach
                }

                // Fixed bytes: byte 2 is cleared, byte 19 is set to 50, and byte 20 holds the PLC
                // code.
                smartboard.ConfigDeviceBuffer[2] = 0;
                smartboard.ConfigDeviceBuffer[19] = 50;
                smartboard.ConfigDeviceBuffer[20] = plc.Code;
                smartboard.ConfigDeviceBuffer[21] = plc.FsI2C_Filter;
                smartboard.ConfigDeviceBuffer[22] = plc.AllFsGeneralFilter;
                if (!plc.HasRTC())
                {
                    // Without an RTC, bit 0 of the general filter byte is cleared.
                    smartboard.ConfigDeviceBuffer[22] &= 0xFE;
                }

                //Set dobuffok if there is a Master with Communication and or valid link
                if (plc.IsMaster() && plc.AtLeastOneCom())
                {
                    // Bit 9 (0x0200) of the data-buffer flags is set for a master with at least
                    // one COM and cleared otherwise. The word goes to bytes 23 (low) and 24
                    // (high), and a Com2 above 0 also sets bit 1 of byte 24.
                    plc.AllFsDataBufOK_Filter = (ushort)(plc.AllFsDataBufOK_Filter | 0x0200);
                }//if
                else
                {
                    plc.AllFsDataBufOK_Filter = (ushort)(plc.AllFsDataBufOK_Filter & ~0x0200);
                }//else

                smartboard.ConfigDeviceBuffer[23] = (byte)(plc.AllFsDataBufOK_Filter & 0x00FF);
                smartboard.ConfigDeviceBuffer[24] = (byte)(plc.AllFsDataBufOK_Filter >> 8);

                if (smartboard.Com2 > 0)
                {
                    smartboard.ConfigDeviceBuffer[24] |= 2;
                }

                smartboard.ConfigDeviceBuffer[25] = 0;
                smartboard.ConfigDeviceBuffer[26] = 0;//CrcPlaceHolder
            }

            // The CRCs are recomputed after every byte has been written.
            plc.CalcCRCs();
        }






        /// <summary>
        /// Crea il file <plc>.HEX con l'immagine di configurazione della PLC smart.
        /// </summary>
        private void CreateConfigurationHEXPLCFileDDCCompact(DDCCompact plc)
        {
            string file = plc.ConfigurationHEXFilePath;

            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));

            INHX32 inhx32 = new INHX32();

            byte[] buffer = null;

            // Fills the board buffers. No block is added to the HEX object before it is written.
            this.FillConfigurationBufferDDCCompact(plc, out buffer);

            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file));

            try
            {
                inhx32.WriteFile(file);
            }
            catch (Exception ex)
            {
                string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
            }
        }







        /// <summary>
        /// Copia il buffer di configurazione nella stringa per i plc ddc001,002,003 -IN PROD
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="primitivemodules"></param>
        private void FillConfigurationBufferDDCCompact(PLC plc, ref ArrayList primitivemodules)
        {
            int offset;
            ArrayList configurationBytes = new ArrayList(768);

            offset = 0;

            ushort iDataCRC16;

            foreach (CodeBlock p in primitivemodules)
            {
                if (p.Packed == false)
                {
                    byte[] subbuffer = p.GetConfigurationBuffer();
                    configurationBytes.AddRange(subbuffer);
                    p.PrimitiveModule.ConfigurationBufferAddress = offset;
                    p.PrimitiveModule.ConfigurationBufferLen = subbuffer.Length;

                    if (p.PackedBlocks != null)
                    {
                        foreach (CodeBlock packed in p.PackedBlocks)
                        {
                            packed.PrimitiveModule.ConfigurationBufferAddress = offset;
                            packed.PrimitiveModule.ConfigurationBufferLen = subbuffer.Length;
                        }
                    }

                    offset += subbuffer.Length;
                }
            }

            plc.ConfigurationBuffer = new byte[configurationBytes.Count + 2 + 2];

            //Mette la lunghezza dei messaggi
            plc.ConfigurationBuffer[0] = (byte)((configurationBytes.Count) & 0xFF);
            // Unlike the generic layout, the length header here counts only the data: 100 data
            // bytes give 100.
            plc.ConfigurationBuffer[1] = (byte)(((configurationBytes.Count) & 0xFF00) >> 8);

            for (int j = 0; j < configurationBytes.Count; j++)
            {
                plc.ConfigurationBuffer[j + 2] = (byte)configurationBytes[j];
            }

            iDataCRC16 = Modbus.CRC16(plc.ConfigurationBuffer, plc.ConfigurationBuffer.Length - 2);
            plc.ConfigurationBuffer[plc.ConfigurationBuffer.Length - 2] = (byte)(iDataCRC16 & 0xFF);
            plc.ConfigurationBuffer[plc.ConfigurationBuffer.Length - 1] = (byte)((iDataCRC16 & 0xFF00) >> 8);

            // The whole buffer, header and CRC included, must fit SIZE_CONFIGURATIONBUFFER, or the
            // method throws.
            if (plc.ConfigurationBuffer.Length > (plc as DDCCompact).SIZE_CONFIGURATIONBUFFER)
            {
                throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_CONFIGBUFFERFULL"));
            }
        }







        /// <summary>
        /// Alloca i moduli definiti a setpoint default.
        /// Usato in DDC3
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="primitivemodules"></param>
        private void AllocateSetpointBufferDDCCompact(DDCCompact plc, ref ArrayList primitivemodules)
        {
            // Keeps the reference of a slot freed because of a size change. If the new allocation
            // then fails, the module's reference is set back to it before the throw.
            int prevsetpointAdd = -1;
            plc.SetpointsBuffer.Address = plc.ADDRESS_SETPOINTBUFFER;
            plc.SetpointsBuffer.MaxLength = plc.SIZE_SETPOINTBUFFER;

            foreach (Object o in primitivemodules)
            {
                // Entries that are not CodeBlockc are skipped rather than ending the loop.
                if (o is CodeBlockc)
                {
                    PrimitiveModule pm = ((CodeBlockc)o).PrimitiveModule;

                    //Get the existing one if exists
                    Pointer p = plc.SetpointsBuffer.GetReference(pm.SetpointsBufferAddressRef);
                    //Is an existing one but the size was changed
                    if (p != null && p.Length != pm.SetpointsBufferLen)
                    {
                        prevsetpointAdd = p.Reference;
                        //deallocate it
                        plc.SetpointsBuffer.Deallocate(p.Reference);
                        p = null;
                    }

                    if (pm.SetpointsBufferLen != 0)
                    {
                        //Do not exists =>allocate a new one
                        if (p == null)
                        {
                            if (plc.SetpointsBuffer.Allocate(pm.SetpointsBufferLen, out pm.SetpointsBufferAddress, out pm.SetpointsBufferAddressRef))
                            {
                                plc.CompilerDiagnostic.TotalSetpointBufferFilled += pm.SetpointsBufferLen;
                                pm.SetpointsBufferAddress += plc.SetpointsBuffer.Address;
                                ((CodeBlockc)o).SetpointAddress = pm.SetpointsBufferAddress;
                            }
                            else
                            {
                                if (prevsetpointAdd >= 0 && pm != null)
                                {
                                    pm.SetpointsBufferAddressRef = prevsetpointAdd;
                                }
                                throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_SETPOINTBUFFERFULL"));
                            }
                        }
                        else
                        {
                            plc.CompilerDiagnostic.TotalSetpointBufferFilled += pm.SetpointsBufferLen;
                            ((CodeBlockc)o).SetpointAddress = pm.SetpointsBufferAddress; //Do not change nothing
                        }

                    }//if
                }
            }//foreach-ProgBlocks

            //Check memory used
            if (plc.CompilerDiagnostic.TotalSetpointBufferFilled > plc.SetpointsBuffer.MaxLength)
            {
                throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_SETPOINTBUFFERFULL"));
            }
        }







        /// <summary>
        /// Prepara l'area di lavoro e di backup
        /// Usato in DDC3
        /// </summary>
        /// <param name="plc">PLC Instance</param>
        /// <param name="primitivemodules"></param>
        private void AllocateWorkingBufferDDCCompact(DDCCompact plc, ref ArrayList primitivemodules)
        {
            plc.WorkBuffer.ClearAllocations();
            plc.BackupWorkBuffer.ClearAllocations();

            plc.WorkBuffer.Address = plc.ADDRESS_WORKBUFFER;
            plc.WorkBuffer.MaxLength = plc.SIZE_WORKBUFFER;

            plc.BackupWorkBuffer.Address = plc.ADDRESS_NVWORKBUFFER;
            plc.BackupWorkBuffer.MaxLength = plc.SIZE_NVWORKBUFFER;

            // Lengths always come from the block itself. Every build allocates afresh, and the
            // work total counts only the lengths.
            foreach (Object o in primitivemodules)
            {
                if (!(o is CodeBlock)) { break; }

                PrimitiveModule pm = ((CodeBlock)o).PrimitiveModule;

                ((CodeBlock)o).PrimitiveModule.WorkingBufferLen = ((CodeBlock)o).LenVariableWorkBuffer();
                ((CodeBlock)o).PrimitiveModule.BackupWorkingBufferLen = ((CodeBlock)o).LenVariableBackupWorkBuffer();

                if (plc.WorkBuffer.Allocate(pm.WorkingBufferLen, out pm.WorkingBufferAddress, out int iDataRef))
                {
                    pm.WorkingBufferAddress += plc.WorkBuffer.Address;
                    plc.CompilerDiagnostic.TotalWorkingBufferFilled += pm.WorkingBufferLen;
                }
                else
                {
                    throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_WORKINGBUFFERFULL"));
                }

                if (plc.BackupWorkBuffer.Allocate(pm.BackupWorkingBufferLen, out pm.BackupWorkingBufferAddress, out iDataRef))
                {
                    pm.BackupWorkingBufferAddress += plc.BackupWorkBuffer.Address;
                    plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled += pm.BackupWorkingBufferLen;
                }
                else
                {
                    throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_BACKUPWORKINGBUFFERFULL"));
                }
            }
        }







        /// <summary>
        /// Prepara l'area di scheduling con i moduli da eseguire per DDC3
        /// </summary>
        /// <param name="programsToSchedule">Lista dei programmi da schedulare</param>
        /// <param name="primitivemodules">IN/OUT Contiene in uscita la lista dei blocchi primitivi</param>
        /// <param name="allmodules">Contiene in uscita la lista di tutti i moduli (primitivi e non)</param>
        private void FillSchedulerDDCCompact(DDCCompact plc, ArrayList programsToSchedule, out ArrayList primitivemodules, out ArrayList allmodules)
        {
            primitivemodules = new ArrayList(50);
            allmodules = new ArrayList(50);

            App.AddOutputString(App.Resources.GetString("REBUILD_SCHEDULE_START"));
            int nextISCtoinsert = 0;

            ArrayList ISCs = new ArrayList(); //Contiene la lista degli ISC incontrati

            //Azzera l'array utilizzato per lo scheduling
            Array.Clear(plc.SchedulerProgramList, 0, plc.SchedulerProgramList.Length);

            foreach (Program p in programsToSchedule)
            {
                if (p is FBDProgram)
                {
                    FBDProgram f = (FBDProgram)p;
                    foreach (Diagram d in f.Diagrams)
                    {
                        this.ScheduleFBDBlocks(plc, d, ISCs, ref nextISCtoinsert, ref primitivemodules);

                        foreach (Block b in d.Blocks)
                        {
                            allmodules.Add(b);
                        }
                    }
                }
            }

            // Capacity is counted in modules, not bytes. The CRC covers the first MAX_PROGRAMS
            // bytes and sits in the last two bytes of the list. No terminator and no ISC type list
            // are built.
            if (primitivemodules.Count <= plc.MAX_PROGRAMS)
            {
                //Calcolo del CRC della lista
                ushort iCRC16 = Modbus.CRC16(plc.SchedulerProgramList, plc.MAX_PROGRAMS);

                plc.SchedulerProgramList[plc.SchedulerProgramList.Length - 2] = (byte)(iCRC16 & 0xFF);
                plc.SchedulerProgramList[plc.SchedulerProgramList.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);


                App.AddOutputString(App.Resources.GetString("REBUILD_SCHEDULE_END"));
            }
            else
            {
                App.AddError(new Error(string.Format(ResStrings.REBUILD_SCHEDULERFULL, plc.SchedulerProgramList.Length - 3)));
            }
        }







        /// <summary>
        /// Ricorsivamente seleziona tutti i programmi di tipo FBD presenti nella plc usata per DDC3
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="diagram"></param>
        /// <param name="ISCs"></param>
        /// <param name="nextISCtoinsert"></param>
        /// <param name="primitivemodules"></param>
        private void ScheduleFBDBlocksDDCCompact(PLC plc, Diagram diagram, ArrayList ISCs, ref int nextISCtoinsert, ref ArrayList primitivemodules)
        {
            // Same packing rules as ScheduleFBDBlocks, applied to LogicGateBlockDDCc gates.
            foreach (Block b in diagram.Blocks)
            {
                if (b is CodeBlock && b is LogicGateBlockDDCc)
                {
                    ((CodeBlock)b).PackedBlocks = null;
                    ((CodeBlock)b).Packed = false;
                }
            }

            CodeBlock last = null;
            CodeBlock current = null;

            if (plc.PLCCompilerSettings.DisablePacking == false)
            {
                //
                //Packing Full ON ->
                //Impacchetamento Package tra tutti i blocchi del diagram
                //anche a cavallo delle funzioni
                if (plc.PLCCompilerSettings.PackedFull == true)
                {
                    for (int j = 0; j < diagram.Blocks.Count; j++)
                    {
                        if (diagram.Blocks[j] is CodeBlock && diagram.Blocks[j] is LogicGateBlockDDCc)
                        {
                            if (last == null) { last = (CodeBlock)diagram.Blocks[j]; }
                            else
                            {
                                current = (CodeBlock)diagram.Blocks[j];
                                if (last.IsEqualToPack(current) && last.Diagram == current.Diagram)
                                {
                                    if (last.PackedBlocks == null) { last.PackedBlocks = new ArrayList(); }
                                    if (last.PackedBlocks.Count < last.MaxPacked)
                                    {
                                        current.Packed = true;
                                        last.PackedBlocks.Add(current);
                                    }
                                    else
                                    {
                                        last = null;
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    //
                    //Packing Package Full OFF -> Impacchetamento in modo placcato.
                    for (int j = 0; j < diagram.Blocks.Count; j++)
                    {
                        if (diagram.Blocks[j] is CodeBlock)
                        {
                            if (diagram.Blocks[j] is LogicGateBlockDDCc)
                            {

                                if (last != null)
                                {
                                    current = (CodeBlock)diagram.Blocks[j];
                                    if (last.IsEqualToPack(current) && last.Diagram == current.Diagram)
                                    {
                                        if (last.PackedBlocks == null) { last.PackedBlocks = new ArrayList(); }

                                        if (last.PackedBlocks.Count < last.MaxPacked)
                                        {
                                            current.Packed = true;
                                            last.PackedBlocks.Add(current);
                                        }
                                        else
                                        {
                                            last = null;
                                        }
                                    }
                                    else
                                    {
                                        last = null;
                                    }

                                }

                                if (diagram.Blocks[j] is CodeBlock && last == null)
                                {
                                    last = (CodeBlock)diagram.Blocks[j];
                                }
                            }//if
                            else
                            {
                                last = null;
                            }//else
                        }//if
                    }//for
                }//else

            }

            //Inserisce i moduli nell'array dello scheduling
            foreach (Block b in diagram.Blocks)
            {
                if (b is CodeBlock)
                {
                    if (((CodeBlock)b).Packed == false)
                    {
                        primitivemodules.Add(b);
                        plc.CompilerDiagnostic.TotalScheduledModules++;
                        plc.SchedulerProgramList[nextISCtoinsert++] = ((CodeBlock)b).PrimitiveModule.ISC;
                        if (ISCs.Contains(((CodeBlock)b).PrimitiveModule.ISC) == false)
                        {
                            ISCs.Add(((CodeBlock)b).PrimitiveModule.ISC);
                        }
                        
                        if (b.SubDiagram != null)
                        {
                            // Sub-diagrams are scheduled through ScheduleFBDBlocks.
                            this.ScheduleFBDBlocks(plc, b.SubDiagram, ISCs, ref nextISCtoinsert, ref primitivemodules);
                        }
                    }
                }
            }//foreach
        }








        /// <summary>
        /// Carica i parametri dei blocchi con gli indirizzi assoluti per DDC3
        /// </summary>
        /// <param name="allmodules"></param>
        private void AbsFBDBlockAllocationDDCCompact(DDCCompact plc, ref ArrayList allmodules)
        {
            #region AregionCVAREA_ADDRESS,CVAREA_LEN,VMAREA_ADDRESS,VMAREA_LEN,NVVAREA_ADDRESS,NVVAREA_LEN,VVAREA_ADDRESS,VVAREA_LEN,SVAREA_ADDRESS,SVBITAREA_LEN,CVBITAREA_ADDRESS,CVBITAREA_LEN
            // Area addresses and sizes are constants of the PLC, and each bit area follows its
            // byte area.
            plc.CVArea.Address = plc.ADDRESS_CVAREA;
            plc.CVArea.MaxLength = plc.SIZE_CVAREA;
            plc.CVBitArea.MaxLength = plc.SIZE_CVBITAREA;
            plc.VMArea.Address = plc.ADDRESS_VMAREA;
            plc.VMArea.MaxLength = plc.SIZE_VMAREA;
            plc.VMBitArea.MaxLength = plc.SIZE_VMBITAREA;
            plc.VVArea.Address = plc.ADDRESS_VVAREA;
            plc.VVArea.MaxLength = plc.SIZE_VVAREA;
            plc.VVBitArea.MaxLength = plc.SIZE_VVBITAREA;
            plc.NVVArea.Address = plc.ADDRESS_NVVAREA;
            plc.NVVArea.MaxLength = plc.SIZE_NVVAREA;
            plc.NVVBitArea.MaxLength = plc.SIZE_NVVBITAREA;


            plc.CVBitArea.Address = plc.CVArea.Address + plc.CVArea.MaxLength;
            plc.VMBitArea.Address = plc.VMArea.Address + plc.VMArea.MaxLength;
            plc.NVVBitArea.Address = plc.NVVArea.Address + plc.NVVArea.MaxLength;
            plc.VVBitArea.Address = plc.VVArea.Address + plc.VVArea.MaxLength;

            //
            //Setto l'indirizzo ed il numero di bit dell'area dummy True
            //
            CodeBlock.DummyShortZeroAddress = plc.CVArea.Address;
            CodeBlock.DummyTrueAddress = plc.CVBitArea.Address;
            CodeBlock.DummyTrueBit = 0;
            CodeBlock.DummyFalseAddress = plc.CVBitArea.Address;
            CodeBlock.DummyFalseBit = 1;
            #endregion
            this.FillAbsoluteVariablesAddress(plc);

            foreach (Object o in allmodules)
            {
                if (o is CodeBlock)
                {
                    CodeBlock cb = (CodeBlock)o;
                    cb.FillAbsoluteAddress(plc, ref allmodules);
                    if (cb.PackedBlocks != null)
                    {
                        foreach (Object opacked in cb.PackedBlocks)
                        {
                            ((CodeBlock)opacked).FillAbsoluteAddress(plc, ref allmodules);
                        }
                    }
                }
                else
                {
                    ((SketchBlock)o).FillAbsoluteAddress(plc, ref allmodules);
                }
            }


            // Unlike the generic version, configuration bytes 0 to 4 are left as the blocks set
            // them.
            foreach (Object o in allmodules)
            {
                if (o is CodeBlock)
                {
                    CodeBlock cb = (CodeBlock)o;
                    cb.AnalyzePinAndFillCfgBuffer();
                }
            }

            foreach (Object obj in allmodules)
            {
                if (obj is CodeBlock)
                {
                    (obj as CodeBlock).AnalyzePinAndFillCfgBufferPostCompile();
                }
            }
        }//func






        /// <summary>
        /// Crea il file <plc>.HEX con la configurazione degli ingressi analogici e le tabelle EU per DDCWce
        /// </summary>
        /// <param name="plc"></param>
        private void CreateFieldHEXDDCWceFile(DDCWce plc)
        {
            int oldErrors = App.Errors.Count;
            string file = plc.FieldHEXFilePath;
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));
            INHX32 inhx32 = new INHX32();

            // Header: byte 0 is the ADC count, bytes 1 to 3 are zero and bytes 4 to 7 are 0xFF.
            // From byte 8 there are 16 bytes per ADC.
            byte[] buffer = new byte[plc.SIZE_AICONFIGURATION];
            byte[] eutables = new byte[plc.SIZE_ADCEUTABLES];

            buffer[0] = (byte)plc.Boards.ADCs.Count;
            buffer[1] = 0;
            buffer[2] = 0;
            buffer[3] = 0;
            buffer[4] = 0xFF;
            buffer[5] = 0xFF;
            buffer[6] = 0xFF;
            buffer[7] = 0xFF;

            int offset = 8;
            int euoffset = 0;
            Hashtable placedSensors = new Hashtable();

            foreach (ADC adc in plc.Boards.ADCs)
            {
                // Per-ADC record: +0 the offset byte, +4 flags, +8 and +9 the sample filter, +12
                // to +15 the EU table pointer.
                buffer[offset] = (byte)((int)Math.Round(adc.Offset, 0) >> 2);
                buffer[offset + 1] = 0;
                buffer[offset + 2] = 0;
                buffer[offset + 3] = 0;
                buffer[offset + 4] = 0;
                buffer[offset + 5] = 0;
                buffer[offset + 6] = 0;
                buffer[offset + 7] = 0;

                // For ADCs on the board class tested here, PreCalcType is shifted left by one and
                // ORed into byte +4.
                if (adc.Board != null && adc.Board is BeckhoffBoard)
                {
                    buffer[offset + 4] |= (byte)((adc.Board as BeckhoffBoard).PreCalcType << 1);
                }

                //Filtro campioni
                byte[] temparray;
                // Samples encoding: 0 to 200 are kept as they are. 201 to 220 give (S - 200) ×
                // 200, so 205 gives 1000. 221 to 255 give (S - 220) × 6000, so 225 gives 30000.
                // The result is stored low byte first.
                if (adc.Samples >= 0 && adc.Samples <= 200)
                {
                    temparray = BitConverter.GetBytes((ushort)adc.Samples);
                }
                else if (adc.Samples > 200 && adc.Samples <= 220)
                {
                    temparray = BitConverter.GetBytes((ushort)((adc.Samples - 200) * 200));
                }
                else if (adc.Samples > 220 && adc.Samples <= 255)
                {
                    temparray = BitConverter.GetBytes((ushort)((adc.Samples - 220) * 6000));
                }
                else
                {
                    temparray = BitConverter.GetBytes((ushort)0);
                }

                buffer[offset + 8] = temparray[0];
                buffer[offset + 9] = temparray[1];
                buffer[offset + 10] = 0;
                buffer[offset + 11] = 0;

                // Sensor IDs from 999900 to 999999 have no EU table. Byte +4 becomes 2, replacing
                // any board bits, and three specific IDs also OR in 0x10. The pointer stays zero.
                if (adc.SensorID >= 999900 && adc.SensorID <= 999999)
                {
                    //Sensori speciali senza tabella EU
                    buffer[offset + 4] = 2;
                    if (adc.SensorID == 999900)
                    {
                        buffer[offset + 4] |= 0x10;
                    }

                    if (adc.SensorID == 999904)
                    {
                        buffer[offset + 4] |= 0x10;
                    }
                    else if (adc.SensorID == 999903)
                    {
                        buffer[offset + 4] |= 0x10;
                    }

                    offset += 16;
                }
                else
                {
                    EU eu = App.GetEU(adc.SensorID);

                    if (eu != null)
                    {
                        if (!placedSensors.ContainsKey(adc.SensorID))
                        {
                            placedSensors.Add(adc.SensorID, "dummy");

                            // Each sensor's EU table is appended once to eutables, and eu.Offset
                            // is its position there. The pointer adds ADDRESS_ADCEUTABLES + 2 to
                            // skip the table block's length header: offset 40 gives base + 42.
                            temparray = eu.GetBinTableDDCWce();
                            Array.Copy(temparray, 0, eutables, euoffset, temparray.Length);
                            eu.Offset = euoffset;
                            euoffset += temparray.Length;
                        }

                        //Punta alla tabella EU
                        temparray = BitConverter.GetBytes(eu.Offset + plc.ADDRESS_ADCEUTABLES + 2);
                        buffer[offset + 12] = temparray[0];
                        buffer[offset + 13] = temparray[1];
                        buffer[offset + 14] = temparray[2];
                        buffer[offset + 15] = temparray[3];

                        offset += 16;
                    }
                    else
                    {
                        // A missing EU adds an error and does not advance offset, so the next ADC
                        // reuses these 16 bytes.
                        App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_SENSORDEFINITIONMISSING"), adc.Name),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                    }
                }
            }

            //Configurazione ingressi analogici
            byte[] aiconfiguration = new byte[plc.Boards.ADCs.Count * 16 + 8 + 2];
            // Only the used part is kept: 8 + 16 per ADC + 2 CRC bytes, so 3 ADCs give 58 bytes.
            Array.Copy(buffer, aiconfiguration, aiconfiguration.Length);

            byte[] crc = BitConverter.GetBytes(Modbus.CRC16(aiconfiguration, aiconfiguration.Length - 2));
            aiconfiguration[aiconfiguration.Length - 2] = crc[0];
            aiconfiguration[aiconfiguration.Length - 1] = crc[1];

            inhx32.AddBlock(plc.ADDRESS_AICONFIGURATION, aiconfiguration);

            //Tabelle EU
            byte[] eubuffer = new byte[euoffset + 2 + 2];
            // EU block: a 2-byte length (tables + 2), the tables, then the CRC. 40 table bytes
            // give a length of 42 and a block of 44 bytes.
            Array.Copy(eutables, 0, eubuffer, 2, eubuffer.Length - 2);

            byte[] len = BitConverter.GetBytes((ushort)(euoffset + 2));
            eubuffer[0] = len[0];
            eubuffer[1] = len[1];

            crc = BitConverter.GetBytes(Modbus.CRC16(eubuffer, eubuffer.Length - 2));
            eubuffer[eubuffer.Length - 2] = crc[0];
            eubuffer[eubuffer.Length - 1] = crc[1];

            inhx32.AddBlock(plc.ADDRESS_ADCEUTABLES, eubuffer);

            if (App.Errors.Count == oldErrors)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file));
                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }
        }






        /// <summary>
        /// Crea il file <plc>.HEX dei programmi per i PLC DDCWce
        /// </summary>
        private void CreateProgramsHEXDDCWceFile(DDCWce plc)
        {
            int oldErrors = App.Errors.Count;
            ProgramsToCompile.Clear();

            // The capacity comes from the PLC constant MAX_PROGRAMS.
            plc.CompilerDiagnostic.MaxScheduledModules = plc.MAX_PROGRAMS;
            plc.CompilerDiagnostic.Reset();

            //Libera i moduli PID
            plc.VMArea.ClearAllocations();
            plc.VMBitArea.ClearAllocations();

            App.AddOutputString(App.Resources.GetString("REBUILD_PLC_GENERATEPROGRAMS"));

            int i = 0;

            foreach (string name in plc.ProgramsFile)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_COMPILEPROGRAM"), name));

                Program program = null;

                //Controlla se il programma è stato precaricato dopo un focususercontrol evento
                foreach (Program openp in plc.OpenPrograms)
                {
                    if (openp.Name == name)
                    {
                        program = openp;
                        break;
                    }
                }

                if (program == null)
                {
                    //Carica il programma dal path di compilazione
                    try
                    {
                        if ((string)plc.ProgramsFileTypes[i] == "FBDProgram")
                        {
                            program = FBDProgram.Load(Program.GetFileName(plc, name));
                        }
                        program.PLC = plc;
                    }
                    catch
                    {
                        App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTLOADPROGRAM"), Program.GetFileName(plc, name)),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                        i++;
                        continue;
                    }
                }

                program.Save();  //E' sempre necessario provocare un salvataggio per avere la copia del .gbl attuale

                //Compila il programma
                program.ClearCompile();
                program.Compile(this);
                //Accoda il programma alla lista dei programmi compilati.
                ProgramsToCompile.Add(program);
                i++;
            }

            ///Inizia la fase di scheduling specializzata in base al PLC
            FillSchedulerDDCWce(plc, ProgramsToCompile, out ArrayList primitivemodules, out ArrayList allmodules);

            // The duplicate-name check is the same as in the other paths, over the DDCWce block
            // types.
            for (int o = 0; o < primitivemodules.Count; o++)
            {
                Block blockO = primitivemodules[o] as Block;
                if (blockO is TimerBlock || blockO is PIDBlockWce || blockO is ROnOffBlockWce || blockO is CompensatorBlockWce || blockO is POnOffBlock)
                {
                    //check for duplicate names
                    for (int k = o + 1; k < primitivemodules.Count; k++)
                    {
                        Block blockK = primitivemodules[k] as Block;

                        if (blockO != null && blockK != null)
                        {
                            if (blockO.Name.ToLower() == blockK.Name.ToLower())
                            {
                                App.AddWarning(new Warning(string.Format(ResStrings.REBUILD_WARNING_DUPLICATENAME, blockO.Name),
                                                       plc.Name + "(" + ((Program)blockO.Diagram.Parent).Name + "-" + ((Program)blockK.Diagram.Parent).Name + ")"));
                            }
                        }
                    }//for k
                }//if
            }

            // Work and backup slots are kept across builds here, unlike in the generic allocator.
            AllocateWorkingBufferDDCWce(plc, ref primitivemodules);

            //Copia i valori dei setpoints di default e
            //ne assegna gli indirizzi nell'area di memoria
            AllocateSetpointBufferDDCWce(plc, ref primitivemodules);

            AbsFBDBlockAllocationDDCWce(plc, ref allmodules);

            //
            //Copia la configurazione dei Blocks al posto giusto
            //in base agli indirizzi calcolati
            //
            FillConfigurationBufferDDCWce(plc, ref primitivemodules);

            //
            //Crea il file di configurazione per i setpoints
            //
            CreateSetpointsHEXPLCFile(plc, ref primitivemodules, ref allmodules);


            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALPROGRAMS"), plc.CompilerDiagnostic.TotalScheduledModules, plc.CompilerDiagnostic.MaxScheduledModules));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALWORKBUFFER"), plc.CompilerDiagnostic.TotalWorkingBufferFilled, plc.WorkBuffer.MaxLength));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALBACKUPWORKBUFFER"), plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled, plc.BackupWorkBuffer.MaxLength));
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_SCHEDULE_TOTALSETPOINTBUFFER"), plc.CompilerDiagnostic.TotalSetpointBufferFilled, plc.SetpointsBuffer.MaxLength));


            //-------------------------------------------------------------
            //Genera il file .HEX
            //-------------------------------------------------------------
            string file = plc.ProgramsHEXFilePath;
            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));

            INHX32 inhx32 = new INHX32();
            int modulesAddress = 0, typesAddress = 0;

            //Position on Stack
            inhx32.AddBlock(plc.ADDRESS_SCHEDULERPROGRAMSLIST, plc.SchedulerProgramList);

            // The configuration buffer goes to a fixed address. Module offsets are shifted by that
            // address plus 2 to skip the length header, as in the generic path.
            plc.ConfigurationBufferAddress = plc.ADDRESS_CONFIGURATIONBUFFER;
            plc.ConfigurationBufferMaxLen = plc.SIZE_CONFIGURATIONBUFFER;
            inhx32.AddBlock(plc.ADDRESS_CONFIGURATIONBUFFER, plc.ConfigurationBuffer);

            int moduleAddress = plc.ADDRESS_CONFIGURATIONBUFFER + 2;

            foreach (CodeBlock c in primitivemodules)
            {
                c.PrimitiveModule.ConfigurationBufferAddress += moduleAddress;
            }

            //Inserisce in memoria la versione firmware.
            inhx32.AddBlock(plc.ADDRESS_VERSIONBUFFER, plc.GetVersionsBuffer());

            //Inserisce gli offset dell'area di interscambio dati per le schede remote sulla porta I2C
            IOPointerWce ioOffsets = new IOPointerWce();

            // DDCModuloWce PLCs, other than DDCCincoze, get an I2C configuration block: bytes 0-1
            // the message count, 2-3 the local board count, records from byte 24, and the CRC at
            // the end. The same array is also kept on the PLC as I2CBuffer.
            if (plc is DDCModuloWce && !(plc is DDCCincoze))
            {
                byte[] localbuffer = new byte[(plc as DDCModuloWce).SIZE_I2CCONFIGURATION];

                ioOffsets.DIAddress = (plc as DDCModuloWce).DIAREA_ADDRESS;
                ioOffsets.StartAIbinAddress = (plc as DDCModuloWce).AIBINAREA_ADDRESS;
                ioOffsets.StartAIEUAddress = (plc as DDCModuloWce).AIEUAREA_ADDRESS;

                ioOffsets.DOAddress = (plc as DDCModuloWce).ADDRESS_DOTX;
                ioOffsets.AIAddress = (plc as DDCModuloWce).AIEUAREA_ADDRESS;
                ioOffsets.AOAddress = (plc as DDCModuloWce).AOAREA_ADDRESS;

                int len = 0;
                byte[] temparray;
                byte[] db = (plc as DDCModuloWce).CreateI2CBuffer(out len, ref ioOffsets);

                plc.I2CMessages = len;
                temparray = BitConverter.GetBytes(len);

                localbuffer[0] = temparray[0];//tot board
                localbuffer[1] = temparray[1];

                temparray = BitConverter.GetBytes(plc.GetLocalBoards());

                localbuffer[2] = temparray[0]; //tot remote boards
                localbuffer[3] = temparray[1];

                Array.Copy(db, 0, localbuffer, 24, db.Length);//24 is the first available byte to copy from db

                temparray = BitConverter.GetBytes(Modbus.CRC16(localbuffer, localbuffer.Length - 2));
                localbuffer[localbuffer.Length - 2] = temparray[0];
                localbuffer[localbuffer.Length - 1] = temparray[1];


                inhx32.AddBlock(((plc as DDCModuloWce).ADDRESS_I2CCONFIGURATION), localbuffer);
                (plc as DDCModuloWce).I2CBuffer = localbuffer;

            }

            // DDCX PLCs add a serial block: bytes 0-1 the record count, 2-3 SerialIOTimeout,
            // records from byte 24, and the CRC at the end.
            if (plc is DDCX)
            {
                int len = 0;
                DDCX ddcx = plc as DDCX;

                byte[] localbuffer = new byte[ddcx.SIZE_SERIALCONFIGURATION];

                byte[] db = ddcx.CreateSerialBuffer(out len, ref ioOffsets);

                Array.Copy(db, 0, localbuffer, 24, db.Length);//24 is the first available byte to copy from db

                byte[] specificvar;

                specificvar = BitConverter.GetBytes(len);
                localbuffer[0] = specificvar[0];
                localbuffer[1] = specificvar[1];

                if (plc is DDCX)
                {
                    specificvar = BitConverter.GetBytes((plc as DDCX).SerialIOTimeout);
                    localbuffer[2] = specificvar[0];
                    localbuffer[3] = specificvar[1];
                }

                specificvar = BitConverter.GetBytes(Modbus.CRC16(localbuffer, localbuffer.Length - 2));
                localbuffer[localbuffer.Length - 2] = specificvar[0];
                localbuffer[localbuffer.Length - 1] = specificvar[1];

                inhx32.AddBlock(ddcx.ADDRESS_SERIALCONFIGURATION, localbuffer);

                ddcx.SerialIOBuffer = localbuffer;

            }

            // Constants go to the CVArea address that AbsFBDBlockAllocationDDCWce set.
            inhx32.AddBlock(plc.CVArea.Address, plc.GetConstantBuffer(ref ProgramsToCompile));

            foreach (Program program in ProgramsToCompile)
            {
                program.Save();
            }

            if (App.Errors.Count == oldErrors)
            {
                plc.Scheduling.Clear();
                int j = 0;

                plc.LastPLCSchedulingTime = plc.SchedulingMilliseconds();

                foreach (CodeBlock cb in primitivemodules)
                {
                    Schedulated scheduling = new Schedulated();
                    scheduling.Name = cb.Name;
                    scheduling.ModuleType = cb.GetType().Name;
                    scheduling.TimeToRun = cb.TimeToRun;
                    scheduling.ISC = cb.PrimitiveModule.ISC;
                    scheduling.TypeListPosition = cb.TypeListPosition + typesAddress;
                    scheduling.ProgramPositionAddress = modulesAddress + j;
                    scheduling.EntryPoint = cb.EntryPoint;
                    scheduling.RunMode = cb.RunMode;
                    scheduling.QuantumTime = cb.QuantumTime;
                    if (cb.Diagram.Parent is Program)
                    {
                        scheduling.ProgramName = ((Program)cb.Diagram.Parent).Name;
                    }
                    else
                    {
                        scheduling.ProgramName = "";
                    }
                    scheduling.Cycles = cb.Cycles;
                    scheduling.MultipleRun = cb.MultipleRun;

                    scheduling.ConfigurationBufferAddress = cb.PrimitiveModule.ConfigurationBufferAddress;
                    scheduling.ConfigurationBufferLen = cb.PrimitiveModule.ConfigurationBufferLen;

                    scheduling.SetpointsBufferAddress = cb.PrimitiveModule.SetpointsBufferAddress;
                    scheduling.SetpointsBufferLen = cb.PrimitiveModule.SetpointsBufferLen;

                    scheduling.WorkingBufferAddress = cb.PrimitiveModule.WorkingBufferAddress;
                    scheduling.WorkingBufferLen = cb.PrimitiveModule.WorkingBufferLen;

                    scheduling.BackupWorkingBufferAddress = cb.PrimitiveModule.BackupWorkingBufferAddress;
                    scheduling.BackupWorkingBufferLen = cb.PrimitiveModule.BackupWorkingBufferLen;

                    scheduling.ParentBlock = cb;

                    plc.Scheduling.Add(scheduling);
                    j++;
                }

                if (!plc.ExecutionTimeValid())
                {
                    double calcTime = plc.CalcExecutionTime();
                    double LastPLCSchedulingTime = plc.SchedulingMilliseconds();
                    double RecommendedTime = LastPLCSchedulingTime;
                    int SchedulerCycles = plc.Settings.Scheduler.SchedulerCycle + 1;
                    while (!plc.ExecutionTimeValid((int)RecommendedTime))
                    {
                        RecommendedTime = plc.SchedulingMilliseconds(SchedulerCycles);
                        if (SchedulerCycles > 250) { break; }
                        SchedulerCycles++;
                    }

                    App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_EXECUTIONTIMEEXECEDED"),
                                               calcTime, LastPLCSchedulingTime, RecommendedTime),
                                               string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), plc.Name, plc.Code)));
                }
            }


            if (App.Errors.Count == oldErrors)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file));
                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }
        }







        /// <summary>
        /// Riempie il buffer di configurazione runtime del plc DDCWce
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="buffer"></param>
        public void FillConfigurationBufferDDCWce(DDCWce plc, out byte[] buffer)
        {
            plc.ModbusDDCCode = plc.Code;
            // The CRC is written into the array that RTConfigurationBuffer returns, after
            // ModbusDDCCode is set to the PLC code.
            buffer = plc.RTConfigurationBuffer;
            plc.Settings.Plc = plc;

            //compile CRC
            ushort iCRC16 = Modbus.CRC16(buffer, buffer.Length - 2);
            buffer[buffer.Length - 2] = (byte)(iCRC16 & 0xFF);
            buffer[buffer.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);
        }






        /// <summary>
        /// Crea il file <plc>.HEX con l'immagine di configurazione della PLC DDCWce.
        /// </summary>
        private void CreateConfigurationHEXPLCFileDDCWce(DDCWce plc)
        {
            int oldErrors = App.Errors.Count;
            string file = plc.ConfigurationHEXFilePath;

            App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_GENERATEHEXFILE"), file));

            INHX32 inhx32 = new INHX32();

            byte[] buffer = null;

            this.FillConfigurationBufferDDCWce(plc, out buffer);
            // The runtime configuration goes to its fixed address; the file is written only if no
            // error was added.
            inhx32.AddBlock(plc.ADDRESS_RTCONFIGURATIONBUFFER, buffer);

            if (App.Errors.Count == oldErrors)
            {
                App.AddOutputString(string.Format(App.Resources.GetString("REBUILD_PLC_WRITEHEXFILE"), file));

                try
                {
                    inhx32.WriteFile(file);
                }
                catch (Exception ex)
                {
                    string msg = string.Format(App.Resources.GetString("REBUILD_ERROR_CANNOTWRITEHEXFILE"), file, ex.Message);
                    App.AddError(new Error(msg, App.Resources.GetString("REBUILD_CONTEXT_FILEGENERATION")));
                }
            }
        }







        /// <summary>
        /// Copia il buffer di configurazione dei moduli per i plc DDCWce
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="primitivemodules"></param>
        private void FillConfigurationBufferDDCWce(PLC plc, ref ArrayList primitivemodules)
        {
            int offset;
            ArrayList configurationBytes = new ArrayList(1024);

            offset = 0;

            ushort iDataCRC16;

            foreach (CodeBlock cb in primitivemodules)
            {
                if (!cb.Packed)
                {
                    byte[] subbuffer = cb.GetConfigurationBuffer();
                    configurationBytes.AddRange(subbuffer);
                    cb.PrimitiveModule.ConfigurationBufferAddress = offset;
                    cb.PrimitiveModule.ConfigurationBufferLen = subbuffer.Length;

                    if (cb.PackedBlocks != null)
                    {
                        foreach (CodeBlock packed in cb.PackedBlocks)
                        {
                            packed.PrimitiveModule.ConfigurationBufferAddress = offset;
                            packed.PrimitiveModule.ConfigurationBufferLen = subbuffer.Length;
                        }
                    }

                    offset += subbuffer.Length;
                }
            }

            // Same layout as the generic buffer: the length header counts the data plus the 2 CRC
            // bytes.
            plc.ConfigurationBuffer = new byte[configurationBytes.Count + 2 + 2];

            //Mette la lunghezza dei messaggi
            plc.ConfigurationBuffer[0] = (byte)((configurationBytes.Count + 2) & 0xFF);
            plc.ConfigurationBuffer[1] = (byte)(((configurationBytes.Count + 2) & 0xFF00) >> 8);
            for (int j = 0; j < configurationBytes.Count; j++)
            {
                plc.ConfigurationBuffer[j + 2] = (byte)configurationBytes[j];
            }

            iDataCRC16 = Modbus.CRC16(plc.ConfigurationBuffer, plc.ConfigurationBuffer.Length - 2);
            plc.ConfigurationBuffer[plc.ConfigurationBuffer.Length - 2] = (byte)(iDataCRC16 & 0xFF);
            plc.ConfigurationBuffer[plc.ConfigurationBuffer.Length - 1] = (byte)((iDataCRC16 & 0xFF00) >> 8);
        }







        /// <summary>
        /// Alloca i setpoint dei moduli per i plc DDCWce
        /// </summary>
        /// <param name="plc"></param>
        /// <param name="primitivemodules"></param>
        private void AllocateSetpointBufferDDCWce(DDCWce plc, ref ArrayList primitivemodules)
        {
            plc.SetpointsBuffer.Address = plc.ADDRESS_SETPOINTBUFFER;
            plc.SetpointsBuffer.MaxLength = plc.SIZE_SETPOINTBUFFER;

            foreach (Object o in primitivemodules)
            {
                // The loop stops at the first entry that is not a CodeBlockWce. Slots persist
                // across builds, as in the generic setpoint allocator.
                if (!(o is CodeBlockWce)) { break; }

                PrimitiveModule pm = ((CodeBlockWce)o).PrimitiveModule;

                //Get the existing one if exists
                Pointer p = plc.SetpointsBuffer.GetReference(pm.SetpointsBufferAddressRef);
                //Is an existing one but the size was changed
                if (p != null && p.Length != pm.SetpointsBufferLen)
                {
                    //deallocate it
                    plc.SetpointsBuffer.Deallocate(p.Reference);
                    p = null;
                }

                if (pm.SetpointsBufferLen != 0)
                {
                    //Do not exists =>allocate a new one
                    if (p == null)
                    {
                        if (plc.SetpointsBuffer.Allocate(pm.SetpointsBufferLen, out pm.SetpointsBufferAddress, out pm.SetpointsBufferAddressRef))
                        {
                            plc.CompilerDiagnostic.TotalSetpointBufferFilled += pm.SetpointsBufferLen;
                            pm.SetpointsBufferAddress += plc.SetpointsBuffer.Address;
                            ((CodeBlockWce)o).SetpointAddress = pm.SetpointsBufferAddress;
                        }
                        else
                        {
                            throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_SETPOINTBUFFERFULL"));
                        }
                    }
                    else
                    {
                        plc.CompilerDiagnostic.TotalSetpointBufferFilled += pm.SetpointsBufferLen;
                        ((CodeBlockWce)o).SetpointAddress = pm.SetpointsBufferAddress; //Do not change nothing
                    }
                }//if
            }//foreach-ProgBlocks

            //Check memory used
            if (plc.CompilerDiagnostic.TotalSetpointBufferFilled > plc.SetpointsBuffer.MaxLength)
            {
                throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_SETPOINTBUFFERFULL"));
            }
        }







        /// <summary>
        /// Prepara l'area di scheduling con i moduli da eseguire per DDCWce
        /// </summary>
        /// <param name="programsToSchedule">Lista dei programmi da schedulare</param>
        /// <param name="primitivemodules">IN/OUT Contiene in uscita la lista dei blocchi primitivi</param>
        /// <param name="allmodules">Contiene in uscita la lista di tutti i moduli (primitivi e non)</param>
        private void FillSchedulerDDCWce(DDCWce plc, ArrayList programsToSchedule, out ArrayList primitivemodules, out ArrayList allmodules)
        {
            primitivemodules = new ArrayList(50);
            allmodules = new ArrayList(50);

            App.AddOutputString(App.Resources.GetString("REBUILD_SCHEDULE_START"));

            //I primi 2 byte contengono il numero dei moduli
            int nextISCtoinsert = 2;

            //Azzera l'array utilizzato per lo scheduling
            Array.Clear(plc.SchedulerProgramList, 0, plc.SchedulerProgramList.Length);

            // Indices 0 and 1 are reserved for the module count, so ISC bytes start at index 2.
            foreach (Program p in programsToSchedule)
            {
                if (p is FBDProgram)
                {
                    FBDProgram f = (FBDProgram)p;
                    foreach (Diagram d in f.Diagrams)
                    {
                        this.ScheduleFBDBlocksDDCWce(plc, d, ref nextISCtoinsert, ref primitivemodules);

                        foreach (Block b in d.Blocks)
                        {
                            allmodules.Add(b);
                        }
                    }
                }
            }

            // The list holds a 2-byte module count, one ISC byte per module, and a CRC over
            // everything except the last two bytes. Three modules write 03 00 and then three ISC
            // bytes.
            if (primitivemodules.Count <= plc.MAX_PROGRAMS)
            {
                byte[] count = BitConverter.GetBytes((ushort)primitivemodules.Count);
                plc.SchedulerProgramList[0] = count[0];
                plc.SchedulerProgramList[1] = count[1];

                //Calcolo del CRC della lista
                ushort iCRC16 = Modbus.CRC16(plc.SchedulerProgramList, plc.SchedulerProgramList.Length - 2);

                plc.SchedulerProgramList[plc.SchedulerProgramList.Length - 2] = (byte)(iCRC16 & 0xFF);
                plc.SchedulerProgramList[plc.SchedulerProgramList.Length - 1] = (byte)((iCRC16 & 0xFF00) >> 8);

                App.AddOutputString(App.Resources.GetString("REBUILD_SCHEDULE_END"));
            }
            else
            {
                App.AddError(new Error(string.Format(ResStrings.REBUILD_SCHEDULERFULL, plc.SchedulerProgramList.Length - 3)));
            }
        }







        /// <summary>
        /// Inserisce tutti i moduli del diagram nella lista di scheduling per DDCWce
        /// </summary>
        private void ScheduleFBDBlocksDDCWce(PLC plc, Diagram diagram, ref int nextISCtoinsert, ref ArrayList primitivemodules)
        {
            // No packing here: every code block is scheduled whatever its Packed flag, and each
            // sub-diagram comes right after its parent.
            foreach (Block b in diagram.Blocks)
            {
                if (b is CodeBlock)
                {
                    primitivemodules.Add(b);
                    plc.CompilerDiagnostic.TotalScheduledModules++;
                    plc.SchedulerProgramList[nextISCtoinsert++] = ((CodeBlock)b).PrimitiveModule.ISC;

                    if (b.SubDiagram != null)
                    {
                        this.ScheduleFBDBlocksDDCWce(plc, b.SubDiagram, ref nextISCtoinsert, ref primitivemodules);
                    }
                }
            }//foreach
        }







        /// <summary>
        /// Carica i parametri dei blocchi con gli indirizzi assoluti per DDCWce
        /// </summary>
        /// <param name="allmodules"></param>
        private void AbsFBDBlockAllocationDDCWce(DDCWce plc, ref ArrayList allmodules)
        {
            plc.CVArea.Address = plc.ADDRESS_CVAREA;
            plc.CVArea.MaxLength = plc.SIZE_CVAREA;
            plc.CVBitArea.MaxLength = plc.SIZE_CVBITAREA;
            plc.VMArea.Address = plc.ADDRESS_VMAREA;
            plc.VMArea.MaxLength = plc.SIZE_VMAREA;
            plc.VMBitArea.MaxLength = plc.SIZE_VMBITAREA;
            plc.VVArea.Address = plc.ADDRESS_VVAREA;
            plc.VVArea.MaxLength = plc.SIZE_VVAREA;
            plc.VVBitArea.MaxLength = plc.SIZE_VVBITAREA;
            plc.NVVArea.Address = plc.ADDRESS_NVVAREA;
            plc.NVVArea.MaxLength = plc.SIZE_NVVAREA;
            plc.NVVBitArea.MaxLength = plc.SIZE_NVVBITAREA;

            plc.CVBitArea.Address = plc.CVArea.Address + plc.CVArea.MaxLength;
            plc.VMBitArea.Address = plc.VMArea.Address + plc.VMArea.MaxLength;
            plc.NVVBitArea.Address = plc.NVVArea.Address + plc.NVVArea.MaxLength;
            plc.VVBitArea.Address = plc.VVArea.Address + plc.VVArea.MaxLength;

            //
            //Setto l'indirizzo ed il numero di bit dell'area dummy True
            //
            CodeBlock.DummyShortZeroAddress = plc.CVArea.Address;
            CodeBlock.DummyTrueAddress = plc.CVBitArea.Address;
            CodeBlock.DummyTrueBit = 0;
            CodeBlock.DummyFalseAddress = plc.CVBitArea.Address;
            CodeBlock.DummyFalseBit = 1;

            this.FillAbsoluteVariablesAddress(plc);

            foreach (Object o in allmodules)
            {
                if (o is CodeBlock)
                {
                    CodeBlock cb = (CodeBlock)o;
                    cb.FillAbsoluteAddress(plc, ref allmodules);
                    if (cb.PackedBlocks != null)
                    {
                        foreach (Object opacked in cb.PackedBlocks)
                        {
                            ((CodeBlock)opacked).FillAbsoluteAddress(plc, ref allmodules);
                        }
                    }
                }
                else
                {
                    ((SketchBlock)o).FillAbsoluteAddress(plc, ref allmodules);
                }
            }

            int usawaitcomm = 0;

            foreach (Object obj in allmodules)
            {
                if (obj is CodeBlock)
                {
                    CodeBlock cb = (CodeBlock)obj;
                    cb.AnalyzePinAndFillCfgBuffer();

                    Program cbProgram = null;
                    if (cb.Diagram.Parent is Program)
                    {
                        cbProgram = (Program)cb.Diagram.Parent;
                    }

                    // Five-byte trigger: four address bytes, then the mask at byte 4. ONE_SHOOT
                    // and ONE_3SHOOT leave bytes 0 to 4 as the block set them. Byte 5 always takes
                    // the diagram's Cycles.
                    if (cbProgram != null && cbProgram.ExecutionMode == Program.ExecutionModes.EVENT && cbProgram.RunVariableID >= 0)
                    {
                        //Leggo l'assoluto della markerboolean
                        Variable v = plc.GetVariableByID(cbProgram.RunVariableID);

                        if (v != null)
                        {
                            byte[] buff = BitConverter.GetBytes(v.AbsoluteAddress);
                            cb.PrimitiveModule.ConfigurationBuffer[0] = buff[0];
                            cb.PrimitiveModule.ConfigurationBuffer[1] = buff[1];
                            cb.PrimitiveModule.ConfigurationBuffer[2] = buff[2];
                            cb.PrimitiveModule.ConfigurationBuffer[3] = buff[3];
                            cb.PrimitiveModule.ConfigurationBuffer[4] = (byte)(0x01 << v.Bit);
                        }
                        else
                        {
                            cb.PrimitiveModule.ConfigurationBuffer[0] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[1] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[2] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[3] = 0;
                            cb.PrimitiveModule.ConfigurationBuffer[4] = 0;
                        }
                    }
                    else if (cbProgram == null || (cbProgram.ExecutionMode != Program.ExecutionModes.ONE_SHOOT && cbProgram.ExecutionMode != Program.ExecutionModes.ONE_3SHOOT))
                    {
                        cb.PrimitiveModule.ConfigurationBuffer[0] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[1] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[2] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[3] = 0;
                        cb.PrimitiveModule.ConfigurationBuffer[4] = 0;
                    }

                    cb.PrimitiveModule.ConfigurationBuffer[5] = cb.Diagram.Cycles;

                    if (cb.QuantumTime > 0)
                    {
                        usawaitcomm++;
                    }
                }
            }

            foreach (Object obj in allmodules)
            {
                if (obj is CodeBlock)
                {
                    (obj as CodeBlock).AnalyzePinAndFillCfgBufferPostCompile();
                }
            }
        }







        /// <summary>
        /// Inserisce i moduli del diagram nella lista di scheduling con impacchettamento delle porte logiche
        /// </summary>
        private void ScheduleFBDBlocksDDCWce(PLC plc, Diagram diagram, ArrayList ISCs, ref int nextISCtoinsert, ref ArrayList primitivemodules)
        {
            // Overload with packing, using the same rules as ScheduleFBDBlocks for LogicGateBlock
            // gates. Sub-diagrams go through ScheduleFBDBlocks.
            foreach (Block b in diagram.Blocks)
            {
                if (b is CodeBlock && b is LogicGateBlock)
                {
                    ((CodeBlock)b).PackedBlocks = null;
                    ((CodeBlock)b).Packed = false;
                }
            }

            CodeBlock last = null;
            CodeBlock current = null;

            if (plc.PLCCompilerSettings.DisablePacking == false)
            {
                //
                //Packing Full ON ->
                //Impacchetamento Package tra tutti i blocchi del diagram
                //anche a cavallo delle funzioni
                if (plc.PLCCompilerSettings.PackedFull == true)
                {
                    for (int j = 0; j < diagram.Blocks.Count; j++)
                    {
                        if (diagram.Blocks[j] is CodeBlock && diagram.Blocks[j] is LogicGateBlock)
                        {
                            if (last == null) { last = (CodeBlock)diagram.Blocks[j]; }
                            else
                            {
                                current = (CodeBlock)diagram.Blocks[j];
                                if (last.IsEqualToPack(current) && last.Diagram == current.Diagram)
                                {
                                    if (last.PackedBlocks == null) { last.PackedBlocks = new ArrayList(); }
                                    if (last.PackedBlocks.Count < last.MaxPacked)
                                    {
                                        current.Packed = true;
                                        last.PackedBlocks.Add(current);
                                    }
                                    else
                                    {
                                        last = null;
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    //
                    //Packing Package Full OFF -> Impacchetamento in modo placcato.
                    for (int j = 0; j < diagram.Blocks.Count; j++)
                    {
                        if (diagram.Blocks[j] is CodeBlock)
                        {
                            if (diagram.Blocks[j] is LogicGateBlock)
                            {

                                if (last != null)
                                {
                                    current = (CodeBlock)diagram.Blocks[j];
                                    if (last.IsEqualToPack(current) && last.Diagram == current.Diagram)
                                    {
                                        if (last.PackedBlocks == null) { last.PackedBlocks = new ArrayList(); }

                                        if (last.PackedBlocks.Count < last.MaxPacked)
                                        {
                                            current.Packed = true;
                                            last.PackedBlocks.Add(current);
                                        }
                                        else
                                        {
                                            last = null;
                                        }
                                    }
                                    else
                                    {
                                        last = null;
                                    }

                                }

                                if (diagram.Blocks[j] is CodeBlock && last == null)
                                {
                                    last = (CodeBlock)diagram.Blocks[j];
                                }
                            }//if
                            else
                            {
                                last = null;
                            }//else
                        }//if
                    }//for
                }//else

            }

            //Inserisce i moduli nell'array dello scheduling
            foreach (Block b in diagram.Blocks)
            {
                if (b is CodeBlock)
                {
                    if (((CodeBlock)b).Packed == false)
                    {
                        primitivemodules.Add(b);
                        plc.CompilerDiagnostic.TotalScheduledModules++;
                        plc.SchedulerProgramList[nextISCtoinsert++] = ((CodeBlock)b).PrimitiveModule.ISC;
                        if (ISCs.Contains(((CodeBlock)b).PrimitiveModule.ISC) == false)
                        {
                            ISCs.Add(((CodeBlock)b).PrimitiveModule.ISC);
                        }

                        if (b.SubDiagram != null)
                        {
                            this.ScheduleFBDBlocks(plc, b.SubDiagram, ISCs, ref nextISCtoinsert, ref primitivemodules);
                        }
                    }
                }
            }//foreach
        }







        /// <summary>
        /// Prepara l'area di lavoro e di backup per DDCWce
        /// mantenendo le allocazioni esistenti se la dimensione non cambia
        /// </summary>
        /// <param name="plc">PLC Instance</param>
        /// <param name="primitivemodules"></param>
        private void AllocateWorkingBufferDDCWce(DDCWce plc, ref ArrayList primitivemodules)
        {
            // No ClearAllocations here: work and backup slots are reused through
            // WBBufferAddressRef and NVWBBufferAddressRef while their lengths stay the same.
            plc.WorkBuffer.Address = plc.ADDRESS_WORKBUFFER;
            plc.WorkBuffer.MaxLength = plc.SIZE_WORKBUFFER;

            plc.BackupWorkBuffer.Address = plc.ADDRESS_NVWORKBUFFER;
            plc.BackupWorkBuffer.MaxLength = plc.SIZE_NVWORKBUFFER;

            foreach (Object o in primitivemodules)
            {
                if (!(o is CodeBlock)) { break; }

                PrimitiveModule pm = ((CodeBlock)o).PrimitiveModule;

                pm.WorkingBufferLen = (o as CodeBlockWce).LenVariableWorkBuffer();
                pm.BackupWorkingBufferLen = (o as CodeBlockWce).LenVariableBackupWorkBuffer();

                //Get the existing one if exists
                Pointer p = plc.WorkBuffer.GetReference(pm.WBBufferAddressRef);
                //Is an existing one but the size was changed
                if (p != null && p.Length != pm.WorkingBufferLen)
                {
                    plc.WorkBuffer.Deallocate(p.Reference);
                    p = null;
                }

                if (pm.WorkingBufferLen != 0)
                {
                    if (p == null)
                    {
                        if (plc.WorkBuffer.Allocate(pm.WorkingBufferLen, out pm.WorkingBufferAddress, out pm.WBBufferAddressRef))
                        {
                            plc.CompilerDiagnostic.TotalWorkingBufferFilled += pm.WorkingBufferLen;
                            pm.WorkingBufferAddress += plc.WorkBuffer.Address;
                            ((CodeBlockWce)o).WorkBufferAddress = pm.WorkingBufferAddress;
                        }
                        else
                        {
                            throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_WORKINGBUFFERFULL"));
                        }
                    }
                    else
                    {
                        plc.CompilerDiagnostic.TotalWorkingBufferFilled += pm.WorkingBufferLen;
                        ((CodeBlockWce)o).WorkBufferAddress = pm.WorkingBufferAddress;
                    }

                    //Backup working buffer
                    p = plc.BackupWorkBuffer.GetReference(pm.NVWBBufferAddressRef);
                    if (p != null && p.Length != pm.BackupWorkingBufferLen)
                    {
                        plc.BackupWorkBuffer.Deallocate(p.Reference);
                        p = null;
                    }

                    // The backup slot is handled only inside the branch for a non-zero work
                    // length, so a module with zero working length gets no backup slot either.
                    if (pm.BackupWorkingBufferLen != 0)
                    {
                        if (p == null)
                        {
                            if (plc.BackupWorkBuffer.Allocate(pm.BackupWorkingBufferLen, out pm.BackupWorkingBufferAddress, out pm.NVWBBufferAddressRef))
                            {
                                plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled += pm.BackupWorkingBufferLen;
                                pm.BackupWorkingBufferAddress += plc.BackupWorkBuffer.Address;
                                ((CodeBlockWce)o).NVWorkBufferAddress = pm.BackupWorkingBufferAddress;
                            }
                            else
                            {
                                throw new ApplicationException(App.Resources.GetString("REBUILD_ERROR_BACKUPWORKINGBUFFERFULL"));
                            }
                        }
                        else
                        {
                            plc.CompilerDiagnostic.TotalBackupWorkingBufferFilled += pm.BackupWorkingBufferLen;
                            ((CodeBlockWce)o).NVWorkBufferAddress = pm.BackupWorkingBufferAddress;
                        }
                    }
                }
            }
        }
    }

}
