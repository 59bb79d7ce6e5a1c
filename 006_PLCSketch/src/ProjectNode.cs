/*
 * Defines the WinForms TreeNode subclasses for the project tree. Each constructor puts its model
 * object in Tag, picks a display Text, and sets an ImageIndex into the tree's image list.
 * SelectedImageIndex is set to match, so a node keeps its icon when selected. ProjectNode builds
 * the panels branch and a supervision branch (TeleNode) with HMIs under it. AlarmsNode groups
 * alarms into area subnodes, and HMIsNode shows only cyclic HMIs.
 */
using System;
using System.Windows.Forms;
using Scada.Server.Alarms;
using Scada.Server.Security;
using SelriVo.Serialization;
using User = Scada.Server.Security.User;
using Alarm = Scada.Server.Alarms.Alarm;

namespace PLCSketch
{
	#region class: ProjectNode
	public class ProjectNode : TreeNode
	#region empty
	{
        /// <summary>
        /// This field hides TreeNode.Tag. Code that holds the node as a plain TreeNode sees the
        /// base Tag, which this class never sets.
        /// </summary>
        public Project Tag;
		public UsersNode UsersNode;
		public TeleNode TeleNode;

        /// <summary>
        /// The children come in this order: panels, then supervision. The HMI group is appended to
        /// TeleNode after the seven groups that TeleNode's own constructor adds.
        /// </summary>
        public ProjectNode(Project tag)
        {
            Tag = tag;
            Text = tag.Name;
            ImageIndex = 0; SelectedImageIndex = ImageIndex;
            
			// add panels
            PanelsNode panelsnode = new PanelsNode(tag.Panels, tag.TouchPanels.Panels);
			Nodes.Add(panelsnode);
			// add supervision
            TeleNode = new TeleNode();
            Nodes.Add(TeleNode);

            HMIsNode hmisnode = new HMIsNode(tag.HMIs);
            TeleNode.Nodes.Add(hmisnode);

        }
	}
	#endregion
	#endregion

	#region class: POUsNode
	public class POUsNode : TreeNode
	#region empty
	{
		public POUsNode(System.Collections.ArrayList pous)
		{
			Tag = pous;
			Text = App.Resources.GetString("STRING_POUS_GROUP");
			ImageIndex = 24; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: UsersNode
	public class UsersNode : TreeNode
	#region empty
	{
		public UsersNode(System.Collections.ArrayList users)
		{
			Tag = users;
			Text = PLCSketch.Resources.ResStrings.STRING_USERS_GROUP;
			ImageIndex = 36; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: TrendsNode
	public class TrendsNode : TreeNode
	#region empty
	{
		public TrendsNode(System.Collections.ArrayList trends)
		{
			Tag = trends;
			Text = PLCSketch.Resources.ResStrings.STRING_TRENDS_GROUP;
			ImageIndex = 48; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: HistoriansNode
	public class HistoriansNode : TreeNode
	#region empty
	{
		public HistoriansNode(System.Collections.ArrayList trends)
		{
			Tag = trends;
			Text = PLCSketch.Resources.ResStrings.STRING_HISTORIANS_GROUP;
			ImageIndex = 60; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: HistorianNode
	public class HistorianNode : TreeNode
	#region empty
	{
		public HistorianNode(SelriVo.Historian.HistorianDataTable td)
		{
			Tag = td;
			Text = td.Name;
			ToolTipText = td.Description;
			ImageIndex = 58; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: ServerScriptsNode
	public class ServerScriptsNode : TreeNode
	#region empty
	{
		public ServerScriptsNode(System.Collections.ArrayList trends)
		{
			Tag = trends;
			Text = PLCSketch.Resources.ResStrings.STRING_SCRIPTS_GROUP;
			ImageIndex = 49; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: SynopticNode
	public class SynopticNode : TreeNode
	#region empty
	{
        public SynopticNode(SelriVo.Designer.WPFSynoptic synoptic)
		{
			Tag = synoptic;
			// Shows the remark followed by the name in parentheses, e.g. "Main (S1)".
			Text = synoptic.Remark+" ("+synoptic.Name+")";
			ImageIndex = 35; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: PanelsNode
	public class PanelsNode : TreeNode
	#region empty
	{
        /// <summary>
        /// Tag holds only the standard panel list. Standard panels come first with image 26, then
        /// touch panels with image 52; both indices are set after each node is constructed.
        /// </summary>
        public PanelsNode(System.Collections.Generic.List<OperatorPanel> panels,System.Collections.Generic.List<OperatorTouchPanel> touchpanels)
		{
			Tag = panels;
			Text = App.Resources.GetString("STRING_PANELS_GROUP");
			ImageIndex = 7; SelectedImageIndex = ImageIndex;
			// add panels
			foreach (OperatorPanel panel in panels)
			{
				PanelTreeNode rpanelnode = new PanelTreeNode(panel);
				rpanelnode.ImageIndex = 26;
				Nodes.Add(rpanelnode);
			}
            // add touch panels
            foreach (OperatorTouchPanel panel in touchpanels)
            {
                PanelTouchTreeNode rpanelnode = new PanelTouchTreeNode(panel);
                rpanelnode.ImageIndex = 52;
                Nodes.Add(rpanelnode);
            }

		}
	}
	#endregion
	#endregion
	#region class: TeleNode
	public class TeleNode : TreeNode
	#region empty
	{
		public SynopticsNode SynopticNode;
		public UsersNode UsersNode;
		public AlarmsNode AlarmsNode;
		public TrendsNode TrendsNode;
		public HistoriansNode HistoriansNode;
		public ServerScriptsNode ServerScriptsNode;
		public DashboardsNode DashboardNode;

        /// <summary>
        /// Every group is created with a null Tag. Each field refers to the same node object that
        /// was added to Nodes, and the groups keep this order: synoptics, dashboards, users,
        /// alarms, trends, historians, scripts.
        /// </summary>
        public TeleNode()
        {
            Text = PLCSketch.Resources.ResStrings.STRING_SUPERVISION;
            ImageIndex = 33; SelectedImageIndex = ImageIndex;
            // add synoptic
            SynopticsNode synopticnode = new SynopticsNode(null);
            Nodes.Add(synopticnode);
            SynopticNode = synopticnode;

            DashboardsNode dash = new DashboardsNode(null);
            Nodes.Add(dash);
            DashboardNode = dash;
            // add users
            UsersNode usersnode = new UsersNode(null);
            Nodes.Add(usersnode);
            UsersNode = usersnode;
            // add alarms
            AlarmsNode alarmsnode = new AlarmsNode(null);
            Nodes.Add(alarmsnode);
            AlarmsNode = alarmsnode;
            // add trends
            TrendsNode trendsnode = new TrendsNode(null);
            Nodes.Add(trendsnode);
            TrendsNode = trendsnode;
            // add historians
            HistoriansNode historiansnode = new HistoriansNode(null);
            Nodes.Add(historiansnode);
            HistoriansNode = historiansnode;
            // add scripts
            ServerScriptsNode serverscriptsnode = new ServerScriptsNode(null);
            Nodes.Add(serverscriptsnode);
            ServerScriptsNode = serverscriptsnode;
        }
    }
    #endregion
    #endregion
    #region class: UserNode
    public class UserNode : TreeNode
    #region empty
    {
        public UserNode(User user)
        {
            Tag = user;
            Text = user.Name;
            ToolTipText = user.UserName;
            ImageIndex = UserNode.GetImageIndex(user);
            SelectedImageIndex = ImageIndex;

        }
        /// <summary>
        /// Supervisor maps to 39, SystemOperator to 40, MachineOperator to 41, Inspector to 42 and
        /// ReadOnly to 43. Any other category falls back to 39, the Supervisor icon.
        /// </summary>
        public static int GetImageIndex(User user)
        {
            if (user.Category == User.SecurityCategories.Supervisor)
                return 39;
            else if (user.Category == User.SecurityCategories.SystemOperator)
                return 40;
            else if (user.Category == User.SecurityCategories.MachineOperator)
                return 41;
            else if (user.Category == User.SecurityCategories.Inspector)
                return 42;
            else if (user.Category == User.SecurityCategories.ReadOnly)
                return 43;
            return 39;

        }
    }
    #endregion
    #endregion
    #region class: AlarmsNode
    public class AlarmsNode : TreeNode
	#region empty
	{
        /// <summary>
        /// A null list gives an empty group. An alarm with Area "" becomes a direct child; any
        /// other area goes under an AlarmsAreaNode.
        /// </summary>
        public AlarmsNode(System.Collections.Generic.List<Alarm> alarms)
        {
            Tag = alarms;
            Text = PLCSketch.Resources.ResStrings.STRING_ALARMS;
            ImageIndex = 38; SelectedImageIndex = ImageIndex;
            if (alarms != null)
            {
                foreach (Alarm rvar in alarms)
                {
                    if (rvar.Area == "")
                    {
                        Nodes.Add(new AlarmNode(rvar));
                    }
                    else
                    {
                        // look if exist any machine area
                        TreeNode node = null;
                        // The search runs linearly over all children and compares area names
                        // case-insensitively. The first spelling seen becomes the node text, so
                        // areas "Pump" then "PUMP" both go under "Pump".
                        foreach (TreeNode treenode in Nodes)
                        {
                            if (treenode is AlarmsAreaNode && treenode.Text.ToLower() == rvar.Area.ToLower())
                            {
                                node = treenode;
                                break;
                            }
                        }
                        if (node != null)
                        {
                            node.Nodes.Add(new AlarmNode(rvar));
                        }
                        else
                        {
                            AlarmsAreaNode areanode = new AlarmsAreaNode(rvar.Area);
                            Nodes.Add(areanode);
                            areanode.Nodes.Add(new AlarmNode(rvar));
                        }
                    }
                }
            }
        }
    }
    #endregion
    #endregion
    #region class: SynopticAreaNode
    public class SynopticAreaNode : TreeNode
    #region empty
    {
        public SynopticAreaNode(string areaname)
        {
            Text = areaname;
            ImageIndex = 45; SelectedImageIndex = ImageIndex;
        }
    }
    #endregion
    #endregion
    #region class: PLCAreaNode
    public class PLCAreaNode : TreeNode
    #region empty
    {
        public PLCAreaNode(string areaname)
        {
            Text = areaname;
            ImageIndex = 44; SelectedImageIndex = ImageIndex;
        }
    }
    #endregion
    #endregion
    #region class: AlarmsAreaNode
    public class AlarmsAreaNode : TreeNode
	#region empty
	{
        public AlarmsAreaNode(string areaname)
        {
            Text = areaname;
            ImageIndex = 45; SelectedImageIndex = ImageIndex;
        }
    }
    #endregion
    #endregion
    #region class: AlarmNode
    public class AlarmNode : TreeNode
	#region empty
	{
        public AlarmNode(Scada.Server.Alarms.Alarm alarm)
        {
            Tag = alarm;
            Text = alarm.Description;
            ToolTipText = alarm.Tag;
            ImageIndex = 30; SelectedImageIndex = ImageIndex;
        }
    }
    #endregion
    #endregion
    #region class: TrendNode
    public class TrendNode : TreeNode
	#region empty
	{
        public TrendNode(SelriVo.DataLogger.Trend trend)
        {
            Tag = trend;
            Text = trend.Name;
            ToolTipText = trend.Description;
            // The type tests run in order and the first match wins: DDCTrend 51, HistorianDB 58,
            // HistorianTrend 59, anything else 50.
            if (trend is SelriVo.DataLogger.DDCTrend)
                ImageIndex = 51;
            else if (trend is SelriVo.DataLogger.HistorianDB)
                ImageIndex = 58;
            else if (trend is SelriVo.DataLogger.HistorianTrend)
                ImageIndex = 59;
            else
                ImageIndex = 50;
            SelectedImageIndex = ImageIndex;
        }
	}
    #endregion
    #endregion
    #region class: SynopticsNode
    public class SynopticsNode : TreeNode
	#region empty
	{
        public SynopticsNode(System.Collections.ArrayList synoptics)
		{
			Tag = synoptics;
			Text = PLCSketch.Resources.ResStrings.STRING_SYNOPTICS;
			ImageIndex = 37; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: DashboardsNode
	public class DashboardsNode : TreeNode
	#region empty
	{
		public DashboardsNode(System.Collections.ArrayList dashboards)
		{
			Tag = dashboards;
			Text = PLCSketch.Resources.ResStrings.STRING_DASHBOARDS;
			ImageIndex = 54; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: DashboardNode
	public class DashboardNode : TreeNode
	#region empty
	{
		public DashboardNode(Dashboard dashboard)
		{
			Tag = dashboard;
			Text = dashboard.Name;
			ImageIndex = 55; SelectedImageIndex = ImageIndex;
		}
	}
	#endregion
	#endregion
	#region class: HMIsTreeNode
	public class HMIsNode : TreeNode
	#region empty
	{
        public HMIsNode(System.Collections.ArrayList hmis)
        {
            Tag = hmis;
            Text = App.Resources.GetString("STRING_HMI_GROUP");
            ImageIndex = 10; SelectedImageIndex = ImageIndex;
            // add hmis
            foreach (HMI hmi in hmis)
            {
                if (hmi.HMIType == HMI.HMITypes.CYCLIC)
                {
                    HMITreeNode hminode = new HMITreeNode(hmi);
                    Nodes.Add(hminode);
                    // complete with icon
                    HMI.CompleteIcon(hmi, hminode);
                }
            }
        }
    }
    #endregion
    #endregion
    #region class: HMITreeNode
    public class HMITreeNode : TreeNode
	#region empty
	{
        public HMITreeNode(HMI hmi)
        {
            Tag = hmi;
            Text = hmi.Name;
            ImageIndex = 25; SelectedImageIndex = ImageIndex;
        }
    }
    #endregion
    #endregion

    #region class: PanelTreeNode
    public class PanelTreeNode : TreeNode
	#region empty
	{
        public PanelTreeNode(OperatorPanel panel)
        {
            Tag = panel;
            // Code is shown as two uppercase hex digits, so Code 10 with name "Line" gives "(0AH)
            // Line".
            Text = string.Format("({0:X2}H) {1}", panel.Code, panel.Name);
            ImageIndex = 26;
            SelectedImageIndex = ImageIndex;
        }
    }
    #endregion
    #endregion
}
