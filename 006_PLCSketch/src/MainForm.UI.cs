/*
 * Explorer-tree menu handlers that build and maintain the project's HMI and panel entries. The
 * external-device handler fills an HMI with one Modbus RTU node group per device code in a range
 * chosen in a wizard, and the menu item that raised the event decides the group layout. The add
 * handler creates a uniquely named HMI, either tied to operator panels and generated from the
 * project's functions or set up through a wizard. The delete and properties handlers keep each
 * project list and its tree node in step, because each node's Tag holds the same object that is
 * stored in the project list.
 */
using System;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Text;
using System.Windows.Forms;
using RalroVio;
using RalroVio.Controls;
using PLCSketch.UI;
using SelriVo.IO;
using CalvoRix;
using CalvoRix.Lib;

namespace PLCSketch
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region HMI Export

        /// <summary>
        /// Shows the external-device wizard and, on OK, writes groups into an HMI chosen from the
        /// tree selection. The HMI list node gets a fresh HMI from CreateThirdPartHMI, while an HMI
        /// node supplies the HMI in its Tag, so running the handler again on that node appends more
        /// groups. The sender picks the layout: the Gateway485 item, the TIDM item, or any other
        /// item as a plain sensor, with extra nodes for TH and THL.
        /// </summary>
        private void m_mnuHMIAddExternal_4Noks_Click(object sender, System.EventArgs e)
        {
            UIExternalHMIWizard dlg = new UIExternalHMIWizard(true);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                PLCSketch.HMI hmi = null;
                if (trwExplorer.SelectedNode is HMIsNode)
                    hmi = CreateThirdPartHMI();
                else if (trwExplorer.SelectedNode is HMITreeNode)
                    hmi = ((HMITreeNode)trwExplorer.SelectedNode).Tag as PLCSketch.HMI;
                // The root protocol is set whether or not the range yields any group, so with
                // CodeL greater than CodeH the only change to the HMI is its protocol.
                hmi.Root.Protocol = PLCSketch.HMINode.Protocols.DRIVER_MODBUSRTU;

                // Both bounds are inclusive: CodeL 3 and CodeH 5 give three groups, and every node
                // in a group gets that group's Code of 3, 4 or 5. This is how the nodes of one
                // group share one device code.
                for (int i = dlg.CodeL; i <= dlg.CodeH; i++)
                {
                    // A new group is made for each code, with the same protocol as the root; the
                    // layout branch that runs fills in its name.
                    HMINodeGroup group = new HMINodeGroup();
                    group.Protocol = PLCSketch.HMINode.Protocols.DRIVER_MODBUSRTU;
                    if (sender == m_mnuHMIAddExternal_4Noks_Gateway485)
                    {
                        // Gateway groups are named from the code, e.g. Gateway_7, and are attached
                        // to the root before they are filled; the other two layouts follow the
                        // same pattern.
                        group.Name = "Gateway_" + string.Format("{0}", i);
                        hmi.Root.AddNode(group);

                        // Every node in this handler follows one recipe: access rights, an
                        // optional formula, a value range, the loop's code, a sampling time
                        // written as a multiple of 1000, the raw Type, a name, digits, a remark, a
                        // unit, a register Address and Len.
                        HMIAnalogNode node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        // The formula is stored as text. Read as an expression in Me, Me-100 turns
                        // a raw 60 into -40.
                        node.Formula = "Me-100";
                        node.MinValue = 0;
                        node.MaxValue = 100;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "Signal";
                        node.Digits = 0;
                        node.Remark = "Potenza Segnale Radio";
                        node.EU = "dB";
                        node.Address = 300003;
                        // Len is 2 on every node this handler creates, whatever its Type.
                        node.Len = 2;
                        // This test is true for every node with a non-empty formula, including the
                        // identity formula Me, so those nodes get CanonicalType INT. Nodes with an
                        // empty formula skip this step and keep whatever CanonicalType they had.
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        // The same variable is reused, but each block starts from a new
                        // HMIAnalogNode, so no field carries over from the node before it.
                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "Calls";
                        node.Digits = 0;
                        node.Remark = "Numero Chiamate";
                        node.EU = "";
                        node.Address = 300007;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        // From here on the gateway's own nodes have an empty formula and skip the
                        // CanonicalType step.
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "RouConDevices";
                        node.Digits = 0;
                        node.Remark = "Numero dispositivi connessi da Router";
                        node.EU = "";
                        node.Address = 300013;
                        node.Len = 2;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "DirConDevices";
                        node.Digits = 0;
                        node.Remark = "Numero Sensori connessi direttamente";
                        node.EU = "";
                        node.Address = 300014;
                        node.Len = 2;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "Routers";
                        node.Digits = 0;
                        node.Remark = "Numero di Router Totali";
                        node.EU = "";
                        node.Address = 300022;
                        node.Len = 2;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "SenExist16_31";
                        node.Digits = 0;
                        node.Remark = "Presenza Sensori 16 a 31";
                        node.EU = "";
                        node.Address = 300026;
                        node.Len = 2;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "SenExist32_47";
                        node.Digits = 0;
                        node.Remark = "Presenza Sensori 32 a 47";
                        node.EU = "";
                        node.Address = 300027;
                        node.Len = 2;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "SenValid16_31";
                        node.Digits = 0;
                        node.Remark = "Validità Sensori 16 a 31";
                        node.EU = "";
                        node.Address = 300033;
                        node.Len = 2;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "SenValid32_47";
                        node.Digits = 0;
                        node.Remark = "Validità Sensori 32 a 47";
                        node.EU = "";
                        node.Address = 300034;
                        node.Len = 2;
                        group.AddNode(node);

                        // Eight router subgroups, Router_1 to Router_8, each read from a
                        // 12-address block that starts at 301001 + j * 12. For j = 2 the block
                        // starts at 301025: RouterState 301025, IDRouter 301030, GatewayHops
                        // 301031, Signal 301032, Neighbours 301033, NeighboursGood 301034,
                        // RouterChilds 301035. The next block starts at 301037, and offsets 1 to 4
                        // and 11 are not read.
                        for (int j = 0; j < 8; j++)
                        {
                            HMINodeGroup subgroup = new HMINodeGroup("Router_" + (j + 1).ToString());
                            // The subgroup is attached to the gateway group first and then filled,
                            // so each router's seven nodes sit one level below the gateway's own
                            // nodes.
                            group.AddNode(subgroup);

                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "";
                            node.MinValue = 0;
                            node.MaxValue = 65535;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.UINT;
                            node.Name = "RouterState";
                            node.Digits = 0;
                            node.Remark = "Stato del Router";
                            node.EU = "";
                            // RouterState is at the start of the block: 301001 for Router_1 and
                            // 301085 for Router_8.
                            node.Address = 301001 + j * 12;
                            node.Len = 2;
                            subgroup.AddNode(node);

                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "";
                            node.MinValue = 0;
                            node.MaxValue = 65535;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.UINT;
                            node.Name = "IDRouter";
                            node.Digits = 0;
                            node.Remark = "ID Router";
                            node.EU = "";
                            node.Address = 301001 + j * 12 + 5;
                            node.Len = 2;
                            subgroup.AddNode(node);

                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "";
                            node.MinValue = 0;
                            node.MaxValue = 65535;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.UINT;
                            node.Name = "GatewayHops";
                            node.Digits = 0;
                            node.Remark = "Distanza dal Gateway";
                            node.EU = "";
                            node.Address = 301001 + j * 12 + 6;
                            node.Len = 2;
                            subgroup.AddNode(node);

                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "";
                            node.MinValue = 0;
                            node.MaxValue = 65535;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.UINT;
                            node.Name = "Neighbours";
                            node.Digits = 0;
                            node.Remark = "Vicini";
                            node.EU = "";
                            node.Address = 301001 + j * 12 + 8;
                            node.Len = 2;
                            subgroup.AddNode(node);

                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "";
                            node.MinValue = 0;
                            node.MaxValue = 65535;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.UINT;
                            node.Name = "NeighboursGood";
                            node.Digits = 0;
                            node.Remark = "Vicini Buoni";
                            node.EU = "";
                            node.Address = 301001 + j * 12 + 9;
                            node.Len = 2;
                            subgroup.AddNode(node);

                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "";
                            node.MinValue = 0;
                            node.MaxValue = 65535;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.UINT;
                            node.Name = "RouterChilds";
                            node.Digits = 0;
                            node.Remark = "Figli del Router";
                            node.EU = "";
                            node.Address = 301001 + j * 12 + 10;
                            node.Len = 2;
                            subgroup.AddNode(node);

                            // This uses the same Signal recipe as the gateway's own Signal node
                            // but reads offset 7 of the router block, e.g. 301008 for Router_1.
                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "Me-100";
                            node.MinValue = 0;
                            node.MaxValue = 100;
                            node.Code = i;
                            node.SamplingTime = 5 * 1000;
                            node.Type = Pin.Types.WORD;
                            node.Name = "Signal";
                            node.Digits = 0;
                            node.Remark = "Potenza Segnale Radio";
                            node.EU = "dB";
                            node.Address = 301001 + j * 12 + 7;
                            node.Len = 2;
                            if (node.Formula != "")
                                node.CanonicalType = Pin.Types.INT;
                            subgroup.AddNode(node);
                        }
                    }
                    else if (sender == m_mnuHMIAddExternal_4Noks_TIDM)
                    {
                        // TIDM layout: groups are named Sensors_<code> and hold two temperatures,
                        // T1 at 300007 and T2 at 300008, with the gateway values at 300010 and
                        // 300012. Every node except SampleTime is sampled at 1 * 1000 instead of
                        // the gateway's 5 * 1000.
                        group.Name = "Sensors_" + string.Format("{0}", i);
                        hmi.Root.AddNode(group);

                        HMIAnalogNode node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me-100";
                        node.MinValue = 0;
                        node.MaxValue = 100;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "Signal";
                        node.Digits = 0;
                        node.Remark = "Potenza Segnale Radio";
                        node.EU = "dB";
                        node.Address = 300004;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me-100";
                        node.MinValue = 0;
                        node.MaxValue = 100;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "SignalG";
                        node.Digits = 0;
                        node.Remark = "Potenza Segnale Radio Gateway";
                        node.EU = "dB";
                        node.Address = 300012;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        // With Me/1000 and Digits 3, a raw 3600 reads as 3.600 V.
                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me/1000";
                        node.MinValue = 0;
                        node.MaxValue = 10000;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "Battery";
                        node.Digits = 3;
                        node.Remark = "Tensione Batteria";
                        node.EU = "V";
                        node.Address = 300005;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        // With Me/10 and Digits 1, a raw 235 reads as 23.5 °C.
                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me/10";
                        node.MinValue = 0;
                        node.MaxValue = 10000;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "T1";
                        node.Digits = 1;
                        node.Remark = "Temperatura 1";
                        node.EU = "°C";
                        node.Address = 300007;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me/10";
                        node.MinValue = 0;
                        node.MaxValue = 10000;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "T2";
                        node.Digits = 1;
                        node.Remark = "Temperatura 2";
                        node.EU = "°C";
                        node.Address = 300008;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        // Me leaves the value unchanged but is not empty, so this node still gets
                        // CanonicalType INT, unlike the nodes whose formula is empty.
                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "DeviceCalls";
                        node.Digits = 0;
                        node.Remark = "Numero Messaggi trasmessi dal dispositivo";
                        node.EU = "";
                        node.Address = 300003;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "GatewayCalls";
                        node.Digits = 0;
                        node.Remark = "Numero Chiamate del Gateway";
                        node.EU = "";
                        node.Address = 300010;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        // This is the only writable node in the layout. READABLE and WRITABLE are
                        // combined as flags, the range is 1 to 60000, the address is the only one
                        // in the 400000 range, and it is sampled at 5 * 1000 instead of 1 * 1000.
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE | PLCSketch.HMI.AccessRights.WRITABLE;
                        node.Formula = "";
                        node.MinValue = 1;
                        node.MaxValue = 60000;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "SampleTime";
                        node.Digits = 0;
                        node.Remark = "Tempo di Campionamento";
                        node.EU = "s";
                        node.Address = 400002;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);
                    }
                    else
                    {
                        // Any other sender builds a plain sensor named Sensor_<code>. It matches
                        // the TIDM layout except for a single temperature T at 300007, SignalG at
                        // 300013 instead of 300012, and GatewayCalls at 300011 instead of 300010.
                        group.Name = "Sensor_" + string.Format("{0}", i);
                        hmi.Root.AddNode(group);

                        HMIAnalogNode node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me-100";
                        node.MinValue = 0;
                        node.MaxValue = 100;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "Signal";
                        node.Digits = 0;
                        node.Remark = "Potenza Segnale Radio";
                        node.EU = "dB";
                        node.Address = 300004;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me-100";
                        node.MinValue = 0;
                        node.MaxValue = 100;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "SignalG";
                        node.Digits = 0;
                        node.Remark = "Potenza Segnale Radio Gateway";
                        node.EU = "dB";
                        node.Address = 300013;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me/1000";
                        node.MinValue = 0;
                        node.MaxValue = 10000;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "Battery";
                        node.Digits = 3;
                        node.Remark = "Tensione Batteria";
                        node.EU = "V";
                        node.Address = 300005;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me/10";
                        node.MinValue = 0;
                        node.MaxValue = 10000;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.WORD;
                        node.Name = "T";
                        node.Digits = 1;
                        node.Remark = "Temperatura";
                        node.EU = "°C";
                        node.Address = 300007;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "DeviceCalls";
                        node.Digits = 0;
                        node.Remark = "Numero Messaggi trasmessi dal dispositivo";
                        node.EU = "";
                        node.Address = 300003;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                        node.Formula = "Me";
                        node.MinValue = 0;
                        node.MaxValue = 65535;
                        node.Code = i;
                        node.SamplingTime = 1 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "GatewayCalls";
                        node.Digits = 0;
                        node.Remark = "Numero Chiamate del Gateway";
                        node.EU = "";
                        node.Address = 300011;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        node = new HMIAnalogNode();
                        // This is the same writable SampleTime node as in the TIDM layout, again
                        // at 400002.
                        node.AccessRights = PLCSketch.HMI.AccessRights.READABLE | PLCSketch.HMI.AccessRights.WRITABLE;
                        node.Formula = "";
                        node.MinValue = 1;
                        node.MaxValue = 60000;
                        node.Code = i;
                        node.SamplingTime = 5 * 1000;
                        node.Type = Pin.Types.UINT;
                        node.Name = "SampleTime";
                        node.Digits = 0;
                        node.Remark = "Tempo di Campionamento";
                        node.EU = "s";
                        node.Address = 400002;
                        node.Len = 2;
                        if (node.Formula != "")
                            node.CanonicalType = Pin.Types.INT;
                        group.AddNode(node);

                        // TH and THL both add humidity UR at 300009 with range 0 to 100. Only THL
                        // then adds luminosity L at 300008, so a THL group ends with UR followed
                        // by L.
                        if (sender == m_mnuHMIAddExternal_4Noks_TH || sender == m_mnuHMIAddExternal_4Noks_THL)
                        {
                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            // UR uses the identity formula Me, so it also gets CanonicalType INT.
                            node.Formula = "Me";
                            node.MinValue = 0;
                            node.MaxValue = 100;
                            node.Code = i;
                            node.SamplingTime = 1 * 1000;
                            node.Type = Pin.Types.WORD;
                            node.Name = "UR";
                            node.Digits = 0;
                            node.Remark = "Umidità";
                            node.EU = "%";
                            node.Address = 300009;
                            node.Len = 2;
                            if (node.Formula != "")
                                node.CanonicalType = Pin.Types.INT;
                            group.AddNode(node);
                        }

                        if (sender == m_mnuHMIAddExternal_4Noks_THL)
                        {
                            node = new HMIAnalogNode();
                            node.AccessRights = PLCSketch.HMI.AccessRights.READABLE;
                            node.Formula = "Me";
                            node.MinValue = 0;
                            // Luminosity is bounded at 32767, unlike the 65535 of the counter
                            // nodes.
                            node.MaxValue = 32767;
                            node.Code = i;
                            node.SamplingTime = 1 * 1000;
                            node.Type = Pin.Types.WORD;
                            node.Name = "L";
                            node.Digits = 0;
                            node.Remark = "Luminosità";
                            node.EU = "Lux";
                            node.Address = 300008;
                            node.Len = 2;
                            if (node.Formula != "")
                                node.CanonicalType = Pin.Types.INT;
                            group.AddNode(node);
                        }
                    }
                    // Runs after the group is complete and sets DRIVER_MODBUSRTU on each entry of
                    // group.Nodes, matching the protocol given to the group and to the HMI root.
                    foreach (PLCSketch.HMINode n in group.Nodes)
                        n.Protocol = PLCSketch.HMINode.Protocols.DRIVER_MODBUSRTU;
                }
            }
        }
        /// <summary>
        /// Adds a new HMI at the selected tree position. The panels list node or a direct child of
        /// it gets a display HMI generated from the project's functions, and any other position
        /// gets a namespace HMI set up through the HMI wizard. Both paths register the HMI in
        /// Project.HMIs, select its new tree node and finish by clicking the HMI properties menu
        /// item.
        /// </summary>
        private void m_mnuHMIAdd_Click(object sender, System.EventArgs e)
        {
            HMITreeNode node;
            PLCSketch.HMI hmi;

            // Finds the first free name among Scada_1, Scada_2 and so on. exist is true when no
            // HMI already uses the candidate, compared case-insensitively. With Scada_1 and
            // scada_2 in the project, the loop tries Scada_1, then Scada_2, and stops at Scada_3;
            // afterwards i is one past the chosen suffix.
            bool exist = false;
            int i = 1;
            string name = "Scada";
            // This value is set once here and again on the first loop pass, so the loop always
            // overwrites it before it is used.
            string newname = name + "_" + i.ToString();
            while (!exist)
            {
                newname = name + "_" + i.ToString();
                i++;
                exist = true;
                foreach (PLCSketch.HMI el1 in Project.HMIs)
                {
                    if (el1.Name.ToLower() == newname.ToLower())
                    {
                        exist = false;
                        break;
                    }
                }
            }

            // The panel branch covers the panels list node and any node whose parent is that list
            // node. Every other selection, including the HMI list node and HMI nodes, takes the
            // wizard branch.
            if (trwExplorer.SelectedNode is PanelsNode ||
                (trwExplorer.SelectedNode.Parent != null && trwExplorer.SelectedNode.Parent is PanelsNode))
            {
                if (trwExplorer.SelectedNode is PanelsNode)
                {
                    // Under the panels list node an HMIExtended is created, and its name and
                    // DisplayCode come from its own Panel, not from the generated Scada name.
                    hmi = new HMIExtended();
                    hmi.Name = ((HMIExtended)hmi).Panel.Name;
                    hmi.DisplayCode = ((HMIExtended)hmi).Panel.Code;
                    node = new HMITreeNode(hmi);
                    trwExplorer.SelectedNode.Nodes.Add(node);
                }
                else
                {
                    // Under a panel node, a plain HMI with the generated name is added as a
                    // sibling of that panel node.
                    hmi = new PLCSketch.HMI();
                    hmi.Name = newname;
                    node = new HMITreeNode(hmi);
                    trwExplorer.SelectedNode.Parent.Nodes.Add(node);
                }
                Project.HMIs.Add(hmi);
                // A scratch HMI h is filled by the project with DISPLAY export, then merged into
                // the new HMI, and its export file names are copied over. The new HMI is already
                // in Project.HMIs when GenerateHMIbyFunction runs.
                PLCSketch.HMI h = new PLCSketch.HMI();
                m_project.GenerateHMIbyFunction(ref h, PLCSketch.HMI.ExportTypes.DISPLAY, true);
                // The new node is selected before the properties item is clicked at the end of
                // this branch.
                trwExplorer.SelectedNode = node;
                hmi.Merge(h);
                // ExportType and, below, HMIType are assigned after the merge, so these values are
                // final whatever Merge copied.
                hmi.ExportType = PLCSketch.HMI.ExportTypes.DISPLAY;
                hmi.ExportFileName = h.ExportFileName;
                hmi.ExportFileName1 = h.ExportFileName1;
                hmi.HMIType = PLCSketch.HMI.HMITypes.OperatorPanel;
                PLCSketch.HMI.CompleteIcon(hmi, node);
                // Organization is set to FUNCTION only in this branch; the wizard branch leaves it
                // as the merge left it.
                hmi.Organization = PLCSketch.HMI.Organizations.FUNCTION;
                // Image 26 is set after CompleteIcon, so it replaces whatever icon that call
                // chose. Copying it into SelectedImageIndex keeps the icon the same when the node
                // is selected.
                node.ImageIndex = 26;
                node.SelectedImageIndex = node.ImageIndex;
                // The DisplayCode is shown as two-digit hex with an H suffix: code 10 and name
                // Scada_3 give (0AH) Scada_3.
                node.Text = string.Format("({0:X2}H) {1}", hmi.DisplayCode, hmi.Name);
                // PerformClick raises the properties item's Click event as if the user had chosen
                // it.
                m_mnuHMIProperties.PerformClick();
            }
            else
            {
                // Wizard branch: the HMI is created, placed under the HMI list node or beside the
                // selected node, selected and added to Project.HMIs before the wizard opens.
                // Cancelling the wizard therefore still leaves an HMI that carries only its
                // generated name.
                hmi = new PLCSketch.HMI();
                hmi.Name = newname;
                node = new HMITreeNode(hmi);
                if (trwExplorer.SelectedNode is HMIsNode)
                    trwExplorer.SelectedNode.Nodes.Add(node);
                else
                    trwExplorer.SelectedNode.Parent.Nodes.Add(node);
                trwExplorer.SelectedNode = node;
                Project.HMIs.Add(hmi);
                PLCSketch.HMI r = new PLCSketch.HMI();
                // The wizard receives a scratch HMI r by reference. Only on OK is r merged and its
                // export settings copied, and the type is marked Namespace rather than the
                // OperatorPanel type used in the panel branch.
                UIHMIWizard dlg = new UIHMIWizard(ref r, m_project);
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    hmi.Merge(r);
                    hmi.ExportType = r.ExportType;
                    hmi.HMIType = PLCSketch.HMI.HMITypes.Namespace;
                    hmi.ExportFileName = r.ExportFileName;
                    hmi.ExportFileName1 = r.ExportFileName1;
                    PLCSketch.HMI.CompleteIcon(hmi, node);
                    node.SelectedImageIndex = node.ImageIndex;
                }
                // This runs whether the wizard returned OK or not.
                m_mnuHMIProperties.PerformClick();
            }
        }
        #endregion

        /// <summary>
        /// Asks for confirmation, inserting the panel name into the localized question. On Yes it
        /// removes the object found through the node's Tag from m_project.Panels and then removes
        /// the node from the tree; any other selection, or a No answer, leaves both unchanged.
        /// </summary>
        void m_mnuPanelDelete_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is PanelTreeNode)
            {
                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEPANEL"), ((OperatorPanel)trwExplorer.SelectedNode.Tag).Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    m_project.Panels.Remove((OperatorPanel)trwExplorer.SelectedNode.Tag);
                    trwExplorer.SelectedNode.Remove();
                }
            }
        }
        /// <summary>
        /// Touch-panel counterpart of the delete above: it uses the same confirmation text but
        /// removes the object from m_project.TouchPanels.Panels.
        /// </summary>
        void m_mnuPanelTouchDelete_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is PanelTouchTreeNode)
            {
                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEPANEL"), ((OperatorTouchPanel)trwExplorer.SelectedNode.Tag).Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    m_project.TouchPanels.Panels.Remove((OperatorTouchPanel)trwExplorer.SelectedNode.Tag);
                    trwExplorer.SelectedNode.Remove();
                }
            }
        }

        #region Pannelli Operatore
        /// <summary>
        /// Edits the selected operator panel in UIModifyPanelMenu2 and, on OK, puts the panel the
        /// dialog returns in place of the old one. It goes at the old index when the old object is
        /// found by reference, or is appended when IndexOf gives -1. The node's Tag then points at
        /// the new object, so later copy, delete and properties actions use it, and the label is
        /// rebuilt: code 31 and name Main give (1FH) Main.
        /// </summary>
        void m_mnuPanelProperties_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is PanelTreeNode)
            {
                // The wait cursor covers the dialog's construction and display. Afterwards the
                // cursor is set to Arrow, not back to whatever it was before.
                this.Cursor = Cursors.WaitCursor;
                UIModifyPanelMenu2 dlg = new UIModifyPanelMenu2((OperatorPanel)trwExplorer.SelectedNode.Tag, this.Project);
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    OperatorPanel panel = dlg.Panel;
                    OperatorPanel oldpanel = (OperatorPanel)trwExplorer.SelectedNode.Tag;
                    int i = this.Project.Panels.IndexOf(oldpanel);
                    Project.Panels.Remove(oldpanel);
                    if (i >= 0)
                        Project.Panels.Insert(i, panel);
                    else
                        Project.Panels.Add(panel);
                    trwExplorer.SelectedNode.Tag = panel;
                    trwExplorer.SelectedNode.Text = string.Format("({0:X2}H) {1}", panel.Code, panel.Name);
                }
                this.Cursor = Cursors.Arrow;
            }
        }
        #endregion
    }
}
