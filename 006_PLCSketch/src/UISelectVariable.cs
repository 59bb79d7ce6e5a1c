/*
 * Dialog for picking one analog or digital HMI variable from the current project. The constructor
 * calls FillTele, which rebuilds the tree with one root per HMI that has UseTele set, and builds
 * the subtree with FillTree. It then prunes the result with RemoveEmptyGroup and, as a side
 * effect, publishes a flat OPC item dictionary to EditorHelper.ItemsCollection. After the dialog
 * returns OK, callers read SelectedNode and OPCPath.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using SelriVo.Designer;
using System.Collections.Generic;

using SelriVo.Serialization;

namespace PLCSketch
{
	public class UISelectVariable : Form
	{
		private Project m_project;
		/// <summary>
		/// Set only by btnOK_Click when an analog or digital node is chosen; stays null otherwise.
		/// </summary>
		public HMINode SelectedNode=null;
		private IContainer components;
		private TreeView trwTele;
		private ImageList imlTele;
		private Button btnOK;
		private Button btnCancel;

		/// <summary>
		/// Returns an empty string until a variable has been accepted.
		/// </summary>
		public string OPCPath
		{
			get {
				if (SelectedNode != null )
				{
					// With "." as separator the first path segment is the root node's text, which
					// FillTele sets to the HMI name, e.g. "Line1.Motors.Speed" yields server
					// "Line1".
					trwTele.PathSeparator = ".";
					string fullname = trwTele.SelectedNode.FullPath;
					string opcserver = fullname.Substring(0, fullname.IndexOf("."));
					return SelectedNode.OPCPath(opcserver);
				}
				return "";
			}
		}
			
		public UISelectVariable():base()
		{
			InitializeComponent();
			m_project = App.CurrentProject;
			FillTele();
			
		}

		/// <summary>
		/// May be called again to refresh: the selected node's FullPath is saved before the tree is
		/// cleared, and LookPath reselects the node with the same path after the rebuild.
		/// </summary>
		internal void FillTele()
		{
			string oldvisiblenode = "";
			trwTele.SuspendLayout();
			if (trwTele.SelectedNode != null) oldvisiblenode = trwTele.SelectedNode.FullPath;
			trwTele.Nodes.Clear();
			foreach(HMI hmi in m_project.HMIs  ){
				if (hmi.UseTele){
					// Completes deserialization of the whole HMI tree before its nodes are read
					// below.
					hmi.CompleteDeserializeRecursive(hmi.Root);
					TreeNode node = new TreeNode();
					// HMIs exported as THIRD_PART get a different root icon from all others.
					if (hmi.ExportType == HMI.ExportTypes.THIRD_PART) node.ImageIndex = 10;
					else node.ImageIndex =6;
					node.SelectedImageIndex = node.ImageIndex;
					node.Text = hmi.Name;
					trwTele.Nodes.Add(node);
					FillTree(node.Nodes, hmi.Root.Nodes, hmi.Name,-1, true);
					RemoveEmptyGroup(node.Nodes);
					node.Expand();
				}
			}
			// Rebuilt on every refresh from the model, not from the tree, so it includes items
			// that the tree omits, such as exported groups without children.
			EditorHelper.ItemsCollection = GetFlatTeleItems();
			if (oldvisiblenode != "" ){
				TreeNode matchnode=null;
				LookPath(oldvisiblenode,trwTele.Nodes,ref matchnode);
				if (matchnode != null) {
					matchnode.EnsureVisible();
					trwTele.SelectedNode = matchnode;
				} 
			}
			else if (trwTele.Nodes.Count>0){
				trwTele.Nodes[0].EnsureVisible();
			}
			trwTele.ResumeLayout();
		}

		/// <summary>
		/// Key is the OPC path of each exported item, built with the HMI name as server prefix.
		/// </summary>
		private Dictionary<string,OPCItemElement > GetFlatTeleItems()
		{
			Dictionary<string,OPCItemElement > list = new Dictionary<string, OPCItemElement>();
			foreach(HMI hmi in m_project.HMIs  ){
				if (hmi.UseTele){
					GetFlatTeleItemsRecursive(ref list, hmi.Root.Nodes, ref hmi.Name);
				}
			}
			return list;
		}
		
		private void GetFlatTeleItemsRecursive(ref Dictionary<string, OPCItemElement > items, ArrayList nodes,ref string opcserver ) 
		{
			foreach(HMINode node in  nodes){
				if (node.Export  ){
						// A group becomes an entry flagged GroupNode. Its children are added
						// first, because the recursion runs before the group itself is added.
						if (node is HMINodeGroup ) {
							OPCItemElement el=new OPCItemElement ();
							el.GroupNode =true;
							el.ItemID = node.OPCPath(opcserver);
							
							// ricorsione
							GetFlatTeleItemsRecursive( ref items, ((HMINodeGroup)node).Nodes, ref opcserver );
							string chiave = el.ItemID;
							try
							{
								// Dictionary.Add throws on a key that is already present. The
								// first entry is kept and the user only gets a warning, so one
								// duplicate does not stop the scan.
								items.Add(chiave, el);
							}
							catch
							{
								MessageBox.Show(string.Format(Resources.ResStrings.MESSAGE_DUPLICATEOPCITEM, chiave), Resources.ResStrings.CAPTION_DUPLICATEOPCITEM, MessageBoxButtons.OK, MessageBoxIcon.Warning);
							}
						}
						else {
							// ignoro le variabili senza supporto XAML
							if (node.Xaml != "") {
								OPCItemElement el=new OPCItemElement ();
								node.FillOPCItemElement(ref el);
								el.ItemID = node.OPCPath(opcserver);
								el.Description = node.Remark;
								string chiave = node.OPCPath(opcserver);
								try
								{
									items.Add(chiave, el);
								}
								catch
								{
									MessageBox.Show(string.Format(Resources.ResStrings.MESSAGE_DUPLICATEOPCITEM, chiave), Resources.ResStrings.CAPTION_DUPLICATEOPCITEM, MessageBoxButtons.OK, MessageBoxIcon.Warning);
								}
							}
						}
				}
			}
		}

		/// <summary>
		/// Depth-first search over the whole tree; matchnode stays unchanged when no FullPath
		/// equals the path.
		/// </summary>
		void LookPath(string path, TreeNodeCollection nodes, ref TreeNode matchnode) {
			foreach(TreeNode node in nodes) {
				if (node.FullPath == path){
					matchnode = node;
					return;
				}
				else LookPath(path,node.Nodes, ref matchnode );
				
			}
		}
		
		/// <summary>
		/// insertindex -1 appends and any other value inserts at that position; recursive calls
		/// always append. telefill only decides whether a group with Xaml gets the page icon.
		/// </summary>
		private void FillTree(TreeNodeCollection nodes, ArrayList subnodes, string opcserver, int insertindex, bool telefill) 
		{
			foreach(HMINode node in  subnodes){
				if (node.Export  ){
					// nodi senza item non ammessi
					if (node is HMINodeGroup || node.Xaml != "") 
					{	
						// ignoro le gruppi vuoti
						if (!(node is HMINodeGroup) || (node as HMINodeGroup).Nodes.Count != 0) 
						{
					// Only exported nodes are shown, and only if they are groups with at least one
					// child or have non-empty Xaml. Children of a shown group can still all be
					// filtered out, which RemoveEmptyGroup handles afterwards.
					TreeNode newnode  = new TreeNode(NameToShow(node), (int)node.NodeType, (int)node.NodeType);
					
					if (insertindex == -1) nodes.Add(newnode);
					else nodes.Insert(insertindex, newnode);
					newnode.Tag = node;
					newnode.Checked = node.Export;
					// The remark, if any, goes on the first line and the OPC path on the next.
					newnode.ToolTipText = node.Remark+  (node.Remark !="" ? "\n" : "") +node.OPCPath(opcserver);
					newnode.ToolTipText = newnode.ToolTipText.Trim();
						if (node is HMINodeGroup) {
							// Icon precedence for groups: aggregation first, then page when
							// telefill is set and Xaml is non-empty, otherwise a plain group.
							if (((HMINodeGroup)node).DisplayViewType == HMINode.DisplayViewTypes.AGGREGATION  ) 
							{
								newnode.ImageIndex = (int)NodeIconType.UDT;
								newnode.SelectedImageIndex = newnode.ImageIndex;
							}
							else if (telefill &&(node as HMINodeGroup).Xaml != "" )
							{
								// solo se importo con tele
								newnode.ImageIndex = (int)NodeIconType.PAGE;
								newnode.SelectedImageIndex = newnode.ImageIndex;
							}
							else 
							{
								newnode.ImageIndex = (int)NodeIconType.GROUP;
								newnode.SelectedImageIndex = newnode.ImageIndex;
							}
							FillTree(newnode.Nodes, ((HMINodeGroup)node).Nodes, opcserver, -1, telefill);
				   		}
						else if (node is HMIDigitalNode) {
							newnode.ImageIndex = (int)NodeIconType.DIGITAL;
							newnode.SelectedImageIndex = newnode.ImageIndex;
						}
						else if (node is HMIAnalogNode) {
							newnode.ImageIndex = (int)NodeIconType.ANALOG;
							newnode.SelectedImageIndex = newnode.ImageIndex;
						}
						else if (node is HMIClockNode) {
							newnode.ImageIndex = (int)NodeIconType.CLOCK;
							newnode.SelectedImageIndex = newnode.ImageIndex;
						}
						else if (node is HMIBufferNode) {
							newnode.ImageIndex = (int)NodeIconType.PAGE;
							newnode.SelectedImageIndex = newnode.ImageIndex;
						}
					}
				}
				
				}
			}
		}

		/// <summary>
		/// Removes, bottom-up, groups without Xaml that have no child nodes once their own
		/// subgroups are pruned. Removal is deferred to a second loop because the collection cannot
		/// change while it is being enumerated.
		/// </summary>
		private void RemoveEmptyGroup(TreeNodeCollection nodes)
		{
			// cancella i gruppi senza XAML e con Nodes vuoto
			List<TreeNode> removednodes = new List<TreeNode>();
			foreach (TreeNode node in nodes)
			{
				if (node.Tag is HMINodeGroup && node.Nodes.Count == 0 && (node.Tag as HMINodeGroup).Xaml == "" ) 
					removednodes.Add(node);
				if (node.Tag is HMINodeGroup && node.Nodes.Count>0 && (node.Tag as HMINodeGroup).Xaml == "" ) 
					RemoveEmptyGroup(node.Nodes);
				if (node.Tag is HMINodeGroup && node.Nodes.Count==0 && (node.Tag as HMINodeGroup).Xaml == "" ) 
					removednodes.Add(node);
			}
			foreach (TreeNode node in removednodes)
			{
				nodes.Remove(node);
			}
		}

		private string NameToShow(HMINode node)
		{
			// Example: name "Speed" with remark "rpm" shows as "Speed (rpm)".
			return node.Name + (node.Remark != "" ?  " (" + node.Remark + ")": "");
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Groups, clocks and buffers are not accepted; the dialog stays open with no result.
			if (trwTele.SelectedNode!=null && 
			    (trwTele.SelectedNode.Tag is HMIAnalogNode ||
			    trwTele.SelectedNode.Tag is HMIDigitalNode ))
			    {
				this.SelectedNode = (HMINode)trwTele.SelectedNode.Tag;
				this.DialogResult = DialogResult.OK;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(UISelectVariable));
			trwTele = new TreeView();
			imlTele = new ImageList(components);
			btnOK = new Button();
			btnCancel = new Button();
			this.SuspendLayout();
			// 
			// trwTele
			// 
			trwTele.BorderStyle = BorderStyle.None;
			trwTele.Dock = DockStyle.Top;
			trwTele.ImageIndex = 0;
			trwTele.ImageList = imlTele;
			trwTele.Indent = 19;
			trwTele.ItemHeight = 16;
			trwTele.Location = new Point(0, 0);
			trwTele.MinimumSize = new Size(50, 50);
			trwTele.Name = "trwTele";
			trwTele.SelectedImageIndex = 0;
			trwTele.ShowNodeToolTips = true;
			trwTele.Size = new Size(493, 357);
			trwTele.TabIndex = 9;
			// 
			// imlTele
			// 
			imlTele.ImageStream = (ImageListStreamer)resources.GetObject("imlTele.ImageStream");
			imlTele.TransparentColor = Color.Purple;
			imlTele.Images.SetKeyName(0, "");
			imlTele.Images.SetKeyName(1, "");
			imlTele.Images.SetKeyName(2, "");
			imlTele.Images.SetKeyName(3, "");
			imlTele.Images.SetKeyName(4, "");
			imlTele.Images.SetKeyName(5, "");
			imlTele.Images.SetKeyName(6, "");
			imlTele.Images.SetKeyName(7, "");
			imlTele.Images.SetKeyName(8, "");
			imlTele.Images.SetKeyName(9, "");
			imlTele.Images.SetKeyName(10, "opcsss1.bmp");
			// 
			// btnOK
			// 
			btnOK.Location = new Point(11, 365);
			btnOK.Name = "btnOK";
			btnOK.Size = new Size(75, 33);
			btnOK.TabIndex = 10;
			btnOK.Text = "Ok";
			btnOK.UseVisualStyleBackColor = true;
			btnOK.Click += new EventHandler(btnOK_Click);
			// 
			// btnCancel
			// 
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.Location = new Point(108, 365);
			btnCancel.Name = "btnCancel";
			btnCancel.Size = new Size(75, 33);
			btnCancel.TabIndex = 11;
			btnCancel.Text = "Annulla";
			btnCancel.UseVisualStyleBackColor = true;
			// 
			// UISelectVariable
			// 
			this.AutoScaleDimensions = new SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(493, 404);
			this.Controls.Add(btnCancel);
			this.Controls.Add(btnOK);
			this.Controls.Add(trwTele);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UISelectVariable";
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "Seleziona una Variabile";
			this.ResumeLayout(false);
		}

	}
}
