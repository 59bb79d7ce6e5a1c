/*
 * Holds one HMI definition and turns it into other formats: a tree of HMI nodes rooted at Root,
 * export settings, and an encoded display configuration. Export picks its output by ExportType. It
 * writes either a CalvoRix NET template, optionally synced into an existing system file, or a
 * binary OPC server database whose system object depends on the protocol; ConvertToNetOPC builds
 * an OPC .NET namespace instead. Each exporter walks Root.Nodes recursively, turning leaves into
 * tags, entries or items by node type and groups into nested nodes or composite tags. Merge folds
 * another HMI's tree into this one, and Clone copies by serialization and then restores the parent
 * links.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.IO;
using RalroVio.Controls;
using CalvoRix.Lib;
using LorleLor.Serialization;
using QUASAREN;
using SelriVo.IO.OPCNet;
using SelriVo.IO.OPCNet.Namespace;
using SelriVo.IO.Drivers.Protocols;
using LorleLor.Collections;
using CalvoRix.Client;
using CalvoRix.Common.Network;
using System.Drawing;
using LorleLor.Protocols;
using CalvoRix.Client.SystemStructure;
using LorleLor.Math;
using CalvoRix.Client.Serializer;
using CalvoRix.Exceptions;
using CalvoRix.Client.Templates;
using Icon = CalvoRix.Client.SystemStructure.Icon;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class HMI : ICloneable
    {
        /// <summary>
        /// Values are explicit from PID_NODE on, so RONOFF_NODE, PONOFF_NODE and DATAOGGER_NODE
        /// follow as 101, 102 and 103. The export code compares node.Category against PID_NODE,
        /// RONOFF_NODE, PONOFF_NODE, DIGITAL and ALARM.
        /// </summary>
        public enum Categories { ANALOG_INPUT, ANALOG_OUTPUT, REGS, RONOFFS, PID_NODE = 100, RONOFF_NODE, PONOFF_NODE, DATAOGGER_NODE, ALARM = 110, DIGITAL = 111, CLOCK = 200, TIMER_NODE = 300, COMPENSATOR_NODE = 400, PONOFFSA_NODE = 402, FANCPANELS_NODE=403 };
        /// <summary>
        /// Bit flags: READABLE 1, WRITEABLE 2, EXECUTABLE 4, DELETEABLE 8 and UPGRADEABLE 16; every
        /// other member is an alias, so Modify, READ_WRITE and SPORADIC all equal 3. Template
        /// export tests only the WRITEABLE bit, while OPC .NET items are writable only at exactly
        /// 3.
        /// </summary>
        public enum AccessRights { READABLE = 1, WRITEABLE = 2, EXECUTABLE = 4,
            READ = READABLE, WRITABLE = WRITEABLE, WRITEONLY = WRITEABLE,
            READWRITE = READABLE | WRITEABLE, READ_WRITE = READWRITE, READABLE_WRITEABLE = READWRITE,
            View = READABLE, Modify = READWRITE, MODIFY = READWRITE,
            DELETEABLE = 8, WRITEABLE_DELETEABLE = WRITEABLE | DELETEABLE, UPGRADEABLE = 16,
            Runtime = READABLE, Only = READABLE, READBOTH = READWRITE, SPORADIC = READWRITE };
        /// <summary>
        /// Block codes of the PLC's own panel nodes (PLC.DiagnosticDisplay). They lie in the
        /// system range of PLC.HMIBlockCodesMask.DIAGNOSTIC, above every block's UniqueID, and the
        /// Sketch only stores and compares them in the node IDs.
        /// </summary>
        public enum BlockCodeType { BLOCKCODE_BASIC_INFO_OS_VERSION_1 = 0x810100, BLOCKCODE_BASIC_INFO_SKETCH_VERSION_1, BLOCKCODE_BASIC_INFO_PROGRAM_VERSION_1,
            BLOCKCODE_BASIC_INFO_UPLOAD_COMMANDS, BLOCKCODE_DIAGNOSTICS, BLOCKCODE_RUN_PROGRAMS, BLOCKCODE_RESET, BLOCKCODE_SYSTEM_ALARM,
            BLOCKCODE_DIAGNOSTIC_COM1_RX_FLAG, BLOCKCODE_DIAGNOSTIC_COM2_RX_FLAG, BLOCKCODE_DIAGNOSTIC_SPI_RX_FLAG, BLOCKCODE_DIAGNOSTIC_PLC_CONFIG_FLAG,
            BLOCKCODE_DIAGNOSTIC_EXEC_CONFIG_FLAG, BLOCKCODE_DIAGNOSTIC_TASK_LIST_FLAG, BLOCKCODE_DIAGNOSTIC_TASK_TYPES_FLAG, BLOCKCODE_DIAGNOSTIC_TASK_CONFIG_FLAG,
            BLOCKCODE_DIAGNOSTIC_SCHEDULER_TASK_FLAG, BLOCKCODE_DIAGNOSTIC_SCHEDULER_TIMEOUT_FLAG, BLOCKCODE_DIAGNOSTIC_SCHEDULER_WB_FLAG, BLOCKCODE_DIAGNOSTIC_LIB_STACK_FLAG,
            BLOCKCODE_DIAGNOSTIC_AI_TIMEOUT_FLAG, BLOCKCODE_DIAGNOSTIC_SETTINGS_FLAG, BLOCKCODE_DIAGNOSTIC_BUS_FLAG, BLOCKCODE_DIAGNOSTIC_FACILITY_SETTINGS_FLAG,
            BLOCKCODE_DIAGNOSTIC_SENSOR_FLAG, BLOCKCODE_DIAGNOSTIC_CONSTANTS_FLAG, BLOCKCODE_DIAGNOSTIC_SLOTS_FLAG };
        public enum Organizations { PLC, FUNCTION };
        /// <summary>
        /// Export dispatches on this value. THIRD_PART is 128, and OPC_DATABASETELE has no case
        /// there, so Export writes nothing for it.
        /// </summary>
        public enum ExportTypes { CALVORIX_NET5, OPC_DATABASE, DISPLAY, MOBILE_EXPLORER,OPC_DATABASETELE, THIRD_PART = 128 };
        /// <summary>
        /// CYCLIC is an alias with the same value as Namespace, so the two cannot be told apart.
        /// </summary>
        public enum HMITypes { Namespace, OperatorPanel, CYCLIC = Namespace };

        /// <summary>
        /// Top group of the node tree. Every export and lookup walk starts at Root.Nodes, so Root's
        /// own Export flag and name never take part in an export; only RecursiveFlat looks at Root
        /// itself, and only when its HMIID is nonzero.
        /// </summary>
        [BinSerializable(0)]
        public HMINodeGroup Root;
        [BinSerializable(1)]
        public string Name;
        [BinSerializable(2)]
        public ExportTypes ExportType;
        [BinSerializable(3)]
        public Organizations Organization;
        /// <summary>
        /// Output file name, relative to the project's HMI folder. Export overwrites it with Name +
        /// ".opc" for every OPC-based export type, so it only keeps a user-set value for
        /// CALVORIX_NET5.
        /// </summary>
        [BinSerializable(4)]
        public string ExportFileName;
        /// <summary>
        /// Full path of an existing system file that ExportSysCNET5 merges the template tags into.
        /// It is ignored when empty or when the file does not exist.
        /// </summary>
        [BinSerializable(5)]
        public string ExportFileName1;
        [BinSerializable(6)]
        public HMITypes HMIType;
        [BinSerializable(7)]
        public int OPCNetChannel;
        [BinSerializable(8)]
        public DisplayNode.Models DisplayModel;
        /// <summary>
        /// Base64 text of the display configuration bytes. Empty means not yet set, and the first
        /// read of DisplayConfigurationBuffer replaces it with the default buffer.
        /// </summary>
        [BinSerializable(9)]
        public string DisplayConfiguration;

        [BinSerializable(10)]
        public string ReservedString2;
        [BinSerializable(11)]
        public bool UseTele;

        /// <summary>
        /// One parser shared by all instances. Each use clears its variables and defines only Me
        /// before evaluating a formula, so no value leaks from one node's evaluation into the next.
        /// </summary>
        private static DoubleParser Parser = new DoubleParser();

                
        #region Public Property
        /// <summary>
        /// Each get decodes DisplayConfiguration into a new array, so changing the returned bytes
        /// changes nothing until they are assigned back through the setter, as
        /// SetConfigurationBuffer does.
        /// </summary>
        public byte[] DisplayConfigurationBuffer
        {
            get
            {
                // Reading seeds an empty configuration with the default bytes, so even a getter
                // call can change DisplayConfiguration.
                if (DisplayConfiguration == "")
                    DisplayConfigurationBuffer = GetDefaultDisplayBuffer();
                return Convert.FromBase64String(DisplayConfiguration);
            }
            set
            {
                DisplayConfiguration = Convert.ToBase64String(value);
            }

        }
        /// <summary>
        /// Read-modify-write of one byte: decode, patch the index, re-encode. An index outside the
        /// buffer throws IndexOutOfRangeException before the setter runs, leaving the stored text
        /// unchanged.
        /// </summary>
        public void SetConfigurationBuffer(byte value, int index)
        {
            byte[] buffer = DisplayConfigurationBuffer;
            buffer[index] = value;
            DisplayConfigurationBuffer = buffer;
        }

        /// <summary>
        /// Byte 12 of the configuration. The setter stores the byte before calling CalcChecksum so
        /// that the checksum covers the new value.
        /// </summary>
        public byte DisplayCode
        {
            get { return DisplayConfigurationBuffer[12]; }
            set { SetConfigurationBuffer(value, 12); CalcChecksum(); }
        }

        /// <summary>
        /// Offsets 30 to 33 hold the two start/end polling code pairs; each setter recomputes the
        /// checksum in the same order as DisplayCode.
        /// </summary>
        public byte StartPollingCode1
        {
            get { return DisplayConfigurationBuffer[30]; }
            set { SetConfigurationBuffer(value, 30); CalcChecksum(); }
        }
        public byte EndPollingCode1
        {
            get { return DisplayConfigurationBuffer[31]; }
            set { SetConfigurationBuffer(value, 31); CalcChecksum(); }
        }

        public byte StartPollingCode2
        {
            get { return DisplayConfigurationBuffer[32]; }
            set { SetConfigurationBuffer(value, 32); CalcChecksum(); }
        }
        public byte EndPollingCode2
        {
            get { return DisplayConfigurationBuffer[33]; }
            set { SetConfigurationBuffer(value, 33); CalcChecksum(); }
        }

        /// <summary>
        /// Eight characters at offsets 20 to 27, one byte each. Get returns all eight bytes as
        /// chars, padding included. Set keeps the low byte of each char, drops characters after the
        /// eighth, and pads with spaces, so "ABC" is stored as "ABC" followed by five spaces.
        /// </summary>
        public string DisplayPassword
        {
            get
            {
                string password = "";
                for (int i = 0; i < 8; i++)
                {
                    char c = (char)DisplayConfigurationBuffer[20 + i];
                    password += c;
                }
                return password;
            }
            set
            {
                for (int j = 0; j < 8; j++)
                    if (j < value.Length)
                        SetConfigurationBuffer((byte)value[j], 20 + j);
                    else
                        SetConfigurationBuffer((byte)' ', 20 + j);
            }
        }
        /// <summary>
        /// Builds a new array on each call, so callers may change it freely. Its last byte is the
        /// slot that CalcChecksum rewrites.
        /// </summary>
        private byte[] GetDefaultDisplayBuffer()
        {
            byte[] v =  { 0x25,0x3f,0x9e,7,0,0,0x38,2,0,0,0,0x0,0xc0,0x0,0xa0,0xa0,1,1,0,0,0x41,0x41,0x41,0x41,0x41,0x41,0x41,0x41,0,0xf0,0xfe,0xfe,0,0,68,1,11,8,0,0,0,0,0,0,0,0 };
            return v;
        }
        /// <summary>
        /// Stores 0xAA plus Modbus.Checksum of every byte but the last into the last byte, wrapped
        /// by the byte cast: a checksum of 0x60 gives 0x10A, stored as 0x0A. Each call decodes the
        /// buffer three times and re-encodes it once.
        /// </summary>
        public void CalcChecksum()
        {
            SetConfigurationBuffer((byte)(0xaa + Modbus.Checksum(DisplayConfigurationBuffer, DisplayConfigurationBuffer.Length - 1)), DisplayConfigurationBuffer.Length - 1);
        }
        #endregion
        
        #region Constructor
        /// <summary>
        /// Strings start as empty rather than null because the export, display and file-name code
        /// compares them with "" and calls methods on them.
        /// </summary>
        public HMI()
        {
            Root = new HMINodeGroup();
            Root.Export = true;
            
            ExportFileName = "";
            ExportFileName1 = "";
            Name = "";
            DisplayConfiguration = "";
            ReservedString2 = "";

            HMIType = HMITypes.Namespace;
            DisplayModel = DisplayNode.Models.EXHMIPANEL10;
            ExportType = HMI.ExportTypes.CALVORIX_NET5;
        }
        #endregion

        /// <summary>
        /// Picks the tree image from the export type. OPC_DATABASETELE and THIRD_PART leave the
        /// node's current ImageIndex, and the selected image always follows whatever ImageIndex
        /// ends up as.
        /// </summary>
        public static void CompleteIcon(HMI hmi, TreeNode newnode)
        {
            if (hmi.ExportType == ExportTypes.OPC_DATABASE) newnode.ImageIndex = 25;
            if (hmi.ExportType == ExportTypes.CALVORIX_NET5) newnode.ImageIndex = 27;
            if (hmi.ExportType == ExportTypes.DISPLAY) newnode.ImageIndex = 26;
            if (hmi.ExportType == ExportTypes.MOBILE_EXPLORER) newnode.ImageIndex = 28;
            newnode.SelectedImageIndex = newnode.ImageIndex;
        }

        #region Merge
        /// <summary>
        /// Copies organization, protocol and view type from hmi, then merges its tree into this
        /// one. The flat sync runs first, so only nodes that already existed here are synchronized;
        /// the clones that MergeRecursive adds afterwards are not part of that pass.
        /// </summary>
        public void Merge(HMI hmi)
        {
            this.Organization = hmi.Organization;
            Root.Protocol = hmi.Root.Protocol;
            Root.DisplayViewType = hmi.Root.DisplayViewType;
            MergeRecursiveFlat(hmi.Root, Root);
            MergeRecursive(hmi.Root, Root);
        }

        /// <summary>
        /// For each node of tree1, looks for matches among tree2's direct children at the same
        /// level. Matching groups are merged one level deeper, and unmatched nodes are cloned and
        /// appended to tree2. Nodes that only tree2 has are kept.
        /// </summary>
        private void MergeRecursive(HMINodeGroup tree1, HMINodeGroup tree2)
        {
            bool find;
            foreach (HMINode nd1 in tree1.Nodes)
            {
                find = false;
                foreach (HMINode nd2 in tree2.Nodes)
                {
                    // && binds tighter than ||: a match is the same nonzero HMIID, or both IDs
                    // zero with equal names. IDs 5 and 5 match whatever the names, 0 and 0 need
                    // equal names, and 0 and 5 never match. The loop does not stop at the first
                    // hit, so every matching group in tree2 is merged into.
                    if (nd1.HMIID == nd2.HMIID && nd1.HMIID != 0 || nd1.HMIID == 0 && nd2.HMIID == 0 && nd1.Name == nd2.Name)
                    {
                        find = true;
                        if (nd1 is HMINodeGroup && nd2 is HMINodeGroup)
                            MergeRecursive((HMINodeGroup)nd1, (HMINodeGroup)nd2);
                    }
                }
                // Only a node with no match at this level of tree2 is added, and it is added as a
                // clone of nd1 under tree2.
                if (find == false)
                    tree2.AddNode((HMINode)nd1.Clone());
            }            
        }

        /// <summary>
        /// Indexes both trees by HMIID at any depth. For each ID present in both, every destination
        /// node with that ID whose Syncronize flag is set calls Syncro with the first new-tree node
        /// that has the ID. Nodes with HMIID 0 are never indexed, so they are merged only by name
        /// in MergeRecursive.
        /// </summary>
        private void MergeRecursiveFlat(HMINodeGroup newtree, HMINodeGroup desttree)
        {
            LorleLor.Collections.MultiHashTable newflat = new LorleLor.Collections.MultiHashTable();
            LorleLor.Collections.MultiHashTable destflat = new LorleLor.Collections.MultiHashTable();
            RecursiveFlat(newtree, ref newflat);
            RecursiveFlat(desttree, ref destflat);
            foreach (object key in destflat.Keys)
                if (newflat.ContainsKey(key))
                {
                    // If the new tree repeats an ID, only its first node in walk order serves as
                    // the source.
                    HMINode tag = (HMINode)newflat[key][0];
                    foreach (HMINode t in destflat[key])
                        if (t.Syncronize == true)
                            t.Syncro(tag);
                }
        }

        /// <summary>
        /// Depth-first, pre-order: a group is added before its children, so within one ID a group
        /// comes before nodes below it. Groups and leaves are both indexed whenever their HMIID is
        /// nonzero.
        /// </summary>
        private void RecursiveFlat(HMINode node, ref MultiHashTable flat)
        {
            if (node is HMINodeGroup)
            {
                if (node.HMIID != 0)
                    flat.Add(node.HMIID, node);
                foreach (HMINode nod in ((HMINodeGroup)node).Nodes)
                    RecursiveFlat(nod, ref flat);
            }
            else
                if (node.HMIID != 0)
                flat.Add(node.HMIID, node);
        }
        #endregion

        #region Export
        /// <summary>
        /// Chooses the output by ExportType. The OPC-based types first set ExportFileName to Name +
        /// ".opc", so the empty-file-name check in ExportOPCServer never fires on this path.
        /// DISPLAY and THIRD_PART go through the protocol overload with Root.Protocol.
        /// </summary>
        public void Export(Project project)
        {
            switch (ExportType)
            {
                case HMI.ExportTypes.CALVORIX_NET5:
                    ExportSysCNET5(project);
                    break;
                case HMI.ExportTypes.OPC_DATABASE:
                case HMI.ExportTypes.MOBILE_EXPLORER:
                    ExportFileName = Name + ".opc";
                    ExportOPCServer(project);
                    break;
                case HMI.ExportTypes.DISPLAY:
                    ExportFileName = Name + ".opc";
                    ExportOPCServer(project, Root.Protocol);
                    break;
                case HMI.ExportTypes.THIRD_PART:
                    ExportFileName = Name + ".opc";
                    ExportOPCServer(project, Root.Protocol);
                    break;
            }
        }

        /// <summary>
        /// In an existing system file, replaces every tag whose name also appears in the template,
        /// and counts the replacements into totaltags, which is added to rather than reset. The
        /// file is backed up before it is rewritten, and any exception makes the method return
        /// false.
        /// </summary>
        public bool SysCNET5Syncro(string filename, Template template, ref int totaltags)
        {
            try
            {
                FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSystemSerializer xid_xml = new XmlSystemSerializer();
                CalvoRix.Client.SystemStructure.System system = XmlSystemSerializer.Deserialize(ref fs, true);
                foreach (Tag tag in template.Tags)
                {
                    string name = tag.Name;
                    Tag t = tag;
                    if (system.Tags.Contains(ref name))
                    {
                        // The old tag is read before removal so that its description survives. t
                        // refers to the same object as tag, so the description set afterwards
                        // lands both in the system's copy and in the template.
                        Tag oldtag = system.Tags[tag.Name];
                        system.Tags.Remove(tag.Name);
                        system.Tags.Add(ref t);
                        tag.Description = oldtag.Description;
                        totaltags++;
                    }
                }
                fs.Close();

                // Finds the first unused name among filename.bak1, .bak2 and so on: with .bak1 and
                // .bak2 present, the copy goes to .bak3. The copy is taken after the read stream
                // is closed and before truncation, so it holds the file as it was before this run.
                int i = 1;
                FileInfo fi = new FileInfo(filename);
                FileInfo fi1 = new FileInfo(filename + ".bak" + i);
                while (fi1.Exists)
                {
                    i++;
                    fi1 = new FileInfo(filename + ".bak" + i);
                }
                fi.CopyTo(fi1.FullName, true);
                // OpenOrCreate followed by SetLength(0) truncates the file, so shorter output
                // leaves no old bytes behind.
                fs = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                fs.SetLength(0);
                xid_xml.Serialize(ref fs, system);
                fs.Close();
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Builds one template from the exported part of the tree. It then optionally syncs the
        /// template into the system file ExportFileName1 and optionally writes it to ExportFileName
        /// under the project's HMI folder; each step shows its own message box.
        /// </summary>
        public void ExportSysCNET5(Project project)
        {
            if (ExportFileName == "" && ExportFileName1 == "")
            {
                MessageBox.Show(App.Resources.GetString("MESSAGE_SYSCNET_TEMPLATE_MISSING"), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Error); 
                return;
            }

            Template template = new Template();
            template.Name = project.Name;

            string path = "";
            // path is the dotted-name accumulator threaded through the recursion; it starts empty
            // for the root's children.
            ExportSysCNET5_Recursive(Root, ref path, ref template);

            if (ExportFileName1 != "")
            {
                FileInfo fi = new FileInfo(ExportFileName1);
                // A missing system file is skipped without a message, and only the template file
                // is then written.
                if (fi.Exists)
                {
                    int totaltags=0;
                    if (SysCNET5Syncro(ExportFileName1, template, ref totaltags) == true)
                        MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_SYSCNET_SYNCRO"), totaltags, fi.FullName), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Information); 
                    else
                        MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_SYSCNET_SYNCRO_CANNOTEXPORT"), fi.FullName), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            if (ExportFileName != "")
            {
                FileStream fs = null;
                try
                {
                    fs = new FileStream(project.Path + "\\HMI\\" + ExportFileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                    fs.SetLength(0);
                    XmlTemplateSerializer tid_xml = new XmlTemplateSerializer();
                    tid_xml.Serialize(ref fs, template);
                    MessageBox.Show(App.Resources.GetString("MESSAGE_SYSCNET_EXPORTED"), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Information); 
                }
                catch
                {
                    MessageBox.Show(App.Resources.GetString("MESSAGE_SYSCNET_TEMPLATE_CANNOTEXPORT"), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    if (fs != null)
                        fs.Close();
                }
            }
        }
                
        /// <summary>
        /// Adds a tag and icon for every exported node below group; nodes with Export false are
        /// skipped together with their subtrees. PID and RONOFF groups add their composite tag and
        /// then recurse, PONOFF groups add only the composite tag, and other groups only recurse.
        /// Tag names come from each node's own path methods, not from path.
        /// </summary>
        public void ExportSysCNET5_Recursive(HMINodeGroup group, ref string path, ref Template template)
        {
            foreach (HMINode node in group.Nodes)
            {
                if (node.Export)
                {
                    // path grows by one dotted segment per exported node: under "Plant", node
                    // "Temp" makes "Plant.Temp".
                    if (path != "")
                        path = path + "." + node.Name;
                    else
                        path = node.Name;

                    if (node is HMINodeGroup)
                    {
                        if (node.Category == Categories.PID_NODE)
                        {
                            Tag newtag; Icon newicon;
                            ExportSysCNET5_TemplateTagIcon_PID((HMINodeGroup)node, out newtag, out newicon);
                            if (newtag != null) template.Tags.Add(ref newtag);
                            if (newicon != null) template.Icons.Add(ref newicon);
                            // After the group's children are exported, "_G" is appended to the
                            // composite tag's name and to the icon's first source tag.
                            // SourceTags[0] was set to the tag name, so the two stay equal.
                            ExportSysCNET5_Recursive((HMINodeGroup)node, ref path, ref template); if (newtag != null) newtag.Name += "_G"; if (newicon != null) newicon.SourceTags[0] += "_G";
                        }
                        else
                            if (node.Category == Categories.RONOFF_NODE)
                            {
                                Tag newtag; Icon newicon;
                                ExportSysCNET5_TemplateTagIcon_RONOFF((HMINodeGroup)node, out newtag, out newicon);
                                if (newtag != null) template.Tags.Add(ref newtag);
                                if (newicon != null) template.Icons.Add(ref newicon);
                                ExportSysCNET5_Recursive((HMINodeGroup)node, ref path, ref template); if (newtag != null) newtag.Name += "_G"; if (newicon != null) newicon.SourceTags[0] += "_G";
                            }
                            else
                                if (node.Category == Categories.PONOFF_NODE)
                                {
                                    Tag newtag; Icon newicon;
                                    ExportSysCNET5_TemplateTagIcon_PONOFF((HMINodeGroup)node, out newtag, out newicon);
                                    if (newtag != null) template.Tags.Add(ref newtag);
                                    if (newicon != null) template.Icons.Add(ref newicon);
                                    // No recursion here, so the subnodes of an on/off program
                                    // group get no template tags of their own.
                                    if (newtag != null) newtag.Name += "_G"; if (newicon != null) newicon.SourceTags[0] += "_G";
                                }
                                else
                                {
                                    ExportSysCNET5_Recursive((HMINodeGroup)node, ref path, ref template);
                                    // Trims the group's segment and its dot back off path:
                                    // "Plant.Area" with node "Area" becomes "Plant". When path is
                                    // no longer than the name, it is left as it is.
                                    if (path.Length > node.Name.Length)
                                        path = path.Substring(0, path.Length - node.Name.Length - 1);
                                }
                    }
                    else
                    {
                        Tag newtag; Icon newicon;
                        ExportSysCNET5_TemplateTagIcon(node, out newtag, out newicon);
                        // Same trim for a leaf, except that path is reset to "" when only the name
                        // remains: "Plant.T1" with "T1" gives "Plant", and "T1" alone gives "".
                        if (path.Length > node.Name.Length)
                            path = path.Substring(0, path.Length - node.Name.Length - 1);
                        else
                            path = "";
                        // A second tag with the same name replaces the first, so the last node in
                        // walk order wins, while its icon is still added next to the earlier
                        // one's.
                        try
                        {
                            if (newtag != null) template.Tags.Add(ref newtag);
                        }
                        catch (TagAlreadyExistsException)
                        { 
                            template.Tags.Remove(newtag.Name);
                            template.Tags.Add(ref newtag);
                        }
                        if (newicon != null) template.Icons.Add(ref newicon);
                    }
                }
            }
        }
        
        /// <summary>
        /// Fills newtag and newicon for analog, digital and clock leaves; any other node type
        /// leaves both null, and the caller then adds nothing. The three type checks are separate
        /// ifs, each writing both outputs.
        /// </summary>
        public void ExportSysCNET5_TemplateTagIcon(HMINode node, out Tag newtag, out Icon newicon)
        {
            newicon = null;
            newtag = null;

            if (node is HMIAnalogNode)
            {
                HMIAnalogNode nd = (HMIAnalogNode)node;

                NumericTag tag = new NumericTag();
                AnalogIcon icon = null;

                // Channel is fixed at 5 and the address span is inclusive: Address 0x100 with Len
                // 4 reads 0x100 to 0x103.
                tag.Source = new Source();
                tag.Source.Channel = 5;
                tag.Source.Header = nd.Code;
                tag.Source.FromAddress = nd.Address;
                tag.Source.ToAddress = nd.Address + nd.Len - 1;
                tag.MinValue = nd.MinValue;
                tag.MaxValue = nd.MaxValue;
                tag.Formula = new Formula(nd.Formula);
                // An empty formula becomes "Me", the identity, so the tag always has an
                // expression.
                if (tag.Formula.Expression.Trim() == "") tag.Formula.Expression = "Me";
                // Writable when the WRITEABLE bit is set, whatever other bits are present.
                tag.WriteTag = ((nd.AccessRights & HMI.AccessRights.WRITEABLE) == HMI.AccessRights.WRITEABLE);
                tag.InvFormula = new Formula(nd.InvFormula);
                if (tag.InvFormula.Expression.Trim() == "") tag.InvFormula.Expression = "Me";
                tag.Trend = true;
                // Sampling time is raised to at least 500: 100 gives 500, and 2000 stays 2000.
                tag.UpdateEvery = Math.Max(nd.SamplingTime, 500);
                tag.LH = true;
                tag.Signed = Pin.IsSignedType(nd.Type);
                if (node.Parent != null) tag.GroupName = node.Parent.Path("."); else tag.GroupName = "";
                // The tag name is the node's full dotted path, which is also the key the icon
                // refers to through SourceTags.
                tag.Name = node.PathName(".");
                tag.Description = nd.Remark + " - (" + nd.Name + ")";

                icon = new AnalogIcon();
                icon.Bord = false;
                icon.Name = tag.Description;
                icon.Size = new Size(65, 21);
                icon.Description = tag.Description;
                icon.Font = new Font("Arial", 10, FontStyle.Bold);
                icon.Group = tag.GroupName;

                icon.Selectable = true;

                icon.SourceTags.Add(tag.Name);
                icon.TrasparentBackground = true;
                icon.ColorOfText = Color.Black;
                icon.Digits = 1;
                // With a formula, the icon's range is the formula evaluated at the raw limits, so
                // "Me/10" over 0..1000 gives 0..100. Without one, the icon takes the full range of
                // the pin type rather than the node's MinValue and MaxValue.
                if (nd.Formula != "")
                {
                    Parser.ClearVariables();
                    Parser.AddVariable("Me", 0);
                    Parser.SetVariableValue("Me", tag.MinValue);
                    icon.MinValue = Parser.Evaluate(nd.Formula);
                    Parser.SetVariableValue("Me", tag.MaxValue);
                    icon.MaxValue = Parser.Evaluate(nd.Formula);
                }
                else
                {
                    icon.MinValue = Pin.MinValues[(int)nd.Type];
                    icon.MaxValue = Pin.MaxValues[(int)nd.Type];
                }
                icon.TextLocation = new Point(2, 2);
                icon.UM = nd.EU;
                icon.Format = nd.CompleteFormat;
                newtag = tag;
                newicon = icon;
            }

            if (node is HMIDigitalNode)
            {
                HMIDigitalNode nd = (HMIDigitalNode)node;

                DigitalTag tag = new DigitalTag();
                DigitalIcon icon = null;

                tag.Source = new Source();
                tag.Source.Channel = 5;
                tag.Source.Header = nd.Code;
                tag.Source.FromAddress = nd.Address;
                tag.Source.ToAddress = nd.Address + nd.Len - 1;
                tag.NumberOfBit = (byte)nd.Bit;
                tag.WriteTag = ((nd.AccessRights & HMI.AccessRights.WRITEABLE) == HMI.AccessRights.WRITEABLE);
                tag.Trend = true;
                tag.UpdateEvery = Math.Max(nd.SamplingTime, 500);
                if (node.Parent != null) tag.GroupName = node.Parent.Path("."); else tag.GroupName = "";
                tag.Name = node.PathName(".");
                tag.Description = nd.Remark + " - (" + nd.Name + ")";

                icon = new DigitalIcon();
                icon.Bord = false;
                icon.Name = tag.Description;
                icon.Size = new System.Drawing.Size(25, 25);
                icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
                icon.Description = tag.Description;
                icon.Font = new Font("Arial", 10, FontStyle.Bold);
                icon.Group = tag.GroupName;

                icon.Selectable = true;

                icon.SourceTags.Add(tag.Name);
                icon.TrasparentBackground = false;

                // Image set: a writable node of category DIGITAL gets the Interruttori images. An
                // ALARM node gets the red Led images and becomes an alarm tag that cannot be
                // written, even if its rights allow writing. All others get the green Led images.
                if ((tag.WriteTag) && (node.Category == Categories.DIGITAL))
                {
                    icon.BackgroundImageURL = @"Interruttori\Manopola Disabilitata.bmp";
                    icon.TrueImage = @"Interruttori\Manopola ON.bmp";
                    icon.FalseImage = @"Interruttori\Manopola OFF.bmp";
                }
                else
                    if (node.Category == Categories.ALARM)
                    {
                        icon.BackgroundImageURL = @"Led\Led Disabilitato.bmp";
                        icon.TrueImage = @"Led\Led Rosso ON.bmp";
                        icon.FalseImage = @"Led\Led Rosso OFF.bmp";
                        tag.Allarm = true;
                        tag.WriteTag = false;
                    }
                    else
                    {
                        icon.BackgroundImageURL = @"Led\Led Disabilitato.bmp";
                        icon.TrueImage = @"Led\Led Verde ON.bmp";
                        icon.FalseImage = @"Led\Led Verde OFF.bmp";
                    }

                icon.TrueText = nd.OneText;
                icon.FalseText = nd.ZeroText;

                newtag = tag;
                newicon = icon;
            }

            if (node is HMIClockNode)
            {
                HMIClockNode nd = (HMIClockNode)node;

                EXPClockTag tag = new EXPClockTag();
                ClockIcon icon = new ClockIcon();

                // Unlike analog and digital tags, clock tags are named with Path rather than
                // PathName and are sampled at least every 1000.
                if (node.Parent != null) tag.GroupName = node.Parent.Path("."); else tag.GroupName = "";
                tag.Name = node.Path(".");
                tag.Description = node.Remark;

                tag.UpdateEvery = Math.Max(nd.SamplingTime, 1000);

                tag.Source = new Source();
                tag.Source.Channel = 5;
                tag.Source.Header = nd.Code;
                // Only the low 24 bits of the address are kept and the span is 8 bytes: Address
                // 0x01000010 gives 0x000010 to 0x000017.
                tag.Source.FromAddress = nd.Address & 0x00FFFFFF;
                tag.Source.ToAddress = (nd.Address + 8 -1)& 0x00FFFFFF;
                tag.WriteTag = ((nd.AccessRights & HMI.AccessRights.WRITEABLE) == HMI.AccessRights.WRITEABLE);

                icon.BackgroundImageURL = @"";
                icon.TrasparentBackground = true;
                icon.Bord = false;
                icon.Name = tag.ShortName;
                icon.Size = new Size(100, 50);
                icon.TextLocation = new Point(5, 5);
                icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
                icon.Description = tag.Description;
                icon.Font = new Font("Arial", 11, FontStyle.Bold);
                icon.Selectable = true;
                icon.SourceTags.Add(tag.Name);
                icon.TrasparentBackground = true;
                icon.Group = tag.GroupName;
                newtag = tag;
                newicon = icon;
            }
        }

        /// <summary>
        /// Builds one composite PID tag from the group's subnodes. Each required subnode is
        /// checked, and if one is missing the method returns with both outputs still null, so the
        /// caller adds nothing. Info must hold at least three characters; '1' in positions 0, 1 and
        /// 2 sets SPSide, Y2Byte and Compensation.
        /// </summary>
        public void ExportSysCNET5_TemplateTagIcon_PID(HMINodeGroup node, out Tag newtag, out Icon newicon)
        {
            newicon = null;
            newtag = null;

            EXPPIDTag tag = new EXPPIDTag();
            PIDIcon icon = new PIDIcon();

            if (node.Parent != null) tag.GroupName = node.Parent.Path("."); else tag.GroupName = "";
            tag.Name = node.Path(".");
            tag.Description = node.Remark;
            tag.Type = PIDTag.PIDType.PID;
            tag.SPSide = (node.Info[0] == '1');
            if (node.Info[1] == '1') tag.Y2Byte = true; else tag.Y2Byte = false;
            if (node.Info[2] == '1') tag.Compensation = true; else tag.Compensation = false;

            // GetSubNode results are cast directly, so a subnode of another node type throws
            // InvalidCastException instead of giving null.
            HMIAnalogNode subnode = (HMIAnalogNode)node.GetSubNode((int)HMIPID.SubNodes.Processo);
            if (subnode == null) return;
            tag.Formula = new Formula(subnode.Formula);
            tag.InvFormula = new Formula(subnode.InvFormula);
            if (tag.Formula.Expression.Trim() == "") tag.Formula.Expression = "Me";
            if (tag.InvFormula.Expression.Trim() == "") tag.InvFormula.Expression = "Me";

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIPID.SubNodes.Processo);
            if (subnode == null) return;
            tag.Buffer1Address = subnode.Address;
            // TLoop is SamplingTime divided by 10 and truncated: 250 gives 25, and 9 gives 0.
            tag.TLoop = subnode.SamplingTime / 10;
            icon.Digits = subnode.Digits;

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIPID.SubNodes.Setpoint);
            if (subnode == null) return;
            tag.Buffer2Address = subnode.Address;
            tag.BitNumber1 = 0;

            HMIDigitalNode subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIPID.SubNodes.AutoMan);
            if (subnode2 == null) return;
            tag.BitNumber2 = (byte)subnode2.Bit;
            tag.Buffer3Address = subnode2.Address;

            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIPID.SubNodes.MonoDuo);
            if (subnode2 == null) return;
            tag.BitNumber3 = (byte)subnode2.Bit;
            tag.Buffer4Address = subnode2.Address;

            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIPID.SubNodes.AutoTune);
            if (subnode2 == null) return;
            tag.BitNumber4 = (byte)subnode2.Bit;
            tag.Buffer5Address = subnode2.Address;

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIPID.SubNodes.Out);
            if (subnode == null) return;
            // The program and work buffers start below their subnodes' addresses: Out at 0x120
            // gives 0x11E, and Work at 0x140 gives 0x13A. The RONOFF builder uses 3 instead of 6
            // for the work offset.
            tag.ProgramBufferAddress = subnode.Address - 2;

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIPID.SubNodes.Work);
            if (subnode == null) return;
            tag.WorkBufferAddress = subnode.Address - 6;

            tag.WriteTag = true;

            tag.Source = new Source();
            tag.Source.Channel = 5;
            // The header comes from the last digital subnode read, AutoTune, which subnode2 still
            // refers to here.
            tag.Source.Header = subnode2.Code;
            tag.Allarm = false;

            icon.BackgroundImageURL = "Pannelli\\Regolatore.bmp";
            // Processo is looked up again for the icon range, which stays in raw units, unlike the
            // analog icon in ExportSysCNET5_TemplateTagIcon.
            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIPID.SubNodes.Processo);
            if (subnode == null) return;
            icon.MinValue = subnode.MinValue;
            icon.MaxValue = subnode.MaxValue;

            icon.Bord = false;
            icon.Name = tag.ShortName;
            icon.Size = new Size(75, 35);
            icon.TextLocation = new Point(20, 10);
            icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            icon.Description = tag.Description;
            icon.Font = new Font("Arial", 9, FontStyle.Bold);
        icon.Selectable = true;
            icon.SourceTags.Add(tag.Name);
            icon.TrasparentBackground = false;
            icon.UM = subnode.EU;
            icon.Format = subnode.CompleteFormat;
            icon.Group = tag.GroupName;

            newtag = tag;
            newicon = icon;
        }

        /// <summary>
        /// Builds the composite on/off program tag from the PO buffer subnode and the Out digital
        /// subnode. A missing PO subnode returns with null outputs. UpdateEvery takes the group's
        /// SamplingTime without the floor that leaf tags get.
        /// </summary>
        public void ExportSysCNET5_TemplateTagIcon_PONOFF(HMINodeGroup node, out Tag newtag, out Icon newicon)
        {
            newicon = null;
            newtag = null;

            EXPOnOffProgramTag tag = new EXPOnOffProgramTag();
            OnOffProgramIcon icon = new OnOffProgramIcon();

            if (node.Parent != null) tag.GroupName = node.Parent.Path("."); else tag.GroupName = "";
            tag.Name = node.Path(".");
            tag.Description = node.Remark;
            tag.UpdateEvery = node.SamplingTime;

            tag.WriteTag = true;
 
            HMIBufferNode subnode2 = (HMIBufferNode)node.GetSubNode((int)HMIPONOFF.SubNodes.PO);
            if (subnode2 == null) return;
            tag.ProgramBufferAddress = subnode2.Address;

            HMIDigitalNode subnode = (HMIDigitalNode)node.GetSubNode((int)HMIPONOFF.SubNodes.Out);
            tag.Buffer1Address = subnode.Address;
            tag.OutputBit = Convert.ToByte(subnode.Bit);

            tag.Source = new Source();
            tag.Source.Channel = 5;
            tag.Source.Header = subnode.Code;
            tag.Allarm = false;

            // An Info[0] of '1' selects CONTINUOUS, and anything else selects NO_SCALED; Info must
            // not be empty.
            if (node.Info[0] == '1') tag.Mode = OnOffProgramTag.ProgramMode.CONTINUOUS; else tag.Mode = OnOffProgramTag.ProgramMode.NO_SCALED;

            icon.BackgroundImageURL = "Pannelli\\Programma On Off Disabilitato.bmp";
            icon.TrueImage = "Pannelli\\Programma On Off ON.bmp";
            icon.FalseImage = "Pannelli\\Programma On Off OFF.bmp";
            icon.Bord = false;
            icon.Name = tag.ShortName;
            icon.Size = new Size(45, 35);
            icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            icon.Description = tag.Description;
            icon.Font = new Font("Arial", 9, FontStyle.Bold);
            icon.Selectable = true;
            icon.SourceTags.Add(tag.Name);
            icon.TrasparentBackground = false;
            icon.Group = tag.GroupName;

            newtag = tag;
            newicon = icon;
        }

        /// <summary>
        /// Follows the same pattern as the PID builder: a missing required subnode returns early
        /// with null outputs. SetpointH is required, while the L, HH and LL setpoints are optional.
        /// </summary>
        public void ExportSysCNET5_TemplateTagIcon_RONOFF(HMINodeGroup node, out Tag newtag, out Icon newicon)
        {
            newicon = null;
            newtag = null;

            EXPRegOnOffTag tag = new EXPRegOnOffTag();
            RegOnOffIcon icon = new RegOnOffIcon();

            if (node.Parent != null) tag.GroupName = node.Parent.Path("."); else tag.GroupName = "";
            tag.SPSide = (node.Info[0] == '1');
            tag.Name = node.Path(".");
            tag.Description = node.Remark;
            tag.UpdateEvery = node.SamplingTime;

            HMIAnalogNode subnode = (HMIAnalogNode)node.GetSubNode((int)HMIRONOFF.SubNodes.Processo);
            if (subnode == null) return;
            tag.Formula = new Formula(subnode.Formula);
            tag.InvFormula = new Formula(subnode.InvFormula);
            if (tag.Formula.Expression.Trim() == "") tag.Formula.Expression = "Me";
            if (tag.InvFormula.Expression.Trim() == "") tag.InvFormula.Expression = "Me";

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIRONOFF.SubNodes.Processo);
            if (subnode == null) return;
            tag.Buffer1Address = subnode.Address;
            icon.Digits = subnode.Digits;

            // Type ends up as the last present setpoint in the order H, L, HH, LL: with H and HH
            // present it is TYPE_HH, and with all four it is TYPE_LL. Each optional setpoint that
            // is present also fills its own buffer address and bit.
            HMIDigitalNode subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.SetpointH);
            if (subnode2 == null) return;
            tag.Type = RegOnOffTag.RegType.TYPE_H;
            tag.Buffer2Address = subnode2.Address;
            tag.BitNumber1 = Convert.ToByte(subnode2.Bit);

            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.SetpointL);
            if (subnode2 != null)
            {
                tag.Type = RegOnOffTag.RegType.TYPE_L;
                tag.Buffer7Address = subnode2.Address;
                tag.BitNumber5 = Convert.ToByte(subnode2.Bit);
            }
            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.SetpointHH);
            if (subnode2 != null)
            {
                tag.Type = RegOnOffTag.RegType.TYPE_HH;
                tag.Buffer8Address = subnode2.Address;
                tag.BitNumber6 = Convert.ToByte(subnode2.Bit);
            }
            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.SetpointLL);
            if (subnode2 != null)
            {
                tag.Type = RegOnOffTag.RegType.TYPE_LL;
                tag.Buffer9Address = subnode2.Address;
                tag.BitNumber7 = Convert.ToByte(subnode2.Bit);
            }

            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.AutoMan);
            if (subnode2 == null) return;
            tag.BitNumber2 = (byte)subnode2.Bit;
            tag.Buffer3Address = subnode2.Address;

            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.MonoDuo);
            if (subnode2 == null) return;
            tag.BitNumber3 = (byte)subnode2.Bit;
            tag.Buffer4Address = subnode2.Address;

            subnode2 = (HMIDigitalNode)node.GetSubNode((int)HMIRONOFF.SubNodes.AutoTune);
            if (subnode2 == null) return;
            tag.BitNumber4 = (byte)subnode2.Bit;
            tag.Buffer5Address = subnode2.Address;

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIRONOFF.SubNodes.Out);
            if (subnode == null) return;
            tag.ProgramBufferAddress = subnode.Address - 2;

            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIRONOFF.SubNodes.Work);
            if (subnode == null) return;
            // The work buffer starts 3 below the Work subnode's address, where the PID builder
            // uses 6.
            tag.WorkBufferAddress = subnode.Address - 3;

            tag.WriteTag = true;

            tag.Source = new Source();
            tag.Source.Channel = 5;
            // As in the PID builder, the header comes from subnode2, which is the AutoTune node at
            // this point.
            tag.Source.Header = subnode2.Code;
            tag.Allarm = false;

            icon.BackgroundImageURL = "Pannelli\\Regolatore ON OFF.bmp";
            subnode = (HMIAnalogNode)node.GetSubNode((int)HMIRONOFF.SubNodes.Processo);
            if (subnode == null) return;
            icon.MinValue = subnode.MinValue;
            icon.MaxValue = subnode.MaxValue;

            icon.Bord = false;
            icon.Name = tag.ShortName;
            icon.Size = new Size(75, 35);
            icon.TextLocation = new Point(20, 10);
            icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            icon.Description = tag.Description;
            icon.Font = new Font("Arial", 9, FontStyle.Bold);
            icon.Selectable = true;
            icon.SourceTags.Add(tag.Name);
            icon.TrasparentBackground = false;
            icon.UM = subnode.EU;
            icon.Format = subnode.CompleteFormat;
            icon.Group = tag.GroupName;

            newtag = tag;
            newicon = icon;
        }
        #endregion

        #region OPCServer
        /// <summary>
        /// Writes a binary database for the given protocol. DRIVER_EZ80PLUS goes to the ez80
        /// export, while DRIVER_MODBUSRTU and DRIVER_IPIC build their own system object with driver
        /// codes 104 and 100. Any other protocol writes nothing. Unlike the ez80 export, these
        /// branches show no message and ignore write errors.
        /// </summary>
        private void ExportOPCServer(Project project, HMINode.Protocols protocol)
        {
            if (protocol == HMINode.Protocols.DRIVER_EZ80PLUS)
            {
                ExportOPCServer(project);
                return;
            }

            if (protocol == HMINode.Protocols.DRIVER_MODBUSRTU)
            {
                QUASAREN.modbussystem system = new QUASAREN.modbussystem();
                system.Name = Name;
                system.Driver = 104;
                ExportOPCServer_Recursive(Root, ref system.Nodes);
                if (ExportFileName != "")
                {                    
                    FileStream fs = null;
                    try
                    {
                        // The file is truncated before serializing, so no bytes of a longer
                        // earlier file remain.
                        fs = new FileStream(project.Path + "\\HMI\\" + ExportFileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                        fs.SetLength(0);
                        BinarySerializer bis = new BinarySerializer();
                        bis.Serialize(fs, system);
                        if (fs != null) fs.Close(); fs = null;
                    }
                    catch { }
               }
            }
            else
                if (protocol == HMINode.Protocols.DRIVER_IPIC)
                {
                    QUASAREN.ipicsystem system = new QUASAREN.ipicsystem();
                    system.Name = Name;
                    system.Driver = 100;
                    ExportOPCServer_Recursive(Root, ref system.Nodes);
                    if (ExportFileName != "")
                    {
                        FileStream fs = null;
                        try
                        {
                            fs = new FileStream(project.Path + "\\HMI\\" + ExportFileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                            fs.SetLength(0);
                            BinarySerializer bis = new BinarySerializer();
                            bis.Serialize(fs, system);
                            if (fs != null) fs.Close(); fs = null;
                        }
                        catch { }
                    }
                }
        }
        /// <summary>
        /// Writes the ez80 system database to the project's HMI folder. When the OPC server is
        /// installed, it also copies the file into App.OPCFolder, overwriting any file already
        /// there. A single message reports success or failure of both steps together.
        /// </summary>
        public void ExportOPCServer(Project project)
        {
            if (ExportFileName == "" && ExportFileName1 == "")
            {
                MessageBox.Show(App.Resources.GetString("MESSAGE_OPCSERVER_FILEMISSING"), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            QUASAREN.ez80system system = new QUASAREN.ez80system();
            system.Name = Name;

            // The driver code is 102 when the project holds any StandAlonePLC, and 103 otherwise.
            bool opc = false;
            foreach (object plc in project.PLCs)
                if (plc is StandAlonePLC)
                {
                    opc = true;
                    break;
                }
            if (opc) system.Driver = 102;
            else system.Driver = 103;

            ExportOPCServer_Recursive(Root, ref  system.Nodes);

            if (ExportFileName != "")
            {
                FileStream fsout = null;
                try
                {
                    fsout = new FileStream(project.Path + "\\HMI\\" + ExportFileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                    fsout.SetLength(0);
                    BinarySerializer bis = new BinarySerializer();
                    bis.Serialize(fsout, system);
                    if (fsout != null) fsout.Close(); fsout = null;

                    // The copy runs after the output stream is closed, so the file is complete
                    // when it is copied.
                    if (App.OPCInstalled == true)
                    {
                        string filename = App.OPCFolder + "\\" + ExportFileName;
                        FileInfo fi = new FileInfo(filename);
                        if (fi.Exists)
                        {
                            System.IO.File.Copy(project.Path + "\\HMI\\" + ExportFileName, filename, true);
                        }
                        else
                        {
                                System.IO.File.Copy(project.Path + "\\HMI\\" + ExportFileName, filename, true);
                        }
                    }
                    MessageBox.Show(App.Resources.GetString("MESSAGE_OPCSERVER_EXPORTED"), "OPC Server", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch
                {
                    MessageBox.Show(App.Resources.GetString("MESSAGE_OPCSERVER_CANNOTEXPORT"), "CalvoRix NET", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    if (fsout != null) fsout.Close();
                }
            }
        }
        
        
        /// <summary>
        /// Mirrors the exported tree into nested lists. Each group becomes an NMSnode of Type 0
        /// whose Nodes list receives its children, and each leaf becomes an analog, digital, time
        /// or buffer entry of Type 1. Nodes with Export false are skipped with their subtrees, as
        /// are leaves of any other type.
        /// </summary>
        public void ExportOPCServer_Recursive(HMINodeGroup group, ref ArrayList nodes)
        {
            foreach (HMINode node in group.Nodes)
            {
                if (node.Export)
                {
                    if (node is HMINodeGroup)
                    {
                        NMSnode nn = new NMSnode();
                        nn.Name = node.Name;
                        nn.Type = 0;
                        nodes.Add(nn);
                        ExportOPCServer_Recursive((HMINodeGroup)node, ref nn.Nodes);
                    }
                    else
                        if (node is HMIAnalogNode) nodes.Add(FillOPCAnalogTagNode((HMIAnalogNode)node));
                        else
                            if (node is HMIDigitalNode) nodes.Add(FillOPCDigitalTagNode((HMIDigitalNode)node));
                            else
                                if (node is HMIClockNode) nodes.Add(FillOPCClockTagNode((HMIClockNode)node));
                                else
                                    if (node is HMIBufferNode) nodes.Add(FillOPCBufferTagNode((HMIBufferNode)node));
                }
            }
        }
        
        /// <summary>
        /// Copies the node's fields into an NMSanalog. Address, code and sampling time are cast to
        /// smaller unsigned types, so out-of-range values wrap: a SamplingTime of 70000 becomes
        /// 4464.
        /// </summary>
        private QUASAREN.NMSanalog FillOPCAnalogTagNode(HMIAnalogNode node)
        {
            QUASAREN.NMSanalog nn = new QUASAREN.NMSanalog();
            nn.Name = node.Name;
            nn.Description = node.Remark;
            nn.Address = (uint)node.Address;
            nn.AccessRights = (uint)node.AccessRights;
            nn.Code = (ushort)node.Code;
            nn.Formula = node.Formula;
            nn.FormulaInv = node.InvFormula;
            // With a formula, the stored limits are the formula applied to the raw limits; without
            // one, the raw limits are stored. Unlike the template icon, the no-formula case uses
            // the node's own limits, not the pin type's.
            if (node.Formula != "")
            {
                Parser.ClearVariables();
                Parser.AddVariable("Me", 0);
                Parser.SetVariableValue("Me", node.MinValue);
                nn.MinValue = Parser.Evaluate(node.Formula);
                Parser.SetVariableValue("Me", node.MaxValue);
                nn.MaxValue = Parser.Evaluate(node.Formula);
            }
            else
            {
                nn.MinValue = node.MinValue;
                nn.MaxValue = node.MaxValue;
            }
            nn.Deadband = (float)node.Deadband;
            nn.EUUnits = node.EU;
            nn.SamplingTime = (ushort)node.SamplingTime;
            // AnalogDataType comes from the canonical type and Len from the native type, each
            // through Pin's tables indexed by the enum value.
            nn.AnalogDataType = (ushort)Pin.VariantTypes[(int)node.CanonicalType];
            nn.Len = (ushort)Pin.TypeLen[(int)node.Type];
            nn.Type = 1;

            nn.Format = node.FormatC;
            // Signed code: 1 when Pin.IsSignedType holds, which is checked first. Otherwise it is
            // 2 for SS_Signed64, 3 for SS_Unsigned64 and 0 for the rest.
            if (Pin.IsSignedType(node.Type ))
                nn.Signed = 1;
            else
                if (node.Type == Pin.Types.SS_Signed64)
                    nn.Signed = 2;
                else
                    if (node.Type == Pin.Types.SS_Unsigned64)
                        nn.Signed = 3;
                    else
                        nn.Signed = 0;
            return nn;
        }

        private QUASAREN.NMSdigital FillOPCDigitalTagNode(HMIDigitalNode node)
        {
            QUASAREN.NMSdigital nn = new QUASAREN.NMSdigital();
            nn.Name = node.Name;
            nn.Description = node.Remark;
            nn.Address = (uint)node.Address;
            nn.AccessRights = (uint)node.AccessRights;
            nn.Code = (ushort)node.Code;
            // Mask has only the node's bit set: Bit 3 gives 0x8. EUInfo gets ZeroText then
            // OneText, so indexes 0 and 1 follow the bit's state.
            nn.Mask = (uint)(1 << node.Bit);
            nn.EUInfo.Clear();
            nn.EUInfo.Add(node.ZeroText);
            nn.EUInfo.Add(node.OneText);
            nn.SamplingTime = (ushort)node.SamplingTime;
            // Canonical type and length are the same fixed values for every digital entry.
            nn.CanonicalDataType = 17;
            nn.Len = 1;
            nn.Type = 1;
            return nn;
        }

        private QUASAREN.NMStime FillOPCClockTagNode(HMIClockNode node)
        {
            QUASAREN.NMStime nn = new QUASAREN.NMStime();
            nn.Name = node.Name;
            nn.Description = node.Remark;
            nn.Address = (uint)node.Address;
            nn.AccessRights = (uint)node.AccessRights;
            nn.Code = (ushort)node.Code;
            nn.SamplingTime = (ushort)node.SamplingTime;
            nn.CanonicalDataType = (ushort)Pin.VariantTypes[(int)node.CanonicalType];
            // A clock entry always spans 8 bytes, the same span as the template clock tag.
            nn.Len = 8;
            nn.Type = 1;
            return nn;
        }

        private QUASAREN.NMSbuffer FillOPCBufferTagNode(HMIBufferNode node)
        {
            QUASAREN.NMSbuffer nn = new QUASAREN.NMSbuffer();
            nn.Name = node.Name;
            nn.Description = node.Remark;
            nn.Address = (uint)node.Address;
            nn.AccessRights = (uint)node.AccessRights;
            nn.Code = (ushort)node.Code;
            nn.SamplingTime = (ushort)node.SamplingTime;
            // Buffers take a fixed canonical type code and keep their own Len.
            nn.CanonicalDataType = 8209;
            nn.Len = (ushort)node.Len;
            nn.Type = 1;
            return nn;
        }
        #endregion
        

        /// <summary>
        /// Returns str unless it is empty, in which case it returns strname with underscores turned
        /// into spaces: ("Set_Point", "") gives "Set Point".
        /// </summary>
        public static string CreateDisplayString(string strname, string str, HMINode.DisplayViewTypes parentviewtype)
        {
            if (str == "")
                return strname.Replace("_", " ");
            return str;
        }
        #region ICloneable Members
        /// <summary>
        /// Makes a deep copy by serializing this HMI into memory and reading it back, then
        /// restoring each node's Parent link in the copy.
        /// </summary>
        public virtual object Clone()
        {
            MemoryStream ms = new MemoryStream();
            BinarySerializer bf = new BinarySerializer();
            bf.Serialize(ms, this);
            ms.Position = 0;
            HMI clone = (HMI)bf.Deserialize(ms);
            CompleteDeserializeRecursive(clone.Root);
            ms.Close();
            return clone;
        }

        /// <summary>
        /// Sets Parent on every node below node to its containing group; node itself gets no parent
        /// here. For THIRD_PART exports, it also copies Root.Protocol onto every node, so the whole
        /// tree uses one protocol.
        /// </summary>
        public void CompleteDeserializeRecursive(HMINodeGroup node)
        {
            foreach (HMINode n in node.Nodes)
            {
                n.Parent = node;
                if (ExportType == ExportTypes.THIRD_PART) n.Protocol = Root.Protocol;
                if (n is HMINodeGroup) CompleteDeserializeRecursive((HMINodeGroup)n);
            }

        }
        #endregion


        /// <summary>
        /// Returns the first leaf in depth-first order whose OPCPath(Name) equals opcitemid, or
        /// null when none does. Groups are searched through but never returned.
        /// </summary>
        internal HMINode GetItemByOPCName(string opcitemid)
        {
            HMINode node = null;
            LookPath(opcitemid, Root.Nodes, ref node);
            return node;
        }

        private void LookPath(string path, ArrayList nodes, ref HMINode matchnode)
        {
            foreach (HMINode nd in nodes)
            {
                if (nd is HMINodeGroup)
                    LookPath(path, (nd as HMINodeGroup).Nodes, ref matchnode);
                else
                    if (nd.OPCPath(Name) == path)
                    {
                        matchnode = nd;
                        break;
                    }
                // Stops the outer loops as soon as a nested call has found a match.
                if (matchnode != null) break;
            }
        }

        /// <summary>
        /// Adds an OPC .NET element for every leaf of the tree to newnamespace.Items, starting with
        /// channel and letting groups switch the channel for their subtree. Unlike the other
        /// exports, this walk does not look at the Export flag.
        /// </summary>
        internal void ConvertToNetOPC(string channel, ref OPCNetNamespace newnamespace, string[] channelsname)
        {
            OPCNetRecursive(Root, ref newnamespace, channel, ref channelsname);
        }

        private void OPCNetRecursive(HMINode parentnode, ref OPCNetNamespace ns, string channel, ref string[] channelsname)
        {
            foreach (HMINode node in (parentnode as HMINodeGroup).Nodes)
                if (node is HMINodeGroup)
                {
                    string channelid = channel;
                    // A group with DefaultChannelForGroup above 0 takes that entry from
                    // channelsname: with {"A","B","C"} and 2 it gets "C", and with 5 or a null
                    // entry it gets "CHX_UNKNOWN". With 0, or when no names are given, it inherits
                    // its parent's channel. The choice applies only to that group's subtree.
                    if (((node as HMINodeGroup).DefaultChannelForGroup > 0) && (channelsname != null))
                    {
                        int channelnumber = (node as HMINodeGroup).DefaultChannelForGroup;
                        if ((channelnumber < channelsname.Length) && (channelsname[channelnumber] != null))
                            channelid = string.Format("{0}", channelsname[channelnumber]);
                        else
                            channelid = "CHX_UNKNOWN";
                    }
                    OPCNetRecursive(node, ref ns, channelid, ref channelsname);
                }
                else
                {
                    // Unsupported leaf types give null and are left out of the namespace.
                    OPCNetElement el = ConvertToOPCNetElement(node, channel);
                    if (el != null)
                        ns.Items.Add(el);
                }
        }

        /// <summary>
        /// Maps the node protocol to the OPC .NET protocol; any protocol not listed falls back to
        /// EZ80_MODBUS.
        /// </summary>
        private Protocols ConvertProtocol(HMINode.Protocols protocol)
        {
            if (protocol == HMINode.Protocols.DRIVER_EZ80) return Protocols.EZ80_MODBUS;
            if (protocol == HMINode.Protocols.DRIVER_EZ80PLUS) return Protocols.EZ80_MODBUS_PLUS;
            if (protocol == HMINode.Protocols.DRIVER_IPIC) return Protocols.IPIC_DRIVER;
            if (protocol == HMINode.Protocols.DRIVER_MODULO) return Protocols.MODULO_DRIVER;
            if (protocol == HMINode.Protocols.DRIVER_MODBUSRTU) return Protocols.MODBUS_RTU;
            if (protocol == HMINode.Protocols.DRIVER_MODBUSTCP) return Protocols.MODBUS_TCP;
            if (protocol == HMINode.Protocols.DRIVER_SELRIVOOVERIP) return Protocols.SELRIVO_OVERIP;
            if (protocol == HMINode.Protocols.DRIVER_SELRIVOOVERSERIAL) return Protocols.SELRIVO_SERIAL;
            return Protocols.EZ80_MODBUS;
        }

        /// <summary>
        /// Maps a pin type to its OPC .NET type code, giving ANYTYPE for any type not listed. It
        /// uses the same table as the static ConvertFromPinType.
        /// </summary>
        private OPCNetTypeCode ConvertType(Pin.Types type)
        {
            switch (type)
            {
                case Pin.Types.BOOL:
                    return OPCNetTypeCode.VT_BOOL;
                case Pin.Types.STRING:
                    return OPCNetTypeCode.VT_BSTR;
                case Pin.Types.BYTE:
                    return OPCNetTypeCode.VT_UI1;
                case Pin.Types.SBYTE:
                    return OPCNetTypeCode.VT_I1;
                case Pin.Types.SS_Signed:
                    return OPCNetTypeCode.VT_I2;
                case Pin.Types.SS_Unsigned:
                    return OPCNetTypeCode.VT_UI2;
                case Pin.Types.IL_Signed:
                    return OPCNetTypeCode.VT_IL;
                case Pin.Types.IL_Unsigned:
                    return OPCNetTypeCode.VT_UIL;
                case Pin.Types.SL_Signed:
                    return OPCNetTypeCode.VT_I4;
                case Pin.Types.SL_Unsigned:
                    return OPCNetTypeCode.VT_UI4;
                case Pin.Types.SS_Signed64:
                    return OPCNetTypeCode.VT_I8;
                case Pin.Types.SS_Unsigned64:
                    return OPCNetTypeCode.VT_UI8;
                case Pin.Types.REAL:
                    return OPCNetTypeCode.VT_R4;
                case Pin.Types.BUFFER:
                    return OPCNetTypeCode.VT_BUFFER;
            }
            return OPCNetTypeCode.ANYTYPE;
        }

        /// <summary>
        /// Static version of ConvertType; the two tables have to match for the namespace and other
        /// callers to agree.
        /// </summary>
        public static OPCNetTypeCode ConvertFromPinType(Pin.Types type)
        {
            switch (type)
            {
                case Pin.Types.BOOL:
                    return OPCNetTypeCode.VT_BOOL;
                case Pin.Types.STRING:
                    return OPCNetTypeCode.VT_BSTR;
                case Pin.Types.BYTE:
                    return OPCNetTypeCode.VT_UI1;
                case Pin.Types.SBYTE:
                    return OPCNetTypeCode.VT_I1;
                case Pin.Types.SS_Signed:
                    return OPCNetTypeCode.VT_I2;
                case Pin.Types.SS_Unsigned:
                    return OPCNetTypeCode.VT_UI2;
                case Pin.Types.IL_Signed:
                    return OPCNetTypeCode.VT_IL;
                case Pin.Types.IL_Unsigned:
                    return OPCNetTypeCode.VT_UIL;
                case Pin.Types.SL_Signed:
                    return OPCNetTypeCode.VT_I4;
                case Pin.Types.SL_Unsigned:
                    return OPCNetTypeCode.VT_UI4;
                case Pin.Types.SS_Signed64:
                    return OPCNetTypeCode.VT_I8;
                case Pin.Types.SS_Unsigned64:
                    return OPCNetTypeCode.VT_UI8;
                case Pin.Types.REAL:
                    return OPCNetTypeCode.VT_R4;
                case Pin.Types.BUFFER:
                    return OPCNetTypeCode.VT_BUFFER;
            }
            return OPCNetTypeCode.ANYTYPE;
        }

        /// <summary>
        /// Builds an element by leaf type, with the fields common to all four types. Only analog
        /// elements carry native type, formulas, limits, units and format, and only digital ones
        /// carry bit and state texts. Any other node type returns null.
        /// </summary>
        private OPCNetElement ConvertToOPCNetElement(HMINode node, string channelID)
        {
            if (node is HMIAnalogNode)
            {
                OPCNetAnalogElement opcelem = new OPCNetAnalogElement();
                HMIAnalogNode anode = (HMIAnalogNode)node;
                // ItemID is the node's OPC path under the channel that OPCNetRecursive chose for
                // its group.
                opcelem.ItemID = anode.OPCPath(channelID);
                opcelem.Len = anode.Len;
                // Code is narrowed to a byte, and Address becomes at least six uppercase hex
                // digits: 4660 gives "001234", and an address above 0xFFFFFF gives more digits.
                opcelem.Node = (byte)anode.Code;
                opcelem.Address = string.Format("{0:X6}", anode.Address);
                opcelem.Protocol = ConvertProtocol(anode.Protocol);
                opcelem.UpdateRate = anode.SamplingTime;
                opcelem.CanonicalDataType = ConvertType( anode.CanonicalType);
                opcelem.NativeDataType = ConvertType(anode.Type);
                // Writable only when the rights are exactly READWRITE (3). WRITEABLE alone (2) or
                // READWRITE plus EXECUTABLE (7) both give a read-only item.
                opcelem.Readonly = anode.AccessRights != (AccessRights.READABLE | AccessRights.WRITEABLE);
                opcelem.Description = anode.Remark;
                opcelem.Formula = anode.Formula;
                opcelem.InvFormula = anode.InvFormula;
                opcelem.Min = anode.MinValue;
                opcelem.Max = anode.MaxValue;
                opcelem.UM = anode.EU;
                opcelem.Format = anode.Format;
                opcelem.ProtocolFlags = anode.ProtocolFlags;
                return opcelem;
            }
            if (node is HMIDigitalNode)
            {
                OPCNetDigitalElement opcelem = new OPCNetDigitalElement();
                HMIDigitalNode dnode = (HMIDigitalNode)node;
                opcelem.ItemID = dnode.OPCPath(channelID);
                opcelem.Len = dnode.Len;
                opcelem.Node = (byte)dnode.Code;
                opcelem.Address = string.Format("{0:X6}", dnode.Address);
                opcelem.Protocol = ConvertProtocol(dnode.Protocol);
                opcelem.UpdateRate = dnode.SamplingTime;
                opcelem.CanonicalDataType = ConvertType(dnode.CanonicalType);
                opcelem.Readonly = dnode.AccessRights != (AccessRights.READABLE | AccessRights.WRITEABLE);
                opcelem.Description = dnode.Remark;
                opcelem.Bit = dnode.Bit;
                opcelem.OneText = dnode.OneText;
                opcelem.ZeroText = dnode.ZeroText;
                opcelem.ProtocolFlags = dnode.ProtocolFlags;
                return opcelem;
            }
            if (node is HMIBufferNode)
            {
                OPCNetBufferElement opcelem = new OPCNetBufferElement();
                HMIBufferNode bnode = (HMIBufferNode)node;
                opcelem.ItemID = bnode.OPCPath(channelID);
                opcelem.Len = bnode.Len;
                opcelem.Node = (byte)bnode.Code;
                opcelem.Address = string.Format("{0:X6}", bnode.Address);
                opcelem.Protocol = ConvertProtocol(bnode.Protocol);
                opcelem.UpdateRate = bnode.SamplingTime;
                opcelem.CanonicalDataType = ConvertType(bnode.CanonicalType);
                opcelem.Readonly = bnode.AccessRights != (AccessRights.READABLE | AccessRights.WRITEABLE);
                opcelem.ProtocolFlags = bnode.ProtocolFlags;
                opcelem.Description = bnode.Remark;
                return opcelem;
            }
            if (node is HMIClockNode)
            {
                OPCNetDateTimeElement opcelem = new OPCNetDateTimeElement();
                HMIClockNode cnode = (HMIClockNode)node;
                opcelem.ItemID = cnode.OPCPath(channelID);
                opcelem.Len = cnode.Len;
                opcelem.Node = (byte)cnode.Code;
                opcelem.Address = string.Format("{0:X6}", cnode.Address);
                opcelem.Protocol = ConvertProtocol(cnode.Protocol);
                opcelem.UpdateRate = cnode.SamplingTime;
                opcelem.CanonicalDataType = ConvertType(cnode.CanonicalType);
                opcelem.Readonly = cnode.AccessRights != (AccessRights.READABLE | AccessRights.WRITEABLE);
                opcelem.ProtocolFlags = cnode.ProtocolFlags;
                opcelem.Description = cnode.Remark;
                return opcelem;
            }
            return null;
        }

    }
}
