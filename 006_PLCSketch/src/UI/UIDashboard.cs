/*
 * Shows one dashboard inside a Windows Forms window by hosting a WPF DashboardEditor in an
 * ElementHost, and links that editor to the main form's property editors and the current project's
 * OPC item list. The parameterless constructor builds the host and editor, and the dashboard
 * constructor then subscribes to selection and binding events and loads the dashboard into the
 * editor. Selection handlers send the selected widget or dashboard to the main form's widget
 * property editor. Binding and drop handlers register the OPC item IDs they receive with the
 * current project and then save its OPC configuration; all of them do nothing while the project
 * has no WPF project.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using SelriVo.Designer;
using SelriVo.Designer.Dashboard;
using SelriVo.Serialization;
using SelriVo.Icons;

namespace PLCSketch.UI
{
  
    public partial class UIDashboard : Form
    {

        /// <summary>
        /// Set by the dashboard constructor; its Name becomes the window title in place of the
        /// designer's "Dashboard".
        /// </summary>
        public Dashboard Dashboard;

        protected override CreateParams CreateParams
        {
            get
            {
                // The clip flags come from the designer part: the window does not paint over the
                // areas covered by its child controls, or over sibling windows.
                CreateParams p = base.CreateParams;
                p.Style |= WS_CLIPCHILDREN;
                p.Style |= WS_CLIPSIBLINGS;
                return p;
            }
        }
        public void ReplaceAreas(string oldarea, string newarea)
        {

           
         
        }

        private void UISynoptic_Resize(object sender, EventArgs e)
        {
        }
        public UIDashboard(Dashboard dashboard)
            : this()
        {
            Dashboard = dashboard;

            // EditorHelper.ModifyBinding is a static event, so UISynoptic_FormClosing removes this
            // handler again; without that, a closed window would go on handling binding changes.
            EditorHelper.ModifyBinding += new EditorHelper.ModifyBindingDelegate(EditorHelper_ModifyBinding);

            DashboardContainer.WidgetSelected += new DashboardEditor.WidgetSelectedDelegate(DashboardEditor_WidgetSelected);
            DashboardContainer.DashboardSelected += new DashboardEditor.DashboardSelectedDelegate(DashboardContainer_DashboardSelected);
            FormClosing += new FormClosingEventHandler(UISynoptic_FormClosing);
            App.MainForm.PropertyEditor.Source = null;
          
            Text = Dashboard.Name;

            // The selection and closing handlers are attached before the editor is filled with the
            // dashboard.
            DashboardContainer.FillDashboard(dashboard);


        }

        
        private void UISynoptic_Activated(object sender, EventArgs e)
        {
          
        }




        internal void SetZoom(double scale)
        {
        }
        public UIDashboard()
        {
            // InitializeComponent must run first, since it creates the help provider and sets the
            // client size that the host's size matches.
            InitializeComponent();
            
            DashboardContainerHost = new System.Windows.Forms.Integration.ElementHost();
            this.DashboardContainerHost.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DashboardContainerHost.Location = new System.Drawing.Point(0, 0);
            this.DashboardContainerHost.Name = "DashboardContainerHost";
            this.DashboardContainerHost.Size = new System.Drawing.Size(619, 329);
            this.DashboardContainerHost.TabIndex = 0;
            this.DashboardContainerHost.Text = "elementHost1";
            this.Controls.Add(this.DashboardContainerHost);
            DashboardContainer = new DashboardEditor();
            // The WPF editor goes into the host only after the host has been added to the form's
            // controls.
            this.DashboardContainerHost.Child = this.DashboardContainer;

            // CreateGraphics makes the host create its window handle at once; the Graphics object
            // itself is not used, so it is disposed straight away.
            this.DashboardContainerHost.CreateGraphics().Dispose();

            this.Resize += new EventHandler(UISynoptic_Resize);

            App.MainForm.widgetpropertiesHosted.Source = null;//clear the properties editor to don't undo some set
        }

        private void UISynoptic_Load(object sender, EventArgs e)
        {
            this.DashboardContainerHost.Child = this.DashboardContainer;

        }
        

     
        private void EditorHelper_ModifyBinding(object sender, EditorHelper.ModifyBindingEventArgs e)
        {
            // A binding with no previous item ID has nothing to remove, but a new ID is still
            // added.
            if (App.CurrentProject.WPFProject == null)
                return;
            
                // The old item, if any, is removed first. An empty new ID means the binding was
                // cleared, so removal is all that happens.
                if (e.OldItemID != "")
                    App.CurrentProject.WPFProject.RemoveOPCItem(e.OldItemID);
                // The new item is filled from the project before ReplaceOPCItem stores it.
                if (e.ItemID != "")
                {
                    OPCItemElement item = new OPCItemElement();
                    item.ItemID = e.ItemID;
                    App.CurrentProject.FillTeleItem(item);
                    App.CurrentProject.WPFProject.ReplaceOPCItem(item, true);
                }

            
        }

        private void DashboardContainer_IconDropped(object sender, SelriVo.Designer.SynopticEditor.IconDroppedEventArgs e)
        {
            if (App.CurrentProject.WPFProject == null)
                return;

            // The IDs bound in the dropped object come first; an IconBase icon may then add
            // further IDs to the same list.
            List<string> result = e.XamlObject.GetItemIDs();
            App.MainForm.Toolbox.m_isdragging = false;
            if (e.SelectedIcon is IconBase)
            {
                (e.SelectedIcon as IconBase).AddOtherItems(ref result);
            }
            // Each ID is stored and then filled, and the configuration is saved once, after the
            // whole list.
            foreach (string itemID in result)
            {
                OPCItemElement item = new OPCItemElement();
                item.ItemID = itemID;
                App.CurrentProject.WPFProject.ReplaceOPCItem(item, true);
                App.CurrentProject.FillTeleItem(item);

            }
            App.CurrentProject.WPFProject.OPCConfiguration.Save(App.CurrentProject.WPFProject.ProjectPath);

        }
        private void DashboardContainer_IconsDropped(object sender, SelriVo.Designer.SynopticEditor.IconsDroppedEventArgs e)
        {
            // The drag flag is cleared before the project check, so the toolbox leaves drag mode
            // even when there is no WPF project.
            App.MainForm.Toolbox.m_isdragging = false;
            if (App.CurrentProject.WPFProject == null)
                return;

            // XamlObjects[i] and SelectedIcons[i] are read with the same index, so both lists must
            // be at least as long as XamlObjects.
            for (int i = 0; i < e.XamlObjects.Count; i++)
            {
                List<string> result = e.XamlObjects[i].GetItemIDs();
                if (e.SelectedIcons[i] is IconBase)
                {
                    (e.SelectedIcons[i] as IconBase).AddOtherItems(ref result);
                }
                foreach (string itemID in result)
                {
                    OPCItemElement item = new OPCItemElement();
                    item.ItemID = itemID;
                    App.CurrentProject.WPFProject.ReplaceOPCItem(item, true);
                    App.CurrentProject.FillTeleItem(item);
                }
            }
            App.CurrentProject.WPFProject.OPCConfiguration.Save(App.CurrentProject.WPFProject.ProjectPath);
        }
        private void DashboardContainer_OnAddOPCItem(object sender, SelriVo.Designer.SynopticEditor.AddOPCItemEventArgs e)
        {
            if (App.CurrentProject.WPFProject == null)
                return;

            OPCItemElement item = new OPCItemElement();
            item.ItemID = e.ItemID;
            // Only an ID the project already knows is stored and saved; for an unknown ID this
            // handler does nothing.
            if (App.CurrentProject.HasTeleItem(item))
            {
                App.CurrentProject.WPFProject.ReplaceOPCItem(item, true);
                App.CurrentProject.FillTeleItem(item);
                App.CurrentProject.WPFProject.OPCConfiguration.Save(App.CurrentProject.WPFProject.ProjectPath);
            }
        }

        private void UISynoptic_FormClosing(object sender, FormClosingEventArgs e)
        {
            App.MainForm.PropertyEditor.PropertyChanged -= new SelriVo.Designer.PropertyEditor.PropertyChangedDelegate(PropertyEditor_PropertyChanged);
            EditorHelper.ModifyBinding -= new EditorHelper.ModifyBindingDelegate(EditorHelper_ModifyBinding);
        }

        private void SynopticEditor_IconModified(object sender, SelriVo.Designer.SynopticEditor.IconModifiedEventArgs e)
        {
            App.MainForm.PropertyEditor.UpdateSource();
        }

        private void DashboardContainer_DashboardSelected(object sender, DashboardEditor.DashboardSelectedEventArgs e)
        {
            App.MainForm.widgetpropertiesHosted.IsEnabled = true;

            App.MainForm.widgetpropertiesHosted.Source = e.SelectedDashboard;

        }

     
        private void DashboardEditor_WidgetSelected(object sender, DashboardEditor.WidgetSelectedEventArgs e)
        {
            // A null widget means nothing is selected: the property editor is disabled, and its
            // Source is left as it was.
            if (e.SelectedWidget == null)
            {
                App.MainForm.widgetpropertiesHosted.IsEnabled = false;

                return;
            }

            App.MainForm.widgetpropertiesHosted.IsEnabled = true;
            App.MainForm.widgetpropertiesHosted.Source = e.SelectedWidget;
        }



        void PropertyEditor_PropertyChanged(object sender, SelriVo.Designer.PropertyEditor.PropertyChangedEventArgs e)
        {
        }
    }
}
