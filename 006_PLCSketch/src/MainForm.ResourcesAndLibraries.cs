/*
 * Fills the form's resource, favourites and library tree views from the current PLC and from
 * folders under the documents path. LoadResources turns each board channel that has a matching
 * variable, and each program, global and exchange variable, into a Diagram holding one block,
 * wraps it in a ModuleNode, and gives the node the diagram's image index. The library loaders each
 * clear trwLibrary, store a copy-source tag in m_compatiblecopysource, reset m_usernode, and load
 * chosen subfolders through the three-argument LoadLibrary overload. They then sort the tree and
 * put a "Testo" text entry at the top. The favourites loaders and LoadResources both clear and
 * refill trwFavourites, so whichever runs last decides what that tree shows. GetImageVariable maps
 * a pin data type to the image index used for variable nodes.
 */
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Rebuilds trwResources from the board channels of m_currentplc, then rebuilds
        /// trwFavourites from variables. Each entry is a Diagram holding one block whose first pin
        /// carries the variable's Address and Len and is marked Allocated. The tree node only shows
        /// and carries that diagram. The eight board loops differ only in the channel collection,
        /// pin name and type, block class, Identifier and image.
        /// </summary>
        public void LoadResources()
        {
            // When there is no PLC, the else branch at the end clears both trees, so no stale
            // entries are left from an earlier PLC.
            if (m_currentplc != null)
            {
                trwResources.Nodes.Clear();
                // These locals are declared once and assigned fresh objects on each pass of every
                // loop. No diagram, pin list or block is shared between two tree nodes.
                ModuleNode treenode;
                Diagram diagram;
                ArrayList pins;
                IOBlock block;
                VariableBlock block2;

                // Analog input channels. A channel whose name has no matching PLC variable is
                // skipped without comment, so the tree lists only channels backed by a variable.
                foreach (ADC adc in m_currentplc.Boards.ADCs)
                {
                    Variable variable = m_currentplc.GetVariableByName(adc.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        // The label is the channel name plus the variable's remark in parentheses.
                        // For example, channel "A1" with remark "Temp" gives "A1(Temp)". An empty
                        // remark still gives "A1()", because this loop has no empty-remark check.
                        diagram.Name = adc.Name + "(" + variable.Remark + ")";
                        string s = "??";
                        pins = new ArrayList();
                        // Input-side channels (ADC, DI, XI, XDI) get a pin named "Y", created with
                        // true and the range 0 to 999. Output-side channels get pin "X", created
                        // with false and 0 to 0.
                        pins.Add(new Pin("Y", Pin.Types.DINT, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.IOBlock(s, pins);
                        diagram.ImageIndex = 20;
                        block.Name = variable.Name;
                        // Identifiers 2000 to 2003 mark ADC, DAC, DI and DO blocks. The XI, XO,
                        // XDI and XDO loops reuse the same four values in the same order.
                        block.Identifier = 2000;
                        block.VariableID = variable.ID;
                        // The pin is reached through block.Pins[0], which is the one pin placed in
                        // the list above. The cast is needed because Pins is read as untyped
                        // objects.
                        diagram.AddBlock(block);
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        // Board channels are always marked non-local, the same as global variables
                        // further down.
                        block.Local = false;
                        block.Remark = variable.Remark;
                        // Node image and selected image both copy the diagram's ImageIndex, so the
                        // icon stays the same when the node is selected.
                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // Analog output channels. The pin type here is USINT, while the ADC loop uses
                // DINT. The Identifier is 2001 and the image is 21.
                foreach (DAC dac in m_currentplc.Boards.DACs)
                {
                    Variable variable = m_currentplc.GetVariableByName(dac.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        diagram.Name = dac.Name + "(" + variable.Remark + ")";
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("X", Pin.Types.USINT, false, 0, 0, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.IOBlock(s, pins);
                        diagram.AddBlock(block);
                        diagram.ImageIndex = 21;
                        block.Name = variable.Name;
                        block.Identifier = 2001;
                        block.VariableID = variable.ID;
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;

                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // Digital input channels, with a BOOL "Y" pin, Identifier 2002 and image 22.
                foreach (DI di in m_currentplc.Boards.DIs)
                {
                    Variable variable = m_currentplc.GetVariableByName(di.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        diagram.Name = di.Name + "(" + variable.Remark + ")";
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("Y", Pin.Types.BOOL, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.IOBlock(s, pins);
                        diagram.AddBlock(block);
                        diagram.ImageIndex = 22;
                        block.Name = variable.Name;
                        block.Identifier = 2002;
                        block.VariableID = variable.ID;
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;

                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // Digital output channels, with a BOOL "X" pin, Identifier 2003 and image 34.
                foreach (DO dio in m_currentplc.Boards.DOs)
                {
                    Variable variable = m_currentplc.GetVariableByName(dio.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        diagram.Name = dio.Name + "(" + variable.Remark + ")";
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("X", Pin.Types.BOOL, false, 0, 0, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.IOBlock(s, pins);
                        diagram.AddBlock(block);
                        diagram.ImageIndex = 34;
                        block.Name = variable.Name;
                        block.Identifier = 2003;
                        block.VariableID = variable.ID;
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;

                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // The XI, XO, XDI and XDO loops build XIOBlock instead of IOBlock and use images
                // 48 to 51.
                foreach (XI xi in m_currentplc.Boards.XIs)
                {
                    Variable variable = m_currentplc.GetVariableByName(xi.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        // Unlike the four loops above, these four label the diagram with the bare
                        // channel name and leave the remark out. The remark still reaches
                        // block.Remark.
                        diagram.Name = xi.Name;
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("Y", Pin.Types.DINT, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.XIOBlock(s, pins);
                        diagram.ImageIndex = 48;
                        block.Name = variable.Name;
                        block.Identifier = 2000;
                        block.VariableID = variable.ID;
                        diagram.AddBlock(block);
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;
                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // XO channels use a DINT "X" pin and Identifier 2001.
                foreach (XO xo in m_currentplc.Boards.XOs)
                {
                    Variable variable = m_currentplc.GetVariableByName(xo.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        diagram.Name = xo.Name;
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("X", Pin.Types.DINT, false, 0, 0, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.XIOBlock(s, pins);
                        diagram.ImageIndex = 49;
                        block.Name = variable.Name;
                        block.Identifier = 2001;
                        block.VariableID = variable.ID;
                        diagram.AddBlock(block);
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;

                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // XDI channels use a BOOL "Y" pin and Identifier 2002.
                foreach (XDI xdi in m_currentplc.Boards.XDIs)
                {
                    Variable variable = m_currentplc.GetVariableByName(xdi.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        diagram.Name = xdi.Name;
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("Y", Pin.Types.BOOL, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.XIOBlock(s, pins);
                        diagram.AddBlock(block);
                        diagram.ImageIndex = 50;
                        block.Name = variable.Name;
                        block.Identifier = 2002;
                        block.VariableID = variable.ID;
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;

                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // XDO channels use a BOOL "X" pin and Identifier 2003.
                foreach (XDO xdio in m_currentplc.Boards.XDOs)
                {
                    Variable variable = m_currentplc.GetVariableByName(xdio.Name);

                    if (variable != null)
                    {
                        diagram = new Diagram();
                        diagram.Name = xdio.Name;
                        string s = "??";
                        pins = new ArrayList();
                        pins.Add(new Pin("X", Pin.Types.BOOL, false, 0, 0, Pin.PinType.LEFT));	// variable to generate
                        block = new PLCSketch.XIOBlock(s, pins);
                        diagram.AddBlock(block);
                        diagram.ImageIndex = 51;
                        block.Name = variable.Name;
                        block.Identifier = 2003;
                        block.VariableID = variable.ID;
                        ((Pin)block.Pins[0]).Address = variable.Address;
                        ((Pin)block.Pins[0]).Len = variable.Len;
                        ((Pin)block.Pins[0]).Allocated = true;
                        block.Local = false;
                        block.Remark = variable.Remark;

                        treenode = new ModuleNode(diagram);
                        treenode.ImageIndex = diagram.ImageIndex;
                        treenode.SelectedImageIndex = diagram.ImageIndex;
                        this.trwResources.Nodes.Add(treenode);
                    }
                }

                // Favourites are cleared even when the project or PLC check below fails, and in
                // that case the tree is left empty.
                trwFavourites.Nodes.Clear();

                // The favourites are filled in a fixed order: local program variables, then
                // globals, then exchange TX and RX variables. Nodes appear in the tree in that
                // order.
                if (App.CurrentProject != null && CurrentPLC != null)
                {
                    //programVariable
                    if (trwExplorer.SelectedNode is ProgramNode)
                    {
                        // Local variables are listed only while the explorer's selected node is a
                        // ProgramNode, and they are read from that node's Tag. Selecting something
                        // else and reloading drops them.
                        foreach (Variable variable in ((ProgramNode)trwExplorer.SelectedNode).Tag.Variables)
                        {
                            // CONTEXT variables are never listed, either here or among the
                            // globals.
                            if (variable.MemoryType != Variable.MemoryTypes.CONTEXT)
                            {
                                diagram = new Diagram();
                                // Local entries are prefixed "L:", and the remark is appended only
                                // when it is non-empty. For example, "Count" with remark "Pieces"
                                // gives "L:Count(Pieces)", and with no remark it gives "L:Count".
                                if (variable.Remark != "")
                                    diagram.Name = "L:"+variable.Name +"("+variable.Remark+")";
                                else
                                    diagram.Name = "L:"+variable.Name;
                                string s = "??";
                                pins = new ArrayList();
                                pins.Add(new Pin("Y", variable.Type, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                                block2 = new PLCSketch.VariableBlock(s, pins);
                                diagram.AddBlock(block2);
                                diagram.ImageIndex = this.GetImageVariable(variable.Type);
                                block2.Name = variable.Name;
                                // NOTVOLATILE maps to 1001. VOLATILE and every other memory type
                                // map to 1000, so the last two branches give the same result.
                                if (variable.MemoryType == Variable.MemoryTypes.NOTVOLATILE)
                                    block2.Identifier = 1001;
                                else if (variable.MemoryType == Variable.MemoryTypes.VOLATILE)
                                    block2.Identifier = 1000;
                                else block2.Identifier = 1000;
                                // Local is true only for these program variables. Every other
                                // block built in this method has Local set to false.
                                block2.Local = true;
                                block2.VariableID = variable.ID;
                                ((Pin)block2.Pins[0]).Address = variable.Address;
                                ((Pin)block2.Pins[0]).Len = variable.Len;
                                ((Pin)block2.Pins[0]).Allocated = true;
                                ((Pin)block2.Pins[0]).HaveToConnect = false;
                                ((Pin)block2.Pins[0]).FixAllocation = true;
                                block2.Remark = variable.Remark;

                                treenode = new ModuleNode(diagram);
                                treenode.ImageIndex = diagram.ImageIndex;
                                treenode.SelectedImageIndex = diagram.ImageIndex;
                                this.trwFavourites.Nodes.Add(treenode);
                            }
                        }
                    }

                    // Global variables of the PLC, prefixed "G:", with the same identifier, pin
                    // and label rules as the local ones.
                    foreach (Variable variable in CurrentPLC.Variables)
                    {
                        if (variable.MemoryType != Variable.MemoryTypes.CONTEXT)
                        {
                            // A global whose name contains "EV." is shown only if it has a remark.
                            // All other non-CONTEXT globals are always shown.
                            if (!variable.Name.Contains("EV.") || (variable.Remark != ""))
                            {
                                diagram = new Diagram();
                                if (variable.Remark != "")
                                    diagram.Name = "G:" + variable.Name + "(" + variable.Remark + ")";
                                else
                                    diagram.Name = "G:" + variable.Name;
                                string s = "??";
                                pins = new ArrayList();
                                pins.Add(new Pin("Y", variable.Type, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                                block2 = new VariableBlock(s, pins);
                                diagram.AddBlock(block2);
                                // The image comes from the variable's data type through
                                // GetImageVariable, not from a fixed index as in the board loops.
                                diagram.ImageIndex = this.GetImageVariable(variable.Type);
                                block2.Name = variable.Name;
                                if (variable.MemoryType == Variable.MemoryTypes.NOTVOLATILE)
                                    block2.Identifier = 1001;
                                else if (variable.MemoryType == Variable.MemoryTypes.VOLATILE)
                                    block2.Identifier = 1000;
                                else block2.Identifier = 1000;
                                block2.Local = false;
                                block2.VariableID = variable.ID;
                                ((Pin)block2.Pins[0]).Address = variable.Address;
                                ((Pin)block2.Pins[0]).Len = variable.Len;
                                ((Pin)block2.Pins[0]).Allocated = true;
                                ((Pin)block2.Pins[0]).HaveToConnect = false;
                                ((Pin)block2.Pins[0]).FixAllocation = true;
                                block2.Remark = variable.Remark;

                                treenode = new ModuleNode(diagram);
                                treenode.ImageIndex = diagram.ImageIndex;
                                treenode.SelectedImageIndex = diagram.ImageIndex;
                                this.trwFavourites.Nodes.Add(treenode);
                            }
                        }
                    }
                 
                   //Xchange!
                    if (CurrentPLC is DDCWce)
                    {
                        // Exchange variables for a DDCWce PLC. TX entries are prefixed "VTX:" and
                        // use an XExchangeIOTXBlock with a "Y" pin created with false and 0 to 0.
                        // All of them get Identifier 1000.
                        foreach (XExchangeIOVariable variable in ((DDCWce)CurrentPLC).TXVariables)
                        {
                            diagram = new Diagram();
                            if (variable.Remark != "")
                                diagram.Name = "VTX:" + variable.Name + "(" + variable.Remark + ")";
                            else
                                diagram.Name = "VTX:" + variable.Name;
                            string s = "??";
                            pins = new ArrayList();
                            pins.Add(new Pin("Y", variable.Type, false, 0, 0, Pin.PinType.LEFT));	// variable to generate
                            block2 = new XExchangeIOTXBlock(s, pins);
                            diagram.AddBlock(block2);
                            diagram.ImageIndex = this.GetImageVariable(variable.Type);
                            block2.Name = variable.Name;
                            block2.Identifier = 1000;
                                
                            block2.Local = false;
                            block2.VariableID = variable.ID;
                            ((Pin)block2.Pins[0]).Address = variable.Address;
                            ((Pin)block2.Pins[0]).Len = variable.Len;
                            ((Pin)block2.Pins[0]).Allocated = true;
                            ((Pin)block2.Pins[0]).HaveToConnect = false;
                            ((Pin)block2.Pins[0]).FixAllocation = true;
                            block2.Remark = variable.Remark;
                            
                            treenode = new ModuleNode(diagram);
                            treenode.ImageIndex = diagram.ImageIndex;
                            treenode.SelectedImageIndex = diagram.ImageIndex;                          
                            trwFavourites.Nodes.Add(treenode);
                        }

                        // RX entries are prefixed "VRX:" and use an XExchangeIORXBlock with an "X"
                        // pin created with true and 0 to 999. This is the reverse of the TX pin
                        // settings.
                        foreach (XExchangeIOVariable variable in ((DDCWce)CurrentPLC).RXVariables)
                        {
                            diagram = new Diagram();
                            if (variable.Remark != "")
                                diagram.Name = "VRX:" + variable.Name + "(" + variable.Remark + ")";
                            else
                                diagram.Name = "VRX:" + variable.Name;
                            string s = "??";
                            pins = new ArrayList();
                            pins.Add(new Pin("X", variable.Type, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                            block2 = new XExchangeIORXBlock(s, pins);
                            diagram.AddBlock(block2);
                            diagram.ImageIndex = this.GetImageVariable(variable.Type);
                            block2.Name = variable.Name;
                            block2.Identifier = 1000;
                            block2.Local = false;
                            block2.VariableID = variable.ID;
                            ((Pin)block2.Pins[0]).Address = variable.Address;
                            ((Pin)block2.Pins[0]).Len = variable.Len;
                            ((Pin)block2.Pins[0]).Allocated = true;
                            ((Pin)block2.Pins[0]).HaveToConnect = false;
                            ((Pin)block2.Pins[0]).FixAllocation = true;
                            block2.Remark = variable.Remark;

                            treenode = new ModuleNode(diagram);
                            treenode.ImageIndex = diagram.ImageIndex;
                            treenode.SelectedImageIndex = diagram.ImageIndex;
                            trwFavourites.Nodes.Add(treenode);
                        }
                    }                    

                    // For a DDCCompact PLC, SynchroMasterExchange is called before the TX and RX
                    // lists are read. This way the loops below see the collections as they are
                    // after that call.
                    if(CurrentPLC is DDCCompact)
                    {
                        ((DDCCompact)CurrentPLC).SynchroMasterExchange();

                        foreach (XExchangeIOVariable variable in ((DDCCompact)CurrentPLC).TXVariables)
                        {
                            diagram = new Diagram();
                            if (variable.Remark != "")
                                diagram.Name = "VTX:" + variable.Name + "(" + variable.Remark + ")";
                            else
                                diagram.Name = "VTX:" + variable.Name;
                            string s = "??";
                            pins = new ArrayList();
                            pins.Add(new Pin("Y", variable.Type, false, 0, 0, Pin.PinType.LEFT));	// variable to generate
                            block2 = new XExchangeIOTXBlock(s, pins);
                            diagram.AddBlock(block2);
                            diagram.ImageIndex = this.GetImageVariable(variable.Type);
                            block2.Name = variable.Name;
                            block2.Identifier = 1000;
                                                            
                            block2.Local = false;
                            block2.VariableID = variable.ID;
                            ((Pin)block2.Pins[0]).Address = variable.Address;
                            ((Pin)block2.Pins[0]).Len = variable.Len;
                            ((Pin)block2.Pins[0]).Allocated = true;
                            ((Pin)block2.Pins[0]).HaveToConnect = false;
                            ((Pin)block2.Pins[0]).FixAllocation = true;
                            block2.Remark = variable.Remark;
                            
                            // Only a master PLC groups advanced exchange variables under a
                            // per-slave folder node. Otherwise the entry goes straight to the top
                            // level, as in the DDCWce case.
                            if (variable is XExchangeAdvancedIOVariable && (((DDCCompact)CurrentPLC).IsMaster()))
                            {
                                int slaveid = ((XExchangeAdvancedIOVariable)variable).SlaveNumber;
                                
                                bool found = false;
                                TreeNode currentNode = null;
                                // The folder is found by matching the exact text of top-level
                                // nodes only. For example, SlaveNumber 3 looks for "Slave 3". TX
                                // and RX variables with the same slave number therefore share one
                                // folder.
                                foreach (TreeNode node in trwFavourites.Nodes)
                                {
                                    if (node.Text == "Slave " + slaveid.ToString())
                                    {
                                        currentNode = node;
                                        found = true;
                                        break;
                                    }
                                }

                                // A missing folder is added as a plain TreeNode with image 44 for
                                // both states. It is created at the point where the first variable
                                // for that slave is met.
                                if (!found)
                                {
                                    currentNode = trwFavourites.Nodes.Add("Slave " + slaveid.ToString());
                                    currentNode.SelectedImageIndex = currentNode.ImageIndex = 44;
                                }

                                treenode = new ModuleNode(diagram);
                                treenode.ImageIndex = diagram.ImageIndex;
                                treenode.SelectedImageIndex = diagram.ImageIndex;
                                currentNode.Nodes.Add(treenode);
                                // Root lines and plus/minus buttons are switched on only once a
                                // slave folder exists. Flat lists keep whatever settings the tree
                                // already had.
                                trwFavourites.ShowRootLines = true;
                                trwFavourites.ShowPlusMinus = true;
                            }
                            else
                            {
                                treenode = new ModuleNode(diagram);
                                treenode.ImageIndex = diagram.ImageIndex;
                                treenode.SelectedImageIndex = diagram.ImageIndex;
                                trwFavourites.Nodes.Add(treenode);
                            }
                        }

                        // The RX pass repeats the TX grouping with "VRX:" labels and RX blocks. It
                        // looks up the folders that the TX pass may already have created.
                        foreach (XExchangeIOVariable variable in ((DDCCompact)CurrentPLC).RXVariables)
                        {
                            diagram = new Diagram();
                            if (variable.Remark != "")
                                diagram.Name = "VRX:" + variable.Name + "(" + variable.Remark + ")";
                            else
                                diagram.Name = "VRX:" + variable.Name;
                            string s = "??";
                            pins = new ArrayList();
                            pins.Add(new Pin("X", variable.Type, true, 0, 999, Pin.PinType.LEFT));	// variable to generate
                            block2 = new XExchangeIORXBlock(s, pins);
                            diagram.AddBlock(block2);
                            diagram.ImageIndex = this.GetImageVariable(variable.Type);
                            block2.Name = variable.Name;
                            block2.Identifier = 1000;
                            block2.Local = false;
                            block2.VariableID = variable.ID;
                            ((Pin)block2.Pins[0]).Address = variable.Address;
                            ((Pin)block2.Pins[0]).Len = variable.Len;
                            ((Pin)block2.Pins[0]).Allocated = true;
                            ((Pin)block2.Pins[0]).HaveToConnect = false;
                            ((Pin)block2.Pins[0]).FixAllocation = true;
                            block2.Remark = variable.Remark;

                            // The same master and advanced-variable test as for TX. Non-advanced
                            // variables, and every variable on a non-master PLC, are listed at the
                            // top level.
                            if (variable is XExchangeAdvancedIOVariable && (((DDCCompact)CurrentPLC).IsMaster()))
                            {
                                int slaveid = ((XExchangeAdvancedIOVariable)variable).SlaveNumber;

                                bool found = false;
                                TreeNode currentNode = null;
                                foreach (TreeNode node in trwFavourites.Nodes)
                                {
                                    if (node.Text == "Slave " + slaveid.ToString())
                                    {
                                        currentNode = node;
                                        found = true;
                                        break;
                                    }
                                }

                                if (!found)
                                {
                                    currentNode = trwFavourites.Nodes.Add("Slave " + slaveid.ToString());
                                    currentNode.SelectedImageIndex = currentNode.ImageIndex = 44;
                                }

                                {
                                    treenode = new ModuleNode(diagram);
                                    treenode.ImageIndex = diagram.ImageIndex;
                                    treenode.SelectedImageIndex = diagram.ImageIndex;
                                    currentNode.Nodes.Add(treenode);
                                    trwFavourites.ShowRootLines = true;
                                    trwFavourites.ShowPlusMinus = true;
                                }
                            }
                            else
                            {
                                treenode = new ModuleNode(diagram);
                                treenode.ImageIndex = diagram.ImageIndex;
                                treenode.SelectedImageIndex = diagram.ImageIndex;
                                trwFavourites.Nodes.Add(treenode);
                            }
                        }
                    }
                }
            }
            else
            {
                // No PLC: both trees are emptied so nothing from a previous PLC remains.
                trwResources.Nodes.Clear();
                trwFavourites.Nodes.Clear();
            }
        }

		/// <summary>
		/// Returns the tree image index for a data type. For example, INT gives 6 and REAL gives
		/// 11. TIME and DATE share 13.
		/// </summary>
		private int GetImageVariable(Pin.Types type)
		{
            switch (type)
			{
				case Pin.Types.BOOL:
					return 4;
				case Pin.Types.SINT:
					return 5;
				case Pin.Types.INT:
					return 6;
				case Pin.Types.DINT:
					return 7;
				case Pin.Types.USINT:
					return 8;
				case Pin.Types.UINT:
					return 9;
				case Pin.Types.UDINT:
					return 10;
				case Pin.Types.REAL:
					return 11;
				case Pin.Types.LREAL:
					return 12;
				case Pin.Types.TIME:
					return 13;
				case Pin.Types.DATE:
					return 13;
				case Pin.Types.IDINT:
					return 43;
                case Pin.Types.STRING:
                    return 41;
                case Pin.Types.IMATICSTRING:
                    return 39;
                case Pin.Types.IMATICSTRING254:
                    return 40;
                default:
                    // For a type value not listed above, any value with the STRING flag set gets
                    // the string image 41. A value with the ARRAY flag is resolved by a recursive
                    // call on the masked value, and anything else falls back to image 0.
                    if ((type & Pin.Types.STRING) == Pin.Types.STRING)
                        return 41;
                    if((type&Pin.Types.ARRAY)==Pin.Types.ARRAY)
                        return GetImageVariable((type & Pin.Types.STRING));
					return 0;
			}
		}

		/// <summary>
		/// Fills trwFavourites from the library's Favourites folder, replacing whatever
		/// LoadResources put there.
		/// </summary>
		public void LoadFavouritesLibrary()
		{
			trwFavourites.Nodes.Clear();
			// The path is built with backslash separators under the documents path.
			// DirectoryInfo.GetDirectories throws if this folder does not exist.
			string path = App.GetDocumentsPath()+"\\Libreria";

			DirectoryInfo info = new DirectoryInfo(path);
			// Only a subfolder named Favourites is searched for. When none exists, the tree stays
			// empty, but the sort below still runs.
			DirectoryInfo[] dircoll = info.GetDirectories("Favourites");
			if (dircoll.Length != 0)
			{
				this.LoadLibrary(dircoll[0].FullName, trwFavourites.Nodes, true);
				this.SortLibraryNode(path, trwFavourites.Nodes);
			}
			this.SortLibraryNode(path, trwFavourites.Nodes);
		}

        /// <summary>
        /// Loads the DDCWce library into trwLibrary. The structure matches LoadLibraryDDCCompact
        /// and LoadLibraryStandAlone, which differ only in the folder and the copy-source tag.
        /// </summary>
        public void LoadLibraryDDCWce()
        {
            // The tag stored here differs per loader: "ddcwce", "ddccompact", "standalone" or
            // "plc". It records which library is currently loaded.
            m_compatiblecopysource = "ddcwce";

            // m_usernode is reset on every full reload. LoadUserLibrary then does nothing until
            // m_usernode is non-null again.
            m_usernode = null;
            trwLibrary.Nodes.Clear();
            string path = App.GetDocumentsPath()+"\\Libreria\\DDCWce";

            DirectoryInfo directory = new DirectoryInfo(path);
            m_librarysimplified = false;

            // Each subfolder becomes part of trwLibrary through the three-argument LoadLibrary.
            // The two tests below are exclusive, so a folder is loaded at most once.
            foreach (DirectoryInfo directory2 in directory.GetDirectories())
            {
                // The comparison is case-insensitive through ToUpper. Favourites is never part of
                // the main library, and Schermate is skipped here.
                if ((directory2.Name.ToUpper() != "FAVOURITES") && (directory2.Name.ToUpper() != "SCHERMATE"))
                    LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
                // The Schermate folder is loaded only when the current PLC is a PLC_GPANEL.
                if(this.CurrentPLC is PLC_GPANEL && (directory2.Name.ToUpper()=="SCHERMATE"))
                    LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
            }
            // Sorting runs before the "Testo" entry is inserted, so that entry stays first and is
            // not moved by the sort.
            this.SortLibraryNode(path, trwLibrary.Nodes);

            // "Testo" is a diagram holding only an empty TextCell, with no block, shown with image
            // 17.
            Diagram diagram = new Diagram();
            diagram.AddTextCell(new TextCell());

            ModuleNode node = new PLCSketch.ModuleNode(diagram);
            node.ImageIndex = 17;
            node.SelectedImageIndex = node.ImageIndex;
            node.Text = "Testo";
            trwLibrary.Nodes.Insert(0, node);
        }


        /// <summary>
        /// Same steps as LoadLibraryDDCWce, reading the DDCCompact folder and tagging the copy
        /// source "ddccompact".
        /// </summary>
        public void LoadLibraryDDCCompact()
        {
            m_compatiblecopysource = "ddccompact";
            
            m_usernode = null;
            trwLibrary.Nodes.Clear();
            string path = App.GetDocumentsPath()+"\\Libreria\\DDCCompact";

            DirectoryInfo directory = new DirectoryInfo(path);
            m_librarysimplified = false;

            foreach (DirectoryInfo directory2 in directory.GetDirectories())
            {
                if ((directory2.Name.ToUpper() != "FAVOURITES") && (directory2.Name.ToUpper() != "SCHERMATE"))
                    LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
                if (this.CurrentPLC is PLC_GPANEL && (directory2.Name.ToUpper() == "SCHERMATE"))
                    LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
            }
            this.SortLibraryNode(path, trwLibrary.Nodes);

            Diagram diagram = new Diagram();
            diagram.AddTextCell(new TextCell());

            ModuleNode node = new PLCSketch.ModuleNode(diagram);
            node.ImageIndex = 17;
            node.SelectedImageIndex = node.ImageIndex;
            node.Text = "Testo";
            trwLibrary.Nodes.Insert(0, node);
		}

		/// <summary>
		/// Same steps as LoadLibraryDDCWce, reading the StandAlone folder and tagging the copy
		/// source "standalone".
		/// </summary>
		public void LoadLibraryStandAlone()
		{
			m_compatiblecopysource = "standalone";

			m_usernode = null;
			trwLibrary.Nodes.Clear();
			string path = App.GetDocumentsPath()+"\\Libreria\\StandAlone";

			DirectoryInfo directory = new DirectoryInfo(path);
			m_librarysimplified = false;

			foreach (DirectoryInfo directory2 in directory.GetDirectories())
			{
				if ((directory2.Name.ToUpper() != "FAVOURITES")&&(directory2.Name.ToUpper() != "SCHERMATE"))
					this.LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
				if(this.CurrentPLC is PLC_GPANEL && (directory2.Name.ToUpper()=="SCHERMATE"))
					this.LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
			}
			this.SortLibraryNode(path, trwLibrary.Nodes);

			Diagram diagram = new Diagram();
			diagram.AddTextCell(new TextCell());

			ModuleNode node = new PLCSketch.ModuleNode(diagram);
			node.ImageIndex = 17;
			node.SelectedImageIndex = node.ImageIndex;
			node.Text = "Testo";
			trwLibrary.Nodes.Insert(0, node);
        }

        /// <summary>
        /// Same as LoadFavouritesLibrary, but it reads the Favourites folder inside the StandAlone
        /// library and sorts against that path.
        /// </summary>
        public void LoadFavouritesStandAloneLibrary()
        {
            trwFavourites.Nodes.Clear();
            string path = App.GetDocumentsPath() + "\\Libreria\\StandAlone";

            DirectoryInfo info = new DirectoryInfo(path);
            DirectoryInfo[] dircoll = info.GetDirectories("Favourites");

            if (dircoll.Length != 0)
            {
                LoadLibrary(dircoll[0].FullName, trwFavourites.Nodes, true);
                this.SortLibraryNode(path, trwFavourites.Nodes);
            }

            this.SortLibraryNode(path, trwFavourites.Nodes);
        }
 
        /// <summary>
        /// Loads the general library from the library root and tags the copy source "plc". Unlike
        /// the target-specific loaders, it has no PLC_GPANEL check.
        /// </summary>
        public void LoadLibrary()
        {
            m_usernode = null;
            m_compatiblecopysource = "plc";
            trwLibrary.Nodes.Clear();
            string path = App.GetDocumentsPath() + "\\Libreria";

            DirectoryInfo directory = new DirectoryInfo(path);
            m_librarysimplified = false;

            foreach (DirectoryInfo directory2 in directory.GetDirectories())
            {
                // Favourites and the StandAlone, DDCWce and DDCCompact target folders are left
                // out, case-insensitively. Every other root subfolder is loaded, Schermate
                // included.
                if ((directory2.Name.ToUpper() != "FAVOURITES") && (directory2.Name.ToUpper() != "STANDALONE") && (directory2.Name.ToUpper() != "DDCWCE") && (directory2.Name.ToUpper() != "DDCCOMPACT"))
                {
                    this.LoadLibrary(directory2.FullName, this.trwLibrary.Nodes, false);
                }
            }
            this.SortLibraryNode(path, trwLibrary.Nodes);

            Diagram diagram = new Diagram();
            diagram.AddTextCell(new TextCell());

            ModuleNode node = new PLCSketch.ModuleNode(diagram);
            node.ImageIndex = 17;
            node.SelectedImageIndex = node.ImageIndex;
            node.Text = "Testo";
            trwLibrary.Nodes.Insert(0, node);
        }

        /// <summary>
        /// Reloads only the user-module branch of the library from the "Moduli Utente" folder. It
        /// clears the children of m_usernode and refills them through LoadLibrary2.
        /// </summary>
        public void LoadUserLibrary()
        {
            // Nothing happens while m_usernode is null, which is the state every library loader
            // above leaves it in.
            if (m_usernode != null)
            {
                string path = App.GetDocumentsPath() + "\\Libreria\\Moduli Utente";
                m_usernode.Nodes.Clear();
                this.LoadLibrary2(path, m_usernode);
            }
        }

    }
}
