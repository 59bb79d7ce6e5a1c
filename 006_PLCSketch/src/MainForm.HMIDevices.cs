/*
 * Adds HMI definitions to the open project through explorer menu commands. It can paste a held
 * copy, add an empty third-party HMI, import or export one through a binary file, or fill an HMI
 * with preset point groups for two serial device types and a 24-zone TCP unit. Each path that
 * creates an HMI places its tree node beside the selection and adds the HMI to Project.HMIs. The
 * node becomes a child of a selected HMIsNode or a sibling of a selected HMITreeNode. Names are
 * kept unique without regard to case by appending _1, _2 and so on. The three preset handlers
 * create a fresh HMI through CreateThirdPartHMI when the HMIs folder is selected, and otherwise
 * append to the HMI behind the selected node.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

using RalroVio;
using RalroVio.Controls;
using LorleLor.Serialization;

using PLCSketch.UI;
using PLCSketch;

namespace PLCSketch {
    /// <summary>
    /// Description of MainForm.
    /// </summary>
    public partial class MainForm : Form {
        
        /// <summary>
        /// Paste HMI Node
        /// </summary>
        void m_mnuHMIPaste_Click(object sender, EventArgs e)
        {
            // Pasting happens only when a node is selected and it is the HMIs folder or an HMI
            // node. Any other selection, or a null m_copyhmi, does nothing.
            if (this.trwExplorer.SelectedNode!=null) {
                if (this.trwExplorer.SelectedNode is HMITreeNode || this.trwExplorer.SelectedNode is HMIsNode) {
                    HMI hmi;
                    if (m_copyhmi != null)
                    {
                        // A clone of m_copyhmi is added, not the held object itself, so m_copyhmi
                        // never enters Project.HMIs and can be pasted again.
                        hmi = (HMI)m_copyhmi.Clone();
                        // Each paste adds a further "Copy " prefix to the name. As when an HMI is
                        // loaded from a file, a name already in Project.HMIs takes _1, _2 and so on.
                        hmi.Name = "Copy " + hmi.Name;
                        // devName keeps the prefixed name, so each suffix replaces the previous
                        // one instead of stacking. With "Copy A" and "copy a_1" already present,
                        // the name goes from "Copy A" to "Copy A_1" to "Copy A_2", and the last is
                        // kept.
                        string devName = hmi.Name;
                        int ih = 1;
                        bool found = false;
                        // The scan restarts from the first HMI after every rename, because a new
                        // suffix may clash with a name already passed. The loop ends only after a
                        // full pass finds no match.
                        while (!found)
                        {
                            found = true;
                            foreach (HMI h in Project.HMIs)
                            {
                                // Both names are lowercased, so names that differ only in case
                                // count as taken.
                                if (h.Name.ToLower() == hmi.Name.ToLower())
                                {
                                    found = false;
                                    hmi.Name = devName + "_" + ih;
                                    ih++;
                                    break;
                                }
                            }
                        }
                        // The clone joins the project before its tree node is built, so the node
                        // wraps an HMI that is already registered.
                        this.Project.HMIs.Add(hmi);
                        HMITreeNode node = new HMITreeNode( hmi);
                        // With the HMIs folder selected, the node becomes its child. With an HMI
                        // node selected, it goes under that node's parent, next to the selected
                        // HMI.
                        if (this.trwExplorer.SelectedNode is HMIsNode)
                            this.trwExplorer.SelectedNode.Nodes.Add( node);
                        else
                            this.trwExplorer.SelectedNode.Parent.Nodes.Add(node);
                        HMI.CompleteIcon(hmi, node);
                    }
                }
            }
        }

        /// <summary>
        /// Creates an empty HMI, marks it for telemetry and third-party export, places and selects
        /// its node, and registers it in Project.HMIs. It is named Scada_n, with the lowest n from
        /// 1 up that no project HMI uses in any case. The preset handlers call it when the HMIs
        /// folder is selected, then fill the returned HMI's Root.
        /// </summary>
        HMI CreateThirdPartHMI() {
            bool found = false;
            int ih = 1;
            string devName = "Scada";
            // Unlike paste and import, the bare base name is never tried: the first candidate is
            // already Scada_1.
            string devNameAttempt = devName + "_" + ih;
            // ih is advanced before each scan, so each pass tests the next number. With Scada_1
            // and SCADA_2 taken, the passes test Scada_1, Scada_2 and Scada_3, and the third is
            // kept.
            while (!found)
            {
                devNameAttempt = devName + "_" + ih;
                ih++;
                found = true;
                foreach (HMI h in Project.HMIs)
                {
                    if (h.Name.ToLower() == devNameAttempt.ToLower())
                    {
                        found = false;
                        break;
                    }
                }
            }
            HMI hmi = new HMI();
            hmi.Name = devNameAttempt;
            // UseTele and the THIRD_PART export type are set before the node is built, so the node
            // sees a fully configured HMI.
            hmi.UseTele = true;
            hmi.ExportType = HMI.ExportTypes.THIRD_PART;
            HMITreeNode hmiNode = new HMITreeNode(hmi);
            if (this.trwExplorer.SelectedNode is HMIsNode)
                this.trwExplorer.SelectedNode.Nodes.Add(hmiNode);
            else
                this.trwExplorer.SelectedNode.Parent.Nodes.Add(hmiNode);

            // Selecting the new node moves the explorer focus to it. The preset handlers have
            // already chosen their branch from the earlier selection, so this does not affect the
            // call that made it.
            this.trwExplorer.SelectedNode = hmiNode;
            this.Project.HMIs.Add(hmi);
            return hmi;
        }
        /// <summary>
        /// Adds a bare third-party HMI with no points.
        /// </summary>
        void m_mnuHMIAddExternal_Click(object sender, EventArgs e)
        {
            HMI hmi = CreateThirdPartHMI();
        }

        /// <summary>
        /// Imports an HMI from a binary file, optionally retargets its device codes through the
        /// wizard, makes its name unique and adds it to the project. An exception in any step is
        /// shown in an error box and the later steps are skipped.
        /// </summary>
        void m_mnuHMIAddFromFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog fileDialog = new OpenFileDialog();
            fileDialog.Title = App.Resources.GetString("STRING_IMPORTDBLIBRARY");
            fileDialog.Filter = App.Resources.GetString("STRING_DBFILTER");
            // The dialog starts in the Devices folder under the application's startup path, the
            // same folder the export dialog opens in.
            fileDialog.InitialDirectory = System.Windows.Forms.Application.StartupPath + "\\Devices";
            if (fileDialog.ShowDialog(this) == DialogResult.OK)
            {
                FileStream stream = null;
                try
                {
                    // OpenOrCreate combined with read-only access throws if the file is missing,
                    // because the file cannot be created. The catch below then reports that
                    // failure, along with any failure to deserialize.
                    stream = new FileStream(fileDialog.FileName, FileMode.OpenOrCreate, FileAccess.Read);
                    BinarySerializer bs = new BinarySerializer();
                    // The as-cast gives null when the file holds some other object. The hmi.Root
                    // access further down then throws, and the catch reports the message.
                    HMI hmi = bs.Deserialize(stream) as HMI;
                    // The node is built and placed before the name is made unique. Its Text is set
                    // again once the final name is known.
                    HMITreeNode node = new HMITreeNode(hmi);
                    if (this.trwExplorer.SelectedNode is HMIsNode)
                        this.trwExplorer.SelectedNode.Nodes.Add(node);
                    else
                        this.trwExplorer.SelectedNode.Parent.Nodes.Add(node);
                    HMI.CompleteIcon(hmi, node);

                    // codes is passed by ref to CheckIfOneCode and is not read again in this
                    // method. Only the method's result decides whether the wizard is shown.
                    List<int> codes = new List<int>();
                    if (hmi.Root.CheckIfOneCode(ref codes))
                    {
                        // The wizard supplies a code range from CodeL to CodeH. Cancelling it
                        // keeps the imported codes as they were in the file.
                        UI.UIExternalHMIWizard camod = new UI.UIExternalHMIWizard(true);
                        if (camod.ShowDialog() == DialogResult.OK)
                        {
                            // An HMI exported with OPC_DATABASETELE becomes THIRD_PART once the
                            // wizard is confirmed. Other export types stay as they were.
                            if (hmi.ExportType == HMI.ExportTypes.OPC_DATABASETELE)
                                hmi.ExportType = HMI.ExportTypes.THIRD_PART;
                            // A single code rewrites the imported tree in place, turning code 1
                            // into CodeL. Code 1 is the form the export handler writes into files.
                            if (camod.CodeH == camod.CodeL)
                            {
                                hmi.Root.ChangeNodeCode(1, camod.CodeL);
                            }
                            else
                            {
                                // For a range, each code gets its own clone of the imported root,
                                // recoded and named with two hex digits, all under a fresh group
                                // that replaces Root. CodeL 10 to CodeH 12 gives Dev_0AH, Dev_0BH
                                // and Dev_0CH. If CodeL is above CodeH, no clones are added and
                                // Root becomes an empty group.
                                HMINodeGroup group = new HMINodeGroup();
                                for (int i = camod.CodeL; i <= camod.CodeH; i++)
                                {
                                    // Every clone starts from the imported tree, because hmi.Root
                                    // is only replaced after the loop ends.
                                    HMINodeGroup deviceg = hmi.Root.Clone() as HMINodeGroup;
                                    deviceg.ChangeNodeCode(1, i);
                                    group.Nodes.Add(deviceg);
                                    deviceg.Name = String.Format("Dev_{0:X2}H", i);
                                }
                                hmi.Root = group;
                            }
                        }
                    }
                    // The plain imported name is tried first, and only a clash brings _1, _2 and
                    // so on. The final name goes to both the HMI and its node.
                    string devName = hmi.Name;
                    int ih = 1;
                    string devNameAttempt = devName;
                    bool found = false;
                    while (!found)
                    {
                        found = true;
                        foreach (HMI h in Project.HMIs)
                        {
                            if (h.Name.ToLower() == devNameAttempt.ToLower())
                            {
                                found = false;
                                devNameAttempt = devName + "_" + ih;
                                ih++;
                                break;
                            }
                        }
                    }
                    hmi.Name = node.Text = devNameAttempt;
                    // The imported node is selected, and the HMI joins Project.HMIs last, so it is
                    // registered only after every earlier step has succeeded.
                    this.trwExplorer.SelectedNode = node;
                    this.Project.HMIs.Add(hmi);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, ex.Message, App.Resources.GetString("STRING_IMPORTDBLIBRARY"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    // The stream is closed whether the import succeeded or not. It stays null when
                    // the FileStream constructor itself threw.
                    if (stream != null)
                        stream.Close();
                }
            }
        }

        /// <summary>
        /// Exports the HMI behind the selected HMI node to a binary file. Any other selection does
        /// nothing.
        /// </summary>
        void m_mnuHMISaveToFile_Click(object sender, EventArgs e)
        {
            if (this.trwExplorer.SelectedNode!=null && this.trwExplorer.SelectedNode is HMITreeNode)
            {
                SaveFileDialog fileDialog = new SaveFileDialog();
                fileDialog.Title = App.Resources.GetString("STRING_EXPORTDBLIBRARY");
                fileDialog.InitialDirectory = System.Windows.Forms.Application.StartupPath + "\\Devices";
                fileDialog.Filter = App.Resources.GetString("STRING_DBFILTER");
                // FileName is cleared so the dialog opens without a suggested name.
                fileDialog.FileName = "";
                if (fileDialog.ShowDialog(this) == DialogResult.OK)
                {
                    // The node's Tag holds the HMI the project uses, so the export works on that
                    // same object and must hand its tree back afterwards.
                    HMI hmi = (this.trwExplorer.SelectedNode as HMITreeNode).Tag as HMI;
                    // root keeps the live tree so the finally block can put it back after writing.
                    HMINodeGroup root = hmi.Root;
                    FileStream stream = null;
                    // The file takes a copy of the points changed back to code 1, through
                    // ChangeNodeCodeIfOne. The import path then finds code 1 when it calls
                    // ChangeNodeCode(1, code). The HMI in the project keeps its codes.
                    hmi.Root = root.Clone() as HMINodeGroup;
                    hmi.Root.ChangeNodeCodeIfOne(1);
                    try
                    {
                        // FileMode.Create truncates an existing file of the same name before
                        // writing.
                        stream = new FileStream(fileDialog.FileName, FileMode.Create, FileAccess.Write);
                        BinarySerializer bs = new BinarySerializer();
                        bs.Serialize(stream, hmi);
                    }
                    catch
                    {
                    }
                    finally
                    {
                        // Root is restored in finally, so the project HMI gets its own codes back
                        // even when opening or writing the file fails. Such a failure shows no
                        // message.
                        if (stream != null)
                            stream.Close();
                        hmi.Root = root;
                    }
                }
            }
        }

        /// <summary>
        /// Appends one Modbus RTU group per wizard code, each holding seven analog readings and
        /// five status bits. With CodeL 1 and CodeH 3, the root gains Inverter_1, Inverter_2 and
        /// Inverter_3, and each group's points carry that group's number as Code. Nothing is added
        /// when the wizard is cancelled.
        /// </summary>
        void m_mnuHMIAddExternalMitsubishiInverter_Click(object sender, EventArgs e)
        {
            UI.UIExternalHMIWizard camod = new UI.UIExternalHMIWizard(true);
            if (camod.ShowDialog() == DialogResult.OK)
            {
                HMI hmi=null;
                // With the HMIs folder selected, a new third-party HMI is created. With an HMI
                // node selected, the groups are appended to that HMI's existing Root, next to
                // whatever it already holds.
                if (this.trwExplorer.SelectedNode is HMIsNode)
                {
                    hmi=CreateThirdPartHMI();
                }
                else if (this.trwExplorer.SelectedNode is HMITreeNode)
                {
                    hmi = (this.trwExplorer.SelectedNode as HMITreeNode).Tag as HMI;
                }
                // The root's protocol is set to DRIVER_MODBUSRTU even when appending to an HMI
                // that had another protocol.
                hmi.Root.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;
                for (int i = camod.CodeL; i <= camod.CodeH; i++)
                {
                    HMINodeGroup devTemp = new HMINodeGroup();
                    devTemp.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;
                    // Group names use the decimal code, unlike the hex Dev_ names of file import:
                    // code 10 gives Inverter_10.
                    devTemp.Name = "Inverter_" + string.Format("{0}", i);
                    hmi.Root.AddNode(devTemp);
                    {
                        // Each analog point gets the loop's code, so each repeated point set
                        // targets its own device number.
                        HMIAnalogNode item = new HMIAnalogNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Formula = "Me/100";
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.Code = i;
                        item.SamplingTime = 1000;
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.Name = "Fout";
                        item.Digits = 2;
                        item.Remark = "Frequenza di Uscita";
                        item.EU = "Hz";
                        item.Address = 300200;
                        item.Len = 2;
                        // Formula was just set to a non-empty string, so this check sets
                        // CanonicalType to REAL. The same holds for every analog point in this
                        // handler.
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Formula = "Me/100";
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.SamplingTime = 2000;
                        item.Code =  i;
                        item.Digits =  2;
                        item.Name = "Iout";
                        item.Remark = "Corrente di Uscita";
                        item.EU = "A";
                        item.Address = 300201;
                        item.Len = 2;
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Formula = "Me/10";
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.Code =  i ;
                        item.SamplingTime = 2000;
                        item.Digits = 1;
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.Name = "Vout";
                        item.Remark = "Tensione di Uscita";
                        item.EU = "V";
                        item.Address = 300202;
                        item.Len = 2;
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Formula = "Me/100";
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.Code =  i;
                        item.Digits = 2;
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.Name = "Pout";
                        item.SamplingTime = 2000;
                        item.Remark = "Potenza di Uscita";
                        item.EU = "kW";
                        item.Address = 300213;
                        item.Len = 2;
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                       item.AccessRights = HMI.AccessRights.READABLE;
                        item.Formula = "Me/1";
                        item.Digits = 0;
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.Code =i;
                        item.Name = "E";
                        item.SamplingTime = 5000;
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.Remark = "Energia";
                        item.EU = "kWh";
                        item.Address =  300224; 
                        item.Len =  2; 
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Formula = "Me/10";
                        item.Digits = 1;
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.SamplingTime = 5000;
                        item.Code =  i ;
                        item.Name = "Xp";
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.Remark = "Setpoint PID";
                        item.EU = "%";
                        item.Address = 300251;
                        item.Len = 2;
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                        // Unlike the other points in this group, this one is given an AccessLevel
                        // and no AccessRights value.
                        item.AccessLevel = 1;
                        item.Formula = "Me/10";
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.SamplingTime = 1000;
                        item.Code =  i;
                        item.Digits = 1;
                        item.MinValue = 0;
                        item.MaxValue = 65535;
                        item.Name = "X";
                        item.Remark = "Ingresso PID";
                        item.EU = "%";
                        item.Address = 300252;
                        item.Len = 2;
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    {
                        // The five digital points read the same Address with Len 2 and differ only
                        // in Bit: 0, 1, 2, 4 and 7.
                        HMIDigitalNode item = new HMIDigitalNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Code =  i;
                        item.SamplingTime = 3000;
                        item.Name = "Run";
                        item.Remark = "Run";
                        item.Address = 300008 ;
                        item.Len = 2;
                        item.Bit = 0;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIDigitalNode item = new HMIDigitalNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Code =  i;
                        item.SamplingTime = 3000;
                        item.Name = "Fwd";
                        item.Remark = "Rotazione Dritta";
                        item.Address = 300008 ;
                        item.Len = 2;
                        item.Bit = 1;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIDigitalNode item = new HMIDigitalNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Code = i;
                        item.SamplingTime = 3000;
                        item.Name = "Rev";
                        item.Remark = "Rotazione Rovescia";
                        item.Address = 300008;
                        item.Len = 2;
                        item.Bit = 2;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIDigitalNode item = new HMIDigitalNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        item.Code =  i;
                        item.SamplingTime = 5000;
                        item.Name = "Overload";
                        item.Remark = "Sovraccarico";
                        item.Address = 300008 ;
                        item.Len = 2;
                        item.Bit = 4;
                        devTemp.AddNode(item);
                    }
                    {
                        HMIDigitalNode item = new HMIDigitalNode();
                       item.AccessRights = HMI.AccessRights.READABLE;
                        item.Code =  i;
                        item.SamplingTime = 5000;
                        item.Name = "Fault";
                        item.Remark = "Allarme";
                        item.Address =  300008 ;
                        item.Len = 2;
                        item.Bit = 7;
                        devTemp.AddNode(item);
                    }
                    // Once all twelve points are added, each one in the group receives
                    // DRIVER_MODBUSRTU, matching the group and the root. A point added after this
                    // loop would not be covered.
                    foreach (HMINode n in devTemp.Nodes)
                    {
                        n.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;

                    }

                }
            }
        }
        /// <summary>
        /// Appends one Modbus RTU group Sensor_&lt;code&gt; per wizard code, each with a CO2
        /// reading. The menu item compared below also adds three more readings, giving four points
        /// per group. Nothing is added when the wizard is cancelled.
        /// </summary>
        void m_mnuHMIAddExternal_DeltaOhm_Click(object sender, EventArgs e)
        {
            UI.UIExternalHMIWizard camod = new UI.UIExternalHMIWizard(true);
            if (camod.ShowDialog() == DialogResult.OK)
            {
                HMI hmi = null;
                // Same selection rule as the inverter handler: a new HMI for the HMIs folder, or
                // the existing HMI for a selected HMI node.
                if (this.trwExplorer.SelectedNode is HMIsNode)
                {
                    hmi = CreateThirdPartHMI();
                }
                else if (this.trwExplorer.SelectedNode is HMITreeNode)
                {
                    hmi = (this.trwExplorer.SelectedNode as HMITreeNode).Tag as HMI;
                }
                hmi.Root.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;
                for (int i = camod.CodeL; i <= camod.CodeH; i++)
                {
                    HMINodeGroup devTemp = new HMINodeGroup();
                    devTemp.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;
                    devTemp.Name = "Sensor_" + string.Format("{0}", i);
                    hmi.Root.AddNode(devTemp);
                    {
                        HMIAnalogNode item = new HMIAnalogNode();
                        item.AccessRights = HMI.AccessRights.READABLE;
                        // Formula "Me" is non-empty, so the check below still sets CanonicalType
                        // to REAL for the CO2 point.
                        item.Formula = "Me";
                        item.MinValue = 0;
                        item.MaxValue = 5000;
                        item.Code = i;
                        item.SamplingTime = 1000;
                        item.Type = Pin.Types.POSITIVE_INTEGER;
                        item.Name = "CO2";
                        item.Digits = 1;
                        item.Remark = "Anidride Carbonica CO2";
                        item.EU = "ppm";
                        item.Address = 300005;
                        item.Len = 2;
                        if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                        devTemp.AddNode(item);
                    }
                    // The extra points depend on which menu item raised the click. sender is
                    // compared by reference with one item field, and any other sender gets only
                    // CO2.
                    if (sender == this.m_mnuHMIAddExternal_DeltaOhm_HD46)
                    {
                        {
                            HMIAnalogNode item = new HMIAnalogNode();
                            item.AccessRights = HMI.AccessRights.READABLE;
                            item.Formula = "Me/10";
                            item.MinValue = 0;
                            item.MaxValue = 10000;
                            item.Code = i;
                            item.SamplingTime = 1000;
                            // T is typed INTEGER, while the other points in this group are
                            // POSITIVE_INTEGER.
                            item.Type = Pin.Types.INTEGER;
                            item.Name = "T";
                            item.Digits = 1;
                            item.Remark = "Temperatura";
                            item.EU = "°C";
                            item.Address = 300001;
                            item.Len = 2;
                            if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                            devTemp.AddNode(item);
                        }
                        {
                            HMIAnalogNode item = new HMIAnalogNode();
                            item.AccessRights = HMI.AccessRights.READABLE;
                            item.Formula = "Me/10";
                            item.MinValue = 0;
                            item.MaxValue = 1000;
                            item.Code = i;
                            item.SamplingTime = 1000;
                            item.Type = Pin.Types.POSITIVE_INTEGER;
                            item.Name = "UR";
                            item.Digits = 1;
                            item.Remark = "Umidità Relativa";
                            item.EU = "%";
                            item.Address = 300003;
                            item.Len = 2;
                            if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                            devTemp.AddNode(item);
                        }
                        {
                            HMIAnalogNode item = new HMIAnalogNode();
                            item.AccessRights = HMI.AccessRights.READABLE;
                            item.Formula = "Me/10";
                            item.MinValue = 0;
                            item.MaxValue = 1000;
                            item.Code = i;
                            item.SamplingTime = 1000;
                            item.Type = Pin.Types.POSITIVE_INTEGER;
                            item.Name = "Trug";
                            item.Digits = 1;
                            item.Remark = "Punto di Riguada";
                            item.EU = "°C";
                            item.Address = 300004;
                            item.Len = 2;
                            if (item.Formula != "") item.CanonicalType = Pin.Types.REAL;
                            devTemp.AddNode(item);
                        }
                    }
                    // The points are created without a protocol, so this loop gives every point in
                    // devTemp, the CO2 point included, the group's and the root's DRIVER_MODBUSRTU.
                    foreach (HMINode n in devTemp.Nodes)
                    {
                        n.Protocol = HMINode.Protocols.DRIVER_MODBUSRTU;
                    }

                }
            }
        }
        /// <summary>
        /// Builds a fixed 24-zone Modbus TCP layout under one RT group without a wizard. Every
        /// point uses Code 1. Addresses come from four counters that keep running across zones, so
        /// zone n's registers follow on from zone n-1's.
        /// </summary>
        void m_mnuHMIAddExternal_TM_Click(object sender, EventArgs e)
        {
            HMI hmi = null;
            // Same selection rule as the preset handlers above. Calling this twice on the same HMI
            // adds a second RT group beside the first.
            if (this.trwExplorer.SelectedNode is HMIsNode)
            {
                hmi = CreateThirdPartHMI();
            }
            else if (this.trwExplorer.SelectedNode is HMITreeNode)
            {
                hmi = (this.trwExplorer.SelectedNode as HMITreeNode).Tag as HMI;
            }
            // Only the root, RT and the S groups are given DRIVER_MODBUSTCP here; no loop sets a
            // protocol on the points.
            hmi.Root.Protocol = HMINode.Protocols.DRIVER_MODBUSTCP;
            HMINodeGroup deviceTM = new HMINodeGroup();
            deviceTM.Name = "RT";
            deviceTM.Protocol = HMINode.Protocols.DRIVER_MODBUSTCP;
            hmi.Root.AddNode(deviceTM);
            // Add19 advances by two per zone (T and UR): zone 1 uses 300001 and 300002, and zone 2
            // uses 300003 and 300004.
            int Add19 = 300001;
            // Add21 advances by seven per zone (Tavg, Tmin, Tmax, URavg, URmin, URmax and
            // Integrity). Zone 1 takes 401501 to 401507, and zone 2 starts at 401508.
            int Add21 = 401501;
            // Add32 advances by four per zone for the threshold points: zone 1 takes 400001 to
            // 400004, and zone 3 starts at 400009.
            int Add32 = 400001;
            // Add40 moves by one per zone, at the end of the loop. The four alarm points use it
            // plus 0, 100, 200 and 300, so zone 1 reads 1, 101, 201 and 301, and zone 24 reads 24,
            // 124, 224 and 324.
            int Add40 = 1;
            for (int i = 1; i <= 24; i++)
            {
                HMINodeGroup devTemp = new HMINodeGroup();
                devTemp.Protocol = HMINode.Protocols.DRIVER_MODBUSTCP;
                devTemp.Name = "S" + i;
                deviceTM.AddNode(devTemp);
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 5000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"T";
                    item.Remark = @"Temperatura Ambiente " + i;
                    item.EU = @"°C";
                    // The post-increment hands the current address to the point and then moves the
                    // counter. Reordering these blocks would therefore change which register each
                    // point reads.
                    item.Address = Add19++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 10000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"UR";
                    item.Remark = @"Umidita Ambiente " + i;
                    item.EU = @"%";
                    item.Address = Add19++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 5000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"Tavg";
                    item.Remark = @"Temperatura Media Ambiente " + i;
                    item.EU = @"°C";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }

                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 5000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"Tmin";
                    item.Remark = @"Temperatura Minima Ambiente " + i;
                    item.EU = @"°C";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }

                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 5000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"Tmax";
                    item.Remark = @"Temperatura Massima Ambiente " + i;
                    item.EU = @"°C";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 10000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"URavg";
                    item.Remark = @"Umidita Media Ambiente " + i;
                    item.EU = @"%";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 10000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"URmin";
                    item.Remark = @"Umidita Minima Ambiente " + i;
                    item.EU = @"%";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Formula = @"Me/100";
                    item.MinValue = 0;
                    item.MaxValue = 10000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"URmax";
                    item.Remark = @"Umidita Massima Ambiente " + i;
                    item.EU = @"%";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    // Integrity has an empty Formula and is given POSITIVE_INTEGER as
                    // CanonicalType directly, unlike the REAL of the other analog points.
                    item.Formula = @"";
                    item.MinValue = 0;
                    item.MaxValue = 65535;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.POSITIVE_INTEGER;
                    item.Name = @"Integrity";
                    item.Remark = @"Integrita dato Ambiente " + i;
                    item.EU = @"";
                    item.Address = Add21++;
                    item.CanonicalType = Pin.Types.POSITIVE_INTEGER;
                    devTemp.AddNode(item);
                }


                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    // The four threshold points are SPORADIC and pair Formula Me/100 with
                    // InvFormula Me*100, each undoing the other.
                    item.AccessRights = HMI.AccessRights.SPORADIC; ;
                    item.Formula = @"Me/100";
                    item.InvFormula = @"Me*100";
                    item.MinValue = 0;
                    item.MaxValue = 5000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"XpTmin";
                    item.Remark = @"Soglia di minima Temperatura Ambiente " + i;
                    item.EU = @"°C";
                    // Thresholds draw from Add32, separate from the Add19 and Add21 readings, so
                    // their numbering does not shift when reading points are added.
                    item.Address = Add32++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.SPORADIC; ;
                    item.Formula = @"Me/100";
                    item.InvFormula = @"Me*100";
                    item.MinValue = 0;
                    item.MaxValue = 5000;
                    item.Digits = 1;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"XpTmax";
                    item.Remark = @"Soglia di massima Temperatura Ambiente " + i;
                    item.EU = @"°C";
                    item.Address = Add32++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.SPORADIC; ;
                    item.Formula = @"Me/100";
                    item.InvFormula = @"Me*100";
                    item.MinValue = 0;
                    item.MaxValue = 10000;
                    item.Digits = 0;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"XpURmin";
                    item.Remark = @"Soglia di minima umidita Ambiente " + i;
                    item.EU = @"%";
                    item.Address = Add32++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    HMIAnalogNode item = new HMIAnalogNode();
                    item.AccessRights = HMI.AccessRights.SPORADIC; ;
                    item.Formula = @"Me/100";
                    item.InvFormula = @"Me*100";
                    item.MinValue = 0;
                    item.MaxValue = 10000;
                    item.Digits = 0;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Len = 2;
                    item.Type = Pin.Types.INTEGER;
                    item.Name = @"XpURmax";
                    item.Remark = @"Soglia di massima umidita Ambiente " + i;
                    item.EU = @"%";
                    item.Address = Add32++;
                    item.CanonicalType = Pin.Types.REAL;
                    devTemp.AddNode(item);
                }
                {
                    // Alarm points read one unit (Len 1) at bit 0 and use Add40 without advancing
                    // it, so all four offsets come from the same zone value.
                    HMIDigitalNode item = new HMIDigitalNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Name = @"HT";
                    item.Remark = @"Allarme alta temperatura Ambiente " + i;
                    item.Address = Add40;
                    item.Len = 1;
                    item.Bit = 0;
                    devTemp.AddNode(item);
                }
                {
                    HMIDigitalNode item = new HMIDigitalNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Name = @"LT";
                    item.Remark = @"Allarme bassa temperatura Ambiente " + i;
                    item.Address = Add40 + 100;
                    item.Len = 1;
                    item.Bit = 0;
                    devTemp.AddNode(item);
                }
                {
                    HMIDigitalNode item = new HMIDigitalNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Name = @"HUR";
                    item.Remark = @"Allarme alta umidita Ambiente " + i;
                    item.Address = Add40 + 200;
                    item.Len = 1;
                    item.Bit = 0;
                    devTemp.AddNode(item);
                }
                {
                    HMIDigitalNode item = new HMIDigitalNode();
                    item.AccessRights = HMI.AccessRights.READABLE;
                    item.Code = 1;
                    item.SamplingTime = 5000;
                    item.Name = @"LUR";
                    item.Remark = @"Allarme bassa umidita Ambiente " + i;
                    item.Address = Add40 + 300;
                    item.Len = 1;
                    item.Bit = 0;
                    devTemp.AddNode(item);
                }
                // Advancing only here, after all four alarm blocks, keeps HT, LT, HUR and LUR of
                // one zone on the same base.
                Add40++;
            }
        }
    }
}
