/*
 * Builds the tree of HMI node groups that exposes a PLC's I/O, diagnostics, variables, alarms and
 * function-block data, and keeps this PLC's program files and variable table in step.
 * GenerateHMIbyPLC walks the boards, the variable table and every program from GetAllPrograms. It
 * adds I/O groups only when boards of that kind exist and block groups only when a matching block
 * appears, and it syncs data-logger blocks into the project's trend list as it goes. Save and Load
 * write and read the whole PLC through BinarySerializer, and Load re-links back-references before
 * returning the object. The RemoveVariableProgramReference overloads and AdjustChanges walk
 * program diagrams to keep VariableBlocks consistent with the variable table, saving programs
 * afterwards.
 */
using System;
using System.IO;
using System.Collections;
using System.Data;
using System.Text;
using System.Runtime.InteropServices;
using System.Reflection;
using RalroVio.Controls;
using LorleLor.Serialization;
using SelriVo.Runtime;
using System.Windows.Forms;
using System.Collections.Generic;

namespace PLCSketch
{
    public partial class PLC : System.ICloneable, IComparable
    {
        /// <summary>
        /// The base implementation reports that no Modbus HMI was generated and leaves hmi
        /// untouched. It is virtual, so a derived PLC type can build one.
        /// </summary>
        virtual public bool GenerateHMIModbusbyPLC(ref HMI hmi)
        {
            return false;
        }

        /// <summary>
        /// The base answer is false. It pairs with GenerateHMIModbusbyPLC, so a derived type can
        /// override both to declare and build a Modbus map.
        /// </summary>
        virtual public bool HasModbusMapping()
        {
            return false;
        }

        /// <summary>
        /// Appends child groups to hmigroup in a fixed order: analog inputs, analog outputs,
        /// digital inputs, digital outputs, diagnostics and clocks, program variables, globals,
        /// TX/RX exchange variables, alarms, then one group per kind of function block. I/O groups
        /// depend on board counts, so a PLC with no DAC boards gets no analog output group. The
        /// diagnostic, program-variable and alarm groups are always added, even when empty. Block
        /// nodes are built with hmi.ExportType, while the other generators receive the exporttype
        /// argument.
        /// </summary>
        public void GenerateHMIbyPLC(ref HMINodeGroup hmigroup, ref HMI hmi, HMI.ExportTypes exporttype)
        {
            //Generazione ADC
            if (Boards.ADCs.Count > 0)
            {
                HMINodeGroup hmiareaadc = new HMINodeGroup(AIEUAREA_STRING);
                hmigroup.AddNode(hmiareaadc);
                GenerateHMIGetADC(ref hmiareaadc, false, exporttype, false);
            }
            //Generazione DAC
            if (Boards.DACs.Count > 0)
            {
                HMINodeGroup hmiareadac = new HMINodeGroup(AOAREA_STRING);
                hmigroup.AddNode(hmiareadac);
                GenerateHMIGetDAC(ref hmiareadac, false, exporttype, false);
                // The manual-override group nests under the analog output group rather than under
                // hmigroup, so its nodes sit one level deeper.
                HMINodeGroup hmiareadacmanuale = new HMINodeGroup("Manual");
                hmiareadac.AddNode(hmiareadacmanuale);
                GenerateHMIGetDACManual(ref hmiareadacmanuale, false, false);
            }

            //Generazione DI
            if (Boards.DIs.Count > 0)
            {
                HMINodeGroup hmiareadi = new HMINodeGroup(DIAREA_STRING);
                hmigroup.AddNode(hmiareadi);
                GenerateHMIGetDIs(ref hmiareadi, false, exporttype, false);
                // Digital inputs are exposed twice, as individual bits and as packed words, both
                // in the same group.
                GenerateHMIGetDIWords(ref hmiareadi, exporttype, false, false);
            }
            //Generazione DO
            if (Boards.DOs.Count > 0)
            {
                HMINodeGroup hmiareado = new HMINodeGroup(DOAREA_STRING);
                hmigroup.AddNode(hmiareado);
                GenerateHMIGetDOs(ref hmiareado, false, exporttype, false);
                GenerateHMIGetDOWords(ref hmiareado, false, false);
                HMINodeGroup hmiareadamanuale = new HMINodeGroup("Manual");
                hmiareado.AddNode(hmiareadamanuale);
                GenerateHMIGetDOManual(ref hmiareadamanuale, false, false);
            }

            //Generazione Diagnostica e Clock
            HMINodeGroup groupdiagnostic = new HMINodeGroup(App.Resources.GetString("STRING_HMIRTOS_GROUP"));
            // Export is set explicitly here and on the program-variables group below; the I/O
            // groups above are not given a value in this method.
            hmigroup.AddNode(groupdiagnostic);
            groupdiagnostic.Export = true;
            GenerateDiagnosticHMINode(ref groupdiagnostic, false);
            GenerateClockHMINode(ref groupdiagnostic);
            GenerateClock2HMINode(ref groupdiagnostic);

            //Generazione variabili di tipo MemoryVariable
            ArrayList l = GetAllPrograms();
            HMINodeGroup hmiareavar = null;
            hmiareavar = new HMINodeGroup(App.Resources.GetString("STRING_HMILOCALVARIABLES_GROUP"));
            hmiareavar.Export = true;
            hmigroup.AddNode(hmiareavar);
            GenerateHMIVariables(ref hmiareavar, ref l, exporttype, false);

            //Variabili locali
            HMINodeGroup hmiareavarg = null;
            bool addglobals = false;
            // Only MemoryVariables from the PLC table qualify. ROM variables are skipped unless
            // this PLC is a StandAlonePLC or DDCCompact. Protected and alarm variables are always
            // skipped; alarms get their own group below. The globals group is created on the first
            // non-null node and attached afterwards, so a PLC with no eligible variable gets no
            // empty globals group.
            foreach (Variable v in Variables)
            {
                if (v is MemoryVariable)
                {
                    if (v.MemoryType != Variable.MemoryTypes.ROM
                              || this is StandAlonePLC
                              || this is DDCCompact)
                    {
                        if (!v.Protected && !(v is AlarmVariable))
                        {
                            HMINode hmiv = v.GenerateHMINode(this, SchedulingMilliseconds(), exporttype, false);
                            if (hmiv != null)
                            {
                                addglobals = true;
                                if (hmiareavarg == null)
                                {
                                    hmiareavarg = new HMINodeGroup(App.Resources.GetString("STRING_HMIGLOBALVARIABLES_GROUP"));
                                }
                                hmiareavarg.AddNode(hmiv);
                            }
                        }
                    }
                }
            }
            if (addglobals)
            {
                hmigroup.AddNode(hmiareavarg);
            }

            //Comunicatore WCE
            if (this is DDCWce)
            {
                HMINodeGroup grouptx = null;
                bool addtx = false;
                foreach (Variable v in (this as DDCWce).TXVariables)
                {
                    HMINode hmiv = v.GenerateHMINode(this, SchedulingMilliseconds(), exporttype, false);
                    if (hmiv != null)
                    {
                        addtx = true;
                        if (grouptx == null)
                        {
                            grouptx = new HMINodeGroup(App.Resources.GetString("STRING_HMITXVARIABLES_GROUP"));
                        }
                        grouptx.AddNode(hmiv);
                    }
                }
                if (addtx)
                {
                    hmigroup.AddNode(grouptx);
                }

                HMINodeGroup grouprx = null;
                {
                    bool addrx = false;
                    foreach (Variable v in (this as DDCWce).RXVariables)
                    {
                        HMINode hmiv = v.GenerateHMINode(this, SchedulingMilliseconds(), exporttype, false);
                        if (hmiv != null)
                        {
                            addrx = true;
                            if (grouprx == null)
                            {
                                grouprx = new HMINodeGroup(App.Resources.GetString("STRING_HMIRXVARIABLES_GROUP"));
                            }
                            grouprx.AddNode(hmiv);
                        }
                    }
                    if (addrx)
                    {
                        hmigroup.AddNode(grouprx);
                    }

                    if (this is DDCX)
                        (this as DDCX).GenerateComunicationHMI(hmigroup);
                }
            }
            // Same TX/RX grouping as the DDCWce branch, read from the DDCCompact lists.
            if (this is DDCCompact)
            {
                HMINodeGroup grouptx = null;
                bool addtx = false;
                foreach (Variable v in (this as DDCCompact).TXVariables)
                {
                    HMINode hmiv = v.GenerateHMINode(this, SchedulingMilliseconds(), exporttype, false);
                    if (hmiv != null)
                    {
                        addtx = true;
                        if (grouptx == null)
                        {
                            grouptx = new HMINodeGroup(App.Resources.GetString("STRING_HMITXVARIABLES_GROUP"));
                        }
                        grouptx.AddNode(hmiv);
                    }
                }
                if (addtx)
                {
                    hmigroup.AddNode(grouptx);
                }

                HMINodeGroup grouprx = null;
                {
                    bool addrx = false;
                    foreach (Variable v in (this as DDCCompact).RXVariables)
                    {
                        HMINode hmiv = v.GenerateHMINode(this, SchedulingMilliseconds(), exporttype, false);
                        if (hmiv != null)
                        {
                            addrx = true;
                            if (grouprx == null)
                            {
                                grouprx = new HMINodeGroup(App.Resources.GetString("STRING_HMIRXVARIABLES_GROUP"));
                            }
                            grouprx.AddNode(hmiv);
                        }
                    }
                    if (addrx)
                    {
                        hmigroup.AddNode(grouprx);
                    }

                    if (this is DDCX)
                        (this as DDCX).GenerateComunicationHMI(hmigroup);
                }
            }

            //Generazione allarmi
            HMINodeGroup hmiareaall = null;
            hmiareaall = new HMINodeGroup(App.Resources.GetString("STRING_HMIALARMS_GROUP"));
            hmigroup.AddNode(hmiareaall);
            // The alarm group receives individual alarms, packed alarm words and the alarm trace,
            // in that order.
            GenerateHMIGetAlarms(ref hmiareaall, false, exporttype, false);
            GenerateHMIGetAlarmsWord(ref hmiareaall, false, exporttype, false);
            GenerateHMIGetAlarmsTrace(ref hmiareaall, false, exporttype, false);

            // Each of these groups is created and attached to hmigroup the first time a block of
            // its category appears. Their order under hmigroup therefore follows the order in
            // which blocks are met across programs and diagrams.
            HMINodeGroup hmiareaplreg = null;
            HMINodeGroup hmiareaplpon = null;
            HMINodeGroup hmiareadataLogger = null;
            HMINodeGroup hmiareatimer = null;
            HMINodeGroup hmiareapanels = null;
            foreach (Program program in l)
            {
                if (program is FBDProgram)
                {
                    foreach (RalroVio.Controls.Diagram diagram in ((FBDProgram)program).Diagrams)
                    {
                        foreach (SketchBlock block in diagram.Blocks)
                        {
                            // A null result means the block publishes nothing. A node whose
                            // category matches none of the tests below is dropped.
                            HMINodeGroup hmib = block.GenerateHMINode(this, false, hmi.ExportType);
                            if (hmib != null)
                            {
                                if (hmib.Category == HMI.Categories.PID_NODE
                                    || hmib.Category == HMI.Categories.RONOFF_NODE
                                    || hmib.Category == HMI.Categories.COMPENSATOR_NODE)
                                {
                                    if (hmiareaplreg == null)
                                    {
                                        hmiareaplreg = new HMINodeGroup(App.Resources.GetString("STRING_HMIREGULATION_GROUP"));
                                        hmigroup.AddNode(hmiareaplreg);
                                    }
                                    hmiareaplreg.AddNode(hmib);
                                }

                                // Data-logger blocks also update the project's trend list. The
                                // node is expected to hold the data buffer at Nodes[0], the work
                                // buffer at Nodes[1] and the clear flag at Nodes[2].
                                if (hmib.Category == HMI.Categories.DATAOGGER_NODE)
                                {
                                    if (hmiareadataLogger == null)
                                    {
                                        hmiareadataLogger = new HMINodeGroup(App.Resources.GetString("STRING_HMITRENDS_GROUP"));
                                        hmigroup.AddNode(hmiareadataLogger);
                                    }
                                    hmiareadataLogger.AddNode(hmib);
                                    (hmib.Nodes[0] as HMIBufferNode).OPCPath(hmigroup.Name);
                                    // The trend container is created on demand, so the first
                                    // data-logger block has somewhere to go.
                                    if (Project.WPFProject.DataLogger == null)
                                        Project.WPFProject.DataLogger = new SelriVo.DataLogger.TrendsNamespace();
                                    if (Project.WPFProject.DataLogger != null)
                                    {
                                        //controllare se esiste gia e solo in quel caso cancellare e reinserire o inserire
                                        int index = -1;
                                        SelriVo.DataLogger.DDCTrend itemold = null;
                                        int i = 0;
                                        // Looks for an existing DDCTrend whose name matches the
                                        // block name, ignoring case. It remembers that trend's
                                        // position so the rebuilt trend can go back into the same
                                        // slot and the list order is kept.
                                        foreach (SelriVo.DataLogger.Trend trend in Project.WPFProject.DataLogger.Trends)
                                        {
                                            if (trend is SelriVo.DataLogger.DDCTrend
                                                && trend.Name.Equals(block.Name, StringComparison.InvariantCultureIgnoreCase))
                                            {
                                                itemold = trend as SelriVo.DataLogger.DDCTrend;
                                                index = i;
                                                break;
                                            }
                                            i++;
                                        }
                                        //nuovo
                                        SelriVo.DataLogger.DDCTrend itemnew = new SelriVo.DataLogger.DDCTrend();
                                        itemnew.Name = block.Name;
                                        itemnew.Description = block.Remark != "" ? block.Remark : block.Name;
                                        itemnew.DataItemID = (hmib.Nodes[0] as HMIBufferNode).OPCPath(hmigroup.Name);
                                        // OPC paths become item IDs by replacing every ':' with
                                        // '.' and adding the "Scada:" prefix; for example, a path
                                        // "A:B" becomes "Scada:A.B". The same rule is applied to
                                        // the work buffer and clear IDs.
                                        itemnew.DataItemID = "Scada:" + itemnew.DataItemID.Replace(':', '.');
                                        itemnew.BKWorkBufferItemID = (hmib.Nodes[1] as HMIBufferNode).OPCPath(hmigroup.Name);
                                        itemnew.BKWorkBufferItemID = "Scada:" + itemnew.BKWorkBufferItemID.Replace(':', '.');
                                        itemnew.ClearItemID = (hmib.Nodes[2] as HMIDigitalNode).OPCPath(hmigroup.Name);
                                        itemnew.ClearItemID = "Scada:" + itemnew.ClearItemID.Replace(':', '.');
                                        // The sample length is the size of the structure typed on
                                        // the block's DB pin.
                                        itemnew.SampleLen = block.GetStructureLen(block.GetPin("DB").StructureName);
                                        // Default sampling time, kept only when no earlier trend
                                        // with this name exists.
                                        itemnew.SampleTime = 900000;
                                        //copiare vecchi dati
                                        if (itemold != null)
                                        {
                                            // Settings a user may have edited on the earlier trend
                                            // override the defaults. The name and the three item
                                            // IDs stay freshly derived, and Columns is rebuilt
                                            // from the block rather than copied. The old trend is
                                            // removed before the new one is inserted at its index.
                                            itemnew.Description = itemold.Description;
                                            itemnew.SampleTime = itemold.SampleTime;
                                            itemnew.TrendLineColumns = itemold.TrendLineColumns;
                                            itemnew.MaxSamples = itemold.MaxSamples;
                                            itemnew.MaxShowTracks = itemold.MaxShowTracks;
                                            itemnew.PermittedAggregation = itemold.PermittedAggregation;
                                            itemnew.TimeStoreMode = itemold.TimeStoreMode;
                                            itemnew.QueryTypeDefault = itemold.QueryTypeDefault;
                                            itemnew.QueryAggregationDefault = itemold.QueryAggregationDefault;
                                            Project.WPFProject.DataLogger.Trends.Remove(itemold);
                                        }
                                        DataLoggerBlock dlb = block as DataLoggerBlock;
                                        // One column per input pin X1..Xn, with n = VarCount; for
                                        // VarCount 3 the pins read are X1, X2 and X3. Each pin is
                                        // traced back through its connection to the block that
                                        // drives it.
                                        for (int i2 = 0; i2 < dlb.VarCount; i2++)
                                        {
                                            Pin pin = block.GetPin("X" + (i2 + 1).ToString());
                                            Block bloccosx = pin.Connection.FindStartPin.Parent;
                                            SelriVo.DataLogger.TrendDDCColumn col = new SelriVo.DataLogger.TrendDDCColumn();
                                            itemnew.Columns.Add(col);
                                            // When the driver is a VariableBlock, the column takes
                                            // its description, unit, item name, formula and type
                                            // from the variable as resolved in this program. The
                                            // description falls back to the variable name when the
                                            // remark is empty.
                                            if (bloccosx != null && bloccosx is VariableBlock)
                                            {
                                                Variable v = (bloccosx as VariableBlock).GetVariable(program);
                                                col.Description = v.Remark != "" ? v.Remark : v.Name;
                                                col.UM = v.EU;
                                                col.ItemID = v.Name;
                                                col.IsDigital = v.Type == Pin.Types.DIGITAL;
                                                col.Formula = v.Formula;
                                                col.PrimitiveDataType = HMI.ConvertFromPinType(v.Type);
                                                // Digital columns are stored as UINT, whatever
                                                // ConvertFromPinType returned.
                                                if (col.IsDigital)
                                                    col.PrimitiveDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.UINT;
                                            }
                                            else
                                            {
                                                // Any other driving block gives a column with no
                                                // unit, item or formula. The column is typed from
                                                // the logger pin itself, and its description comes
                                                // from the driving block's remark or name.
                                                col.Description = bloccosx.Remark != "" ? bloccosx.Remark : bloccosx.Name;
                                                col.UM = "";
                                                col.ItemID = "";
                                                col.IsDigital = pin.Type == Pin.Types.DIGITAL;
                                                col.Formula = "";
                                                col.PrimitiveDataType = HMI.ConvertFromPinType(pin.Type);
                                                if (col.IsDigital)
                                                    col.PrimitiveDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.UINT;
                                            }
                                        }
                                        //inserimento
                                        if (index >= 0)
                                            Project.WPFProject.DataLogger.Trends.Insert(index, itemnew);
                                        else
                                            Project.WPFProject.DataLogger.Trends.Add(itemnew);
                                    }
                                }
                                if (hmib.Category == HMI.Categories.PONOFF_NODE
                                    || hmib.Category == HMI.Categories.PONOFFSA_NODE)
                                {
                                    if (hmiareaplpon == null)
                                    {
                                        hmiareaplpon = new HMINodeGroup(App.Resources.GetString("STRING_HMIPONOFF_GROUP"));
                                        hmigroup.AddNode(hmiareaplpon);
                                    }
                                    hmiareaplpon.AddNode(hmib);
                                }
                                if (hmib.Category == HMI.Categories.TIMER_NODE)
                                {
                                    if (hmiareatimer == null)
                                    {
                                        hmiareatimer = new HMINodeGroup(App.Resources.GetString("STRING_HMITIMER_GROUP"));
                                        hmigroup.AddNode(hmiareatimer);
                                    }
                                    hmiareatimer.AddNode(hmib);
                                }
                                if (hmib.Category == HMI.Categories.FANCPANELS_NODE)
                                {
                                    if (hmiareapanels == null)
                                    {
                                        hmiareapanels = new HMINodeGroup(App.Resources.GetString("STRING_FANCPANELS_GROUP"));
                                        hmigroup.AddNode(hmiareapanels);
                                    }
                                    hmiareapanels.AddNode(hmib);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds a standalone HMI node for one variable, tagged with this PLC's UniqueID and the
        /// variable's UniqueID. Non-digital variables become analog nodes with read-write access,
        /// zero deadband, and limits, formulas and digits copied from the variable. Digital
        /// variables become read-only bit nodes carrying their one/zero texts. Both kinds use a
        /// sampling time of 1000 and replace dots in the name, so "Tank.Level" becomes
        /// "Tank_Level".
        /// </summary>
        private HMINode GetHMINodeByVariable(Variable v)
        {
            if (v.Type != Pin.Types.DIGITAL)
            {
                HMIAnalogNode hmiv = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref hmiv.HMIID, UniqueID);
                HMINode.HMIID_SetBlockCode(ref hmiv.HMIID, v.UniqueID);
                hmiv.Code = Code;
                hmiv.Address = v.AbsoluteAddress;
                hmiv.Len = v.Len;
                hmiv.EU = v.EU;
                hmiv.MinValue = v.MinValue;
                hmiv.MaxValue = v.MaxValue;
                hmiv.AccessRights = HMI.AccessRights.READWRITE;
                hmiv.Deadband = 0.0;
                hmiv.SamplingTime = 1000;
                hmiv.Formula = v.Formula;
                hmiv.InvFormula = v.InvFormula;
                hmiv.Digits = v.Digits;
                hmiv.Type = v.Type;
                hmiv.Name = v.Name.Replace(".", "_");
                hmiv.Remark = v.Remark;
                return hmiv;
            }
            else
            {
                HMIDigitalNode hmiv = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref hmiv.HMIID, UniqueID);
                HMINode.HMIID_SetBlockCode(ref hmiv.HMIID, v.UniqueID);
                hmiv.Code = Code;
                hmiv.Address = v.AbsoluteAddress;
                hmiv.Bit = v.Bit;
                hmiv.OneText = v.OneText;
                hmiv.ZeroText = v.ZeroText;
                hmiv.AccessRights = HMI.AccessRights.READABLE;
                hmiv.SamplingTime = 1000;
                hmiv.Type = v.Type;
                hmiv.Name = v.Name.Replace(".", "_");
                hmiv.Remark = v.Remark;
                return hmiv;
            }
        }

        /// <summary>
        /// Collects the variables referenced by VariableBlocks in d. Any block that has a
        /// SubDiagram is not inspected itself; the method descends into its subdiagram instead.
        /// With local true, only blocks marked Local are resolved, through p. With local false,
        /// only non-local blocks are resolved, through the PLC table. array is shared across the
        /// recursive calls, and Contains keeps each variable once.
        /// </summary>
        private void GetUsedVariableRecursive(Diagram d, ref ArrayList array, Program p, bool local)
        {
            foreach (Block b in d.Blocks)
            {
                if (b.SubDiagram == null)
                {
                    if (b is VariableBlock)
                    {
                        int id = (b as VariableBlock).VariableID;
                        Variable v = null;
                        if ((b as VariableBlock).Local && local)
                        {
                            v = p.GetVariableByID(id);
                            if (!array.Contains(v))
                                array.Add(v);
                        }
                        if (!(b as VariableBlock).Local && !local)
                        {
                            v = GetVariableByID(id);
                            if (!array.Contains(v))
                                array.Add(v);
                        }
                    }
                }
                else
                    GetUsedVariableRecursive(b.SubDiagram, ref array, p, local);
            }
        }

        /// <summary>
        /// Returns one Program per name in ProgramsFile, in file order. An instance already in
        /// OpenPrograms is preferred, so unsaved edits are seen. Other programs are loaded from
        /// disk when ProgramsFileTypes at the same index says FBDProgram. If a load throws, or the
        /// type leaves p null so that setting p.PLC throws, the entry is skipped. i still advances
        /// on that path, keeping names and types aligned by index.
        /// </summary>
        public ArrayList GetAllPrograms()
        {
            int i = 0;
            ArrayList list = new ArrayList();
            foreach (string s in ProgramsFile)
            {
                Program p = null;
                foreach (Program p2 in OpenPrograms)
                {
                    if (p2.Name == s)
                    {
                        p = p2;
                        break;
                    }
                }
                if (p == null)
                {
                    try
                    {
                        if ((string)ProgramsFileTypes[i] == "FBDProgram")
                            p = FBDProgram.Load(Program.GetFileName(this, s));
                        p.PLC = this;
                    }
                    catch
                    {
                        i++;
                        continue;
                    }
                }
                list.Add(p);
                i++;
            }
            return list;
        }

        public void Save()
        {
            // The folder must exist before the file can be opened. FileMode.Create truncates any
            // earlier configuration, so the serialized PLC replaces it entirely.
            CreateDirectory();
            try
            {
                FileStream fileStream = new FileStream(ConfigurationFilePath, FileMode.Create, FileAccess.ReadWrite);
                BinarySerializer serializer = new BinarySerializer();
                serializer.Serialize(fileStream, this);
                fileStream.Close();
            }
            catch (System.Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// Reads the whole file into memory, closes it, and deserializes a PLC from the bytes. The
        /// settings and each board are then pointed back at the new instance and board names are
        /// adjusted. AddXIO lets a derived type add its own I/O, and a DDCCompact recomputes its
        /// addresses. Any exception is rethrown to the caller.
        /// </summary>
        public static void Load(string filename, out PLC plc)
        {
            try
            {
                FileStream fileStream = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                byte[] bytes = new byte[fileStream.Length];
                fileStream.Read(bytes, 0, bytes.Length);
                fileStream.Close();
                MemoryStream memoryStream = new MemoryStream(bytes);
                BinarySerializer serializer = new BinarySerializer();
                plc = (PLC)serializer.Deserialize(memoryStream);
                plc.Settings.Plc = plc;
                plc.Boards.AdjustName();
                plc.AddXIO();
                foreach (Board b in plc.Boards)
                {
                    b.PLC = plc;
                }

                if (plc is DDCCompact)
                    (plc as DDCCompact).UpdateAddress();
            }
            catch (System.Exception e)
            {
                throw e;
            }
        }

        /// <summary>
        /// A hook that Load calls after boards are restored; the base class does nothing here.
        /// </summary>
        public virtual void AddXIO()
        {
        }

        /// <summary>
        /// Works like GetAllPrograms, but each program that is already open is saved to its file
        /// first, so the returned list matches disk. The result comes back through the out
        /// parameter. p is reset after each entry so the null test for the next name starts fresh.
        /// </summary>
        public void FillPrograms(out ArrayList programs)
        {
            int i = 0;
            programs = new ArrayList();
            Program p = null;
            foreach (string s in ProgramsFile)
            {
                foreach (Program p2 in OpenPrograms)
                {
                    if (p2.Name == s)
                    {
                        p = p2;
                        p.Save(); // save in the case of changes since last hard save
                        break;
                    }
                }
                if (p == null)
                {
                    try
                    {
                        if ((string)ProgramsFileTypes[i] == "FBDProgram")
                            p = FBDProgram.Load(Program.GetFileName(this, s));
                        p.PLC = this;
                    }
                    catch
                    {
                        i++;
                        continue;
                    }
                }
                programs.Add(p);
                p = null;
                i++;
            }
        }

        /// <summary>
        /// Creates the PLC folder, and a default linker file in it, only when the folder is
        /// missing. Returns true in that case and false when the folder already existed, so an
        /// existing linker file is not rewritten here.
        /// </summary>
        public bool CreateDirectory()
        {
            DirectoryInfo plcDirInfo = new DirectoryInfo(Path);
            if (!plcDirInfo.Exists)
            {
                Directory.CreateDirectory(this.Path);
                CreateDefaultLinkerFile(plcDirInfo.FullName);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Wraps a single variable so the all-programs overload can clear its global references.
        /// </summary>
        public void RemoveVariableProgramReference(Variable v)
        {
            ArrayList list = new ArrayList();
            list.Add(v);
            this.RemoveVariableProgramReference(list);
        }

        /// <summary>
        /// Wraps a single variable so the per-program overload can clear its local references in p
        /// only.
        /// </summary>
        public void RemoveVariableProgramReference(Variable v, Program p)
        {
            ArrayList list = new ArrayList();
            list.Add(v);
            this.RemoveVariableProgramReference(list, p);
        }

        /// <summary>
        /// In an FBD program, every Local VariableBlock whose VariableID matches one of the
        /// variables is detached: its ID becomes 0 and its name becomes "??". The program is saved
        /// afterwards even if nothing matched. Programs that are not FBD are left untouched.
        /// </summary>
        public void RemoveVariableProgramReference(ArrayList variables, Program p)
        {
            if (p is FBDProgram)
            {
                foreach (Diagram diagram in ((FBDProgram)p).Diagrams)
                {
                    foreach (Block b in diagram.Blocks)
                    {
                        foreach (Variable v in variables)
                        {
                            if ((b is VariableBlock) && ((VariableBlock)b).Local && v.ID == ((VariableBlock)b).VariableID)
                            {
                                ((VariableBlock)b).VariableID = 0;
                                ((VariableBlock)b).Name = "??";
                            }
                        }
                    }
                }
                p.Save();
            }
        }

        /// <summary>
        /// Detaches references in every FBD program from GetAllPrograms, then saves each one.
        /// Non-local blocks that are not IOBlocks are matched by ID. Among local and IO blocks,
        /// only XExchangeIOBlocks are matched. A matching block gets VariableID 0 and the name
        /// "??".
        /// </summary>
        public void RemoveVariableProgramReference(ArrayList variables)
        {
            foreach (Program p in GetAllPrograms())
            {
                if (p is FBDProgram)
                {
                    foreach (Diagram diagram in ((FBDProgram)p).Diagrams)
                    {
                        foreach (Block b in diagram.Blocks)
                        {
                            foreach (Variable v in variables)
                            {
                                if (b is VariableBlock)
                                {
                                    if (!((VariableBlock)b).Local && !(b is IOBlock))
                                    {
                                        if (v.ID == ((VariableBlock)b).VariableID)
                                        {
                                            ((VariableBlock)b).VariableID = 0;
                                            ((VariableBlock)b).Name = "??";
                                        }
                                    }
                                    else
                                    {
                                        if (b is XExchangeIOBlock && v.ID == ((VariableBlock)b).VariableID)
                                        {
                                            ((VariableBlock)b).VariableID = 0;
                                            ((VariableBlock)b).Name = "??";
                                        }
                                    }
                                }
                            }
                        }
                    }
                    p.Save();
                }
            }
        }

        /// <summary>
        /// Refreshes every VariableBlock in every FBD program after variable v changed. Open
        /// programs are found by comparing their full file path. Programs that are not open are
        /// loaded, adjusted and then saved. Compile results are cleared before the blocks are
        /// adjusted. If any message, error or warning exists afterwards, the UI switches to the tab
        /// holding the activity list.
        /// </summary>
        public void AdjustChanges(Variable v, bool clearmessages)
        {
            if (clearmessages)
                App.Clear(false);
            int i = 0;
            string s;
            FBDProgram p;
            foreach (string s1 in ProgramsFile)
            {
                // With Path "plc" and program name "Main", the path compared and loaded is
                // "plc\Main.prg".
                s = Path + "\\" + s1 + ".prg";
                if ((string)ProgramsFileTypes[i] == "FBDProgram")
                {
                    p = null;
                    foreach (Program p2 in OpenPrograms)
                    {
                        if (p2.FileName == s)
                        {
                            p = (FBDProgram)p2;
                            break;
                        }
                    }
                    bool dosave = false;
                    if (p == null)
                    {
                        p = FBDProgram.Load(s);
                        p.PLC = this;
                        dosave = true; // a common program was not open --> save it after compile
                    }
                    i++;
                    p.ClearCompile();
                    foreach (Diagram diagram in p.Diagrams)
                    {
                        foreach (Block b in diagram.Blocks)
                        {
                            if (b is VariableBlock)
                                (b as VariableBlock).AdjustChanges(v, p, p.PLC);
                        }
                    }
                    if (dosave)
                        p.Save(); // a common program was not open --> save it after compile
                }
            }
            if (App.Messages.Count > 0 || App.Errors.Count > 0 || App.Warnings.Count > 0)
                App.Tab.SelectedTab = (TabPage)App.Activities.Parent;
        }

        /// <summary>
        /// Returns the smallest positive ID that no variable uses, scanning the table once per
        /// candidate. With IDs 1, 2 and 4 taken it returns 3; with an empty table it returns 1.
        /// </summary>
        public int GetNewVariableID()
        {
            bool flag = false;
            int i = 1;
            for (; i < Int32.MaxValue; i++)
            {
                flag = false;
                foreach (Variable v in this.Variables)
                {
                    if (v.ID == i)
                    {
                        flag = true;
                        break;
                    }
                }
                if (!flag)
                    break;
            }
            return i;
        }

        public void CreateModule(CodeBlock block)
        {
            if (block.Identifier == 100)
            {
                Module module = new Module();
            }
        }

        /// <summary>
        /// Linear search that returns the first variable with this ID, or null when none has it.
        /// </summary>
        public Variable GetVariableByID(int ID)
        {
            foreach (Variable var in this.Variables)
            {
                if (var.ID == ID)
                {
                    return var;
                }
            }
            return null;
        }

        /// <summary>
        /// Exact, case-sensitive name match. The first hit wins, and the result is null when no
        /// variable has the name.
        /// </summary>
        public Variable GetVariableByName(string name)
        {
            foreach (Variable var in this.Variables)
            {
                if (var.Name == name)
                {
                    return var;
                }
            }
            return null;
        }

        #region Load - Save

        /// <summary>
        /// Writes the default linker file into this PLC's own folder, given by Path.
        /// </summary>
        public void CreateDefaultLinkerFile()
        {
            CreateDefaultLinkerFile(this.Path);
        }
        #endregion

    }
}
