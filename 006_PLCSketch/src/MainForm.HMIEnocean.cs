/*
 * Adds a block of valve monitoring points to an HMI from a menu command. The handler asks a wizard
 * for a range of valve codes and picks the target HMI from the explorer tree's selection. It sets
 * the HMI root and a new Valves group to the DRIVER_MODBUSTCP protocol, then builds one subgroup
 * per code. Each subgroup holds five analog words, five status bits and one writable Disable
 * point, whose addresses advance through separate counters as the loop runs. Four summary points
 * at fixed addresses close the group, and per-valve subgroups are only added when the sender is
 * the SAB05 menu item.
 */
using System;
using System.Windows.Forms;

namespace PLCSketch
{
	public partial class MainForm : Form
	{
		#region Menus
        /// <summary>
        /// Compared against the event sender inside the valve loop; only clicks coming from this
        /// item produce per-valve subgroups.
        /// </summary>
        private RalroVio.Controls.GraphicMenuItem m_mnuHMIAddExternal_Enocean_SAB05;
		#endregion
        /// <summary>
        /// The selected node of this tree decides whether the handler creates a new HMI or extends
        /// an existing one.
        /// </summary>
        private TreeView trwExplorer;

        #region Menu handlers

        /// <summary>
        /// Shared click handler that reads sender to decide what to build, so the same method can
        /// be wired to several menu items. Nothing is added unless the wizard returns OK and a
        /// target HMI is found.
        /// </summary>
        private void m_mnuHMIAddExternal_Enocean_Click(object sender, EventArgs e)
        {
            // CodeL and CodeH, read from this wizard after it returns OK, bound the valve loop
            // below.
            PLCSketch.UI.UIExternalHMIWizard W = new PLCSketch.UI.UIExternalHMIWizard(false);
            if (W.ShowDialog() == DialogResult.OK)
            {
                HMI H = null;

                // Selecting the HMI list node creates a new third-party HMI; selecting an existing
                // HMI node reuses it. Any other selection leaves H null and nothing is created.
                if ((trwExplorer.SelectedNode is HMIsNode))
                {
                    H = CreateThirdPartHMI();
                }
                else if ((trwExplorer.SelectedNode is HMITreeNode))
                {
                    // The Tag is cast with as, so a Tag that is not an HMI also leaves H null and
                    // ends the handler.
                    H = (trwExplorer.SelectedNode as HMITreeNode).Tag as HMI;
                }
                if (H == null)
                    return;

                // The root protocol is set even when an existing HMI is reused, overwriting
                // whatever it had.
                H.Root.Protocol = HMINode.Protocols.DRIVER_MODBUSTCP;

                // A fresh Valves group object is made on every run, so repeating the command on
                // the same HMI adds another group rather than extending the first one.
                HMINodeGroup G = new HMINodeGroup();
                G.Name = "Valves";
                G.Protocol = HMINode.Protocols.DRIVER_MODBUSTCP;
                H.Root.AddNode(G);

                // These locals are reused for every point; each one is reassigned to a new node
                // object before being filled in, so nodes already added are not touched again.
                HMIAnalogNode AN;
                HMIDigitalNode DI;
                HMINodeGroup V;

                // Each analog counter holds the address for the current valve and is bumped once
                // per valve, so the valve at position k counted from CodeL reads word base+k. With
                // CodeL 3, valve 5 gets T at 445042 and Y at 445170.
                int firstAnalogWord = 445040;
                int AN_RXAntenna = 445424;
                int AN_nRXs = 445552;
                int AN_Y = 445168;
                int AN_Yr = 445296;

                // Status bits are packed 16 valves to a word: the bit counter runs 0 to 15 and
                // then rolls into the next word address.
                int firstBatteryWordAddress = 445000;
                int batteryBit = 0;

                int firstWindowWordAddress = 445008;
                int windowBit = 0;

                int firstIsAliveWordAddress = 445016;
                int isAliveBit = 0;

                int firstReceivingWordAddress = 445024;
                int receivingBit = 0;

                int firstFaultWordAddress = 445032;
                int faultBit = 0;

                // Disable points use one whole word per valve, starting from this separate address
                // and stepping by one.
                int firstDisableWordAddress = 10000;

                // Both bounds are inclusive; if CodeL exceeds CodeH, no valve subgroups are built,
                // but the summary points below are still added.
                for (int i = W.CodeL; i <= W.CodeH; i++)
                {
                    // V is created on every pass, but it is only named and attached when the
                    // sender is the SAB05 item; for any other sender the loop adds nothing to the
                    // tree.
                    V = new HMINodeGroup();
                    V.Protocol = HMINode.Protocols.DRIVER_MODBUSTCP;

                    if (sender == this.m_mnuHMIAddExternal_Enocean_SAB05)
                    {
                        // Subgroup names come from the valve code, so code 12 yields V12.
                        V.Name = "V" + string.Format("{0}", i);
                        G.AddNode(V);

                        // Temperature point: the raw word is stored with the Formula text Me/100
                        // and one display digit, with degrees Celsius as its unit.
                        AN = new HMIAnalogNode();
                        AN.AccessRights = HMI.AccessRights.READABLE;
                        AN.Formula = "Me/100";
                        AN.MinValue = 0;
                        AN.MaxValue = 4000;
                        AN.Code = 1;
                        AN.SamplingTime = 5000;
                        AN.Type = RalroVio.Controls.Pin.Types.NUMBER;
                        AN.Name = "T";
                        AN.Digits = 1;
                        AN.Remark = "Temperatura";
                        AN.EU = "°C";
                        // Post-increment: this valve takes the current address and the next valve
                        // the following word.
                        AN.Address = firstAnalogWord++;
                        AN.Len = 2;
                        AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                        V.AddNode(AN);

                        // RXAntenna, nRXs, Y and Yset follow the same one-word-per-valve pattern,
                        // each from its own base; Yset draws its address from AN_Yr.
                        AN = new HMIAnalogNode();
                        AN.AccessRights = HMI.AccessRights.READABLE;
                        AN.Formula = "";
                        AN.MinValue = 0;
                        AN.MaxValue = 65535;
                        AN.Code = 1;
                        AN.SamplingTime = 5000;
                        AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                        AN.Name = "RXAntenna";
                        AN.Digits = 0;
                        AN.Remark = "Antenna da cui è stato ricevuto il segnale";
                        AN.EU = "";
                        AN.Address = AN_RXAntenna++;
                        AN.Len = 2;
                        AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                        V.AddNode(AN);

                        AN = new HMIAnalogNode();
                        AN.AccessRights = HMI.AccessRights.READABLE;
                        AN.Formula = "";
                        AN.MinValue = 0;
                        AN.MaxValue = 65535;
                        AN.Code = 1;
                        AN.SamplingTime = 5000;
                        AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                        AN.Name = "nRXs";
                        AN.Digits = 0;
                        AN.Remark = "Numero di ricezioni corrette";
                        AN.EU = "";
                        AN.Address = AN_nRXs++;
                        AN.Len = 2;
                        AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                        V.AddNode(AN);

                        AN = new HMIAnalogNode();
                        AN.AccessRights = HMI.AccessRights.READABLE;
                        AN.Formula = "";
                        AN.MinValue = 0;
                        AN.MaxValue = 100;
                        AN.Code = 1;
                        AN.SamplingTime = 5000;
                        AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                        AN.Name = "Y";
                        AN.Digits = 0;
                        AN.Remark = "Posizione attuale della valvola";
                        AN.EU = "%";
                        AN.Address = AN_Y++;
                        AN.Len = 2;
                        AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                        V.AddNode(AN);

                        AN = new HMIAnalogNode();
                        AN.AccessRights = HMI.AccessRights.READABLE;
                        AN.Formula = "";
                        AN.MinValue = 0;
                        AN.MaxValue = 100;
                        AN.Code = 1;
                        AN.SamplingTime = 5000;
                        AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                        AN.Name = "Yset";
                        AN.Digits = 0;
                        AN.Remark = "Posizione di setpoint inviata alla valvola";
                        AN.EU = "%";
                        AN.Address = AN_Yr++;
                        AN.Len = 2;
                        AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                        V.AddNode(AN);

                        // Address is read before the bit counter can roll over, so the 16th valve
                        // still lands on bit 15 of the current word and only the next valve moves
                        // on.
                        DI = new HMIDigitalNode();
                        DI.AccessRights = HMI.AccessRights.READABLE;
                        DI.Code = 1;
                        DI.SamplingTime = 5000;
                        DI.Name = "BatteryOK";
                        DI.Remark = "Batteria con autonomia superiore al 10%";
                        DI.Address = firstBatteryWordAddress;
                        DI.Len = 2;
                        // Example: the valve at position 16 finds that the previous valve has
                        // already reset batteryBit to 0 and advanced the word, so this point reads
                        // bit 0 of 445001.
                        DI.Bit = batteryBit++;
                        if (batteryBit == 16)
                        {
                            batteryBit = 0;
                            firstBatteryWordAddress++;
                        }
                        V.AddNode(DI);

                        DI = new HMIDigitalNode();
                        DI.AccessRights = HMI.AccessRights.READABLE;
                        DI.Code = 1;
                        DI.SamplingTime = 5000;
                        DI.Name = "Window";
                        DI.Remark = "La finestra è aperta";
                        DI.Address = firstWindowWordAddress;
                        DI.Len = 2;
                        // Same rollover pattern as BatteryOK with its own counters; the five
                        // status kinds start their word runs 8 words apart, from 445000 to 445032.
                        DI.Bit = windowBit++;
                        if (windowBit == 16)
                        {
                            windowBit = 0;
                            firstWindowWordAddress++;
                        }
                        V.AddNode(DI);

                        DI = new HMIDigitalNode();
                        DI.AccessRights = HMI.AccessRights.READABLE;
                        DI.Code = 1;
                        DI.SamplingTime = 5000;
                        DI.Name = "IsAlive";
                        DI.Remark = "La valvola riceve correttamente";
                        DI.Address = firstIsAliveWordAddress;
                        DI.Len = 2;
                        DI.Bit = isAliveBit++;
                        if (isAliveBit == 16)
                        {
                            isAliveBit = 0;
                            firstIsAliveWordAddress++;
                        }
                        V.AddNode(DI);

                        DI = new HMIDigitalNode();
                        DI.AccessRights = HMI.AccessRights.READABLE;
                        DI.Code = 1;
                        DI.SamplingTime = 5000;
                        DI.Name = "Receiving";
                        DI.Remark = "Ricezione in corso";
                        DI.Address = firstReceivingWordAddress;
                        DI.Len = 2;
                        DI.Bit = receivingBit++;
                        if (receivingBit == 16)
                        {
                            receivingBit = 0;
                            firstReceivingWordAddress++;
                        }
                        V.AddNode(DI);

                        DI = new HMIDigitalNode();
                        DI.AccessRights = HMI.AccessRights.READABLE;
                        // Like every other point in the block, this point uses 1 as Code.
                        DI.Code = 1;
                        DI.SamplingTime = 5000;
                        DI.Name = "Fault";
                        DI.Remark = "Guasto sensore o valvola";
                        DI.Address = firstFaultWordAddress;
                        DI.Len = 2;
                        DI.Bit = faultBit++;
                        if (faultBit == 16)
                        {
                            faultBit = 0;
                            firstFaultWordAddress++;
                        }
                        V.AddNode(DI);

                        DI = new HMIDigitalNode();
                        // The only point in the block that is writable; with Len 1 and Bit 0 it
                        // addresses a whole word per valve rather than a packed bit.
                        DI.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
                        DI.Code = 1;
                        DI.SamplingTime = 5000;
                        DI.Name = "Disable";
                        DI.Remark = "Disabilita la valvola";
                        DI.Address = firstDisableWordAddress++;
                        DI.Len = 1;
                        DI.Bit = 0;
                        V.AddNode(DI);
                    }
                }

                // Summary points follow the loop and sit directly on the Valves group at fixed
                // consecutive addresses 445680 to 445683, independent of the valve range.
                AN = new HMIAnalogNode();
                AN.AccessRights = HMI.AccessRights.READABLE;
                AN.Formula = "";
                AN.MinValue = 0;
                AN.MaxValue = 65535;
                AN.Code = 1;
                AN.SamplingTime = 5000;
                AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                AN.Name = "LastValve";
                AN.Digits = 0;
                AN.Remark = "Ultima valvola ricevuta";
                AN.EU = "";
                AN.Address = 445680;
                AN.Len = 2;
                AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                G.AddNode(AN);

                AN = new HMIAnalogNode();
                AN.AccessRights = HMI.AccessRights.READABLE;
                AN.Formula = "";
                AN.MinValue = 0;
                AN.MaxValue = 65535;
                AN.Code = 1;
                AN.SamplingTime = 5000;
                AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                AN.Name = "Master";
                AN.Digits = 0;
                AN.Remark = "Master da cui si è ricevuto";
                AN.EU = "";
                AN.Address = 445681;
                AN.Len = 2;
                AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                G.AddNode(AN);

                AN = new HMIAnalogNode();
                AN.AccessRights = HMI.AccessRights.READABLE;
                AN.Formula = "";
                AN.MinValue = 0;
                AN.MaxValue = 65535;
                AN.Code = 1;
                AN.SamplingTime = 5000;
                AN.Type = RalroVio.Controls.Pin.Types.CURRENCY;
                AN.Name = "Antenna";
                AN.Digits = 0;
                AN.Remark = "Antenna da cui si è ricevuto";
                AN.EU = "";
                AN.Address = 445682;
                AN.Len = 2;
                AN.CanonicalType = RalroVio.Controls.Pin.Types.WORD;
                G.AddNode(AN);

                DI = new HMIDigitalNode();
                DI.AccessRights = HMI.AccessRights.READABLE;
                DI.Code = 1;
                DI.SamplingTime = 5000;
                DI.Name = "Learning";
                DI.Remark = "Learning";
                // Learning reads bit 15 of its word rather than bit 0.
                DI.Address = 445683;
                DI.Len = 2;
                DI.Bit = 15;
                G.AddNode(DI);
            }
        }
        #endregion
    }
}
