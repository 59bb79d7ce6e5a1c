/*
 * Form that hosts a WPF SynopticEditor inside a WinForms ElementHost and links it to the
 * application's shared property editor and the current WPF project. The parameterless constructor
 * builds the host and editor. The constructor that takes a synoptic loads its XAML and subscribes
 * to editor, property-editor and static EditorHelper events. The editor is placed into the host
 * only when the form loads. Selection, drops and property edits flow from the editor into the main
 * form's property editor, toolbar buttons and the project's OPC item list, which is saved after
 * drops. Activation makes this form's editor the current one, and closing removes the shared
 * subscriptions.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Controls;
using System.Windows.Media;
using SelriVo.Icons;
using SelriVo.Designer;
using System.Reflection;
using System.Windows.Forms.Integration;
using System.Windows;

namespace PLCSketch.UI
{
    /// <summary>
    /// Form contenitore per sinottici
    /// </summary>
    public class UISynoptic:System.Windows.Forms.Form
    {
        #region proprietà
        /// <summary>
        /// Synoptic shown by this form; it is also stored as the canvas Tag so handlers can tell
        /// whether a canvas belongs to this form.
        /// </summary>
        public WPFSynoptic Synoptic; 
        #endregion

        // Held as object, so that the form's type loads where WPF does not (Mono: MainForm tests "is UISynoptic").
        private object m_host, m_container;
        private ElementHost SynopticContainerHost { get { return (ElementHost)m_host; } set { m_host = value; } }
        internal SynopticEditor SynopticContainer { get { return (SynopticEditor)m_container; } set { m_container = value; } }
        /// <summary>
        /// Win32 window styles OR-ed into the form's CreateParams below.
        /// </summary>
        private const int WS_CLIPCHILDREN = 0x02000000;
        private const int WS_CLIPSIBLINGS = 0x04000000;
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.HelpProvider help;

        /// <summary>
        /// Costruttore di default
        /// </summary>
        public UISynoptic()
        {
            InitializeComponent();
            // The host is created after InitializeComponent and added on top of the designer
            // layout, docked to fill the whole client area.
            SynopticContainerHost = new ElementHost();
            SynopticContainerHost.Dock = DockStyle.Fill;
            SynopticContainerHost.Location = new System.Drawing.Point(0, 0);
            SynopticContainerHost.Name = "SynopticContainerHost";
            SynopticContainerHost.Size = new System.Drawing.Size(619, 329);
            SynopticContainerHost.TabIndex = 0;
            SynopticContainerHost.Text = "elementHost1";
            this.Controls.Add(SynopticContainerHost);
            // The editor is created here but set as the host's Child only in UISynoptic_Load.
            SynopticContainer = new SynopticEditor();
            // Creating a Graphics and disposing it at once has the side effect of forcing the
            // host's window handle to be created before the form is shown.
            SynopticContainerHost.CreateGraphics().Dispose();
            Resize+=new EventHandler(UISynoptic_Resize);
        }

        /// <summary>
        /// WS_CLIPCHILDREN and WS_CLIPSIBLINGS make the form's painting skip the areas covered by
        /// child windows and overlapping siblings, such as the ElementHost.
        /// </summary>
        protected override CreateParams CreateParams {
		    get {
			    CreateParams cp = base.CreateParams;
			    cp.Style=cp.Style | WS_CLIPCHILDREN;
			    cp.Style=cp.Style | WS_CLIPSIBLINGS;
			    return cp;
		    }
	    }

        /// <summary>
        /// Rimpiazzo le aree sotto forma di stringhe
        /// </summary>
        /// <param name="oldarea"></param>
        /// <param name="newarea"></param>
        public void ReplaceAreas(String oldarea, String newarea)
        {
            SynopticContainer.ReplaceAreas(oldarea, newarea);
        }

        void UISynoptic_Resize(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Costruttore con associato sinottico
        /// </summary>
        /// <param name="synoptic">Sinottico da caricare</param>
        public UISynoptic(WPFSynoptic synoptic):this()
        {
            Synoptic = synoptic;
            // ModifyBinding is static, so every open UISynoptic built with this constructor
            // receives every binding change; UISynoptic_FormClosing removes this subscription.
            EditorHelper.ModifyBinding+=new EditorHelper.ModifyBindingDelegate(EditorHelper_ModifyBinding);
            SynopticContainer.IconSelected += new SynopticEditor.IconSelectedDelegate(SynopticEditor_IconSelected);
            SynopticContainer.IconModified += new SynopticEditor.IconModifiedDelegate(SynopticEditor_IconModified);
            SynopticContainer.IconDropped += new SynopticEditor.IconDroppedDelegate(SynopticContainer_IconDropped);
            SynopticContainer.IconsDropped += new SynopticEditor.IconsDroppedDelegate(SynopticContainer_IconsDropped);
            SynopticContainer.OnAddOPCItem += new EventHandler<SynopticEditor.AddOPCItemEventArgs>(SynopticContainer_OnAddOPCItem);
            this.FormClosing += new FormClosingEventHandler(UISynoptic_FormClosing);
            // Clears the shared property editor so it does not keep showing an object from a
            // previously active form.
            App.MainForm.PropertyEditor.Source = null;
            
            // Title is "Remark (Name)", e.g. Remark "Pump" and Name "S1" give "Pump (S1)".
            this.Text = Synoptic.Remark + " (" + Synoptic.Name + ")";
            EditorHelper.LoadSynoptic(SynopticContainer, Synoptic.XamlPath,synoptic);
            
            this.Load += new EventHandler(UISynoptic_Load);
            
            SynopticContainer.ContainerCanvas.Tag = synoptic;
            // The main form's property editor is shared, so each open synoptic form gets every
            // PropertyChanged, including changes to objects of other forms.
            App.MainForm.PropertyEditor.PropertyChanged += new PropertyEditor.PropertyChangedDelegate(PropertyEditor_PropertyChanged);
           
            Activated+=new EventHandler(UISynoptic_Activated);

            
        }

        void UISynoptic_Activated(object sender, EventArgs e)
        {
            EditorHelper.CurrentSynoptic = SynopticContainer;
            App.MainForm.PropertyEditor.Source = SynopticContainer.ContainerCanvas;
        }

        public double GetScale()
        {
           return SynopticContainer.GetScale();
        }

        /// <summary>
        /// Sposto lo zoom a un livello assoluto (cambia il livello iniziale)
        /// </summary>
        /// <param name="scale"></param>
        internal void SetZoom(double scale)
        {
            SynopticContainer.SetZoom(scale);
        }

        void UISynoptic_Load(object sender, EventArgs e)
        {
            SynopticContainerHost.Child = SynopticContainer;
        }

        void EditorHelper_ModifyBinding(object sender, EditorHelper.ModifyBindingEventArgs e)
        {
            // An empty old ID has nothing to remove, but a new ID is still registered.
            if (App.CurrentProject.WPFProject != null)
            {
                if (e.OldItemID != "")
                    App.CurrentProject.WPFProject.RemoveOPCItem(e.OldItemID);
                if (e.ItemID != "")
                {
                    // The new ID is filled from the project's tele item data before it is stored
                    // in the WPF project's OPC list.
                    SelriVo.Serialization.OPCItemElement item = new SelriVo.Serialization.OPCItemElement();
                    item.ItemID = e.ItemID;
                    App.CurrentProject.FillTeleItem(item);
                    App.CurrentProject.WPFProject.ReplaceOPCItem(item, true);
                }
            }
        }

        /// <summary>
        /// Registers every item ID used by the dropped XAML object, plus any that an IconBase adds
        /// to the list through the ref argument, then saves the OPC configuration once.
        /// </summary>
        void SynopticContainer_IconDropped(object sender, SynopticEditor.IconDroppedEventArgs e)
        {
            if (App.CurrentProject.WPFProject == null)
                return;
            List<string> s = e.XamlObject.GetItemIDs();
            App.MainForm.Toolbox.m_isdragging = false;
            if (e.SelectedIcon is IconBase)
                (e.SelectedIcon as IconBase).AddOtherItems(ref s);
            foreach (string item in s)
            {
                SelriVo.Serialization.OPCItemElement oi = new SelriVo.Serialization.OPCItemElement();
                oi.ItemID = item;
                App.CurrentProject.WPFProject.ReplaceOPCItem(oi,true);
                App.CurrentProject.FillTeleItem(oi);
            }
            App.CurrentProject.WPFProject.OPCConfiguration.Save(App.CurrentProject.WPFProject.ProjectPath);
        }

        void SynopticContainer_IconsDropped(object sender, SynopticEditor.IconsDroppedEventArgs e)
        {
            // Reset before the project check, so the toolbox leaves drag mode even when there is
            // no WPF project.
            App.MainForm.Toolbox.m_isdragging = false;
            if (App.CurrentProject.WPFProject == null)
                return;
            // XamlObjects and SelectedIcons are read by the same index, so entry i of one must
            // belong with entry i of the other.
            for (int i=0; i<e.XamlObjects.Count;i++)
            {
                List<string> s = e.XamlObjects[i].GetItemIDs();
                if (e.SelectedIcons[i] is IconBase)
                    (e.SelectedIcons[i] as IconBase).AddOtherItems(ref s);
                foreach (string item in s)
                {
                    SelriVo.Serialization.OPCItemElement oi = new SelriVo.Serialization.OPCItemElement();
                    oi.ItemID = item;
                    App.CurrentProject.WPFProject.ReplaceOPCItem(oi, true);
                    App.CurrentProject.FillTeleItem(oi);
                }
            }
            // A single save after all dropped objects have been registered.
            App.CurrentProject.WPFProject.OPCConfiguration.Save(App.CurrentProject.WPFProject.ProjectPath);
        }

        void SynopticContainer_OnAddOPCItem(object sender, SynopticEditor.AddOPCItemEventArgs e)
        {
            if (App.CurrentProject.WPFProject == null)
                return;
            SelriVo.Serialization.OPCItemElement oi = new SelriVo.Serialization.OPCItemElement();
            oi.ItemID = e.ItemID;
            if (App.CurrentProject.HasTeleItem(oi))
            {
                App.CurrentProject.WPFProject.ReplaceOPCItem(oi,true);
                App.CurrentProject.FillTeleItem(oi);
                App.CurrentProject.WPFProject.OPCConfiguration.Save(App.CurrentProject.WPFProject.ProjectPath);
            }
        }

        void UISynoptic_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A new delegate for the same target and method counts as equal, so this removes the
            // handlers added in the constructor.
            App.MainForm.PropertyEditor.PropertyChanged -= new PropertyEditor.PropertyChangedDelegate(PropertyEditor_PropertyChanged);
            EditorHelper.ModifyBinding -= new EditorHelper.ModifyBindingDelegate(EditorHelper_ModifyBinding);
        }

        void SynopticEditor_IconModified(object sender, SynopticEditor.IconModifiedEventArgs e)
        {
            App.MainForm.PropertyEditor.UpdateSource();
        }

        /// <summary>
        /// Evento innescato da SynopticEditor, quando seleziono un'icona
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void SynopticEditor_IconSelected(object sender, SynopticEditor.IconSelectedEventArgs e)
        {
            // A null selection only disables the property editor and leaves its previous Source in
            // place.
            if (e.SelectedIcon==null)
            {
                App.MainForm.PropertyEditor.IsEnabled=false;
            }
            else
            {
                App.MainForm.PropertyEditor.IsEnabled=true;
                App.MainForm.PropertyEditor.Source = e.SelectedIcon;
            }


            // Checks run in order and the first match wins: no selection or the canvas disables
            // the buttons, a Path enables only the bring buttons, an IconBase enables all, any
            // other element enables those without transform.
            if ((e.SelectedIcon == null)||(e.SelectedIcon is SynopticCanvas))
            {
                App.MainForm.HMIDesignerEnableButtons(false);
            }
            else if(e.SelectedIcon is System.Windows.Shapes.Path)
            {
                 App.MainForm.HMIDesignerEnableBringButtons();
            }
            else if (e.SelectedIcon is IconBase)
            {
                App.MainForm.HMIDesignerEnableButtons(true);
            }
            else
            {
                App.MainForm.HMIDesignerEnableButtonsNoTransform(true);
            }
        }
        
        void PropertyEditor_PropertyChanged(object sender, PropertyEditor.PropertyChangedEventArgs e)
        {
            // The property is looked up by name on the owner's runtime type; if it is not found,
            // the method returns before ChangeProperty is called.
            PropertyInfo pi = e.Owner.GetType().GetProperty(e.PropertyName);
            if (pi == null)
                return;

            if (pi != null && pi.PropertyType == typeof(ImageSource))
            {
                // For ImageSource properties the new value arrives as a string, a path to the new
                // image; an empty string leaves the image resources untouched.
                if ((string)e.NewValue != "")
                {
                    if ((e.OldValue != null) && (e.OldValue is ImageSource))
                    {
                        if (EditorHelper.CurrentProject != null)
                        {
                            // The old resource is removed by the file-name part of the image's
                            // string form, e.g. ".../img/a.png" gives "a.png".
                            EditorHelper.CurrentProject.RemoveImageResource(System.IO.Path.GetFileName((e.OldValue as ImageSource).ToString()));
                        }
                        if (EditorHelper.CurrentSLProject != null)
                        {
                            EditorHelper.CurrentSLProject.RemoveImageResource(System.IO.Path.GetFileName((e.OldValue as ImageSource).ToString()));
                        }
                    }
                    if (EditorHelper.CurrentProject != null)
                    {
                        EditorHelper.CurrentProject.AddImageResource((string)e.NewValue);
                    }
                    if (EditorHelper.CurrentSLProject != null)
                    {
                        EditorHelper.CurrentSLProject.AddImageResource((string)e.NewValue);
                    }
                }
            }
            else if (pi != null && pi.PropertyType == typeof(string) && pi.Name == "Description" && (sender as PropertyEditor).Source is SynopticCanvas
                        && ((sender as PropertyEditor).Source as SynopticCanvas).Tag != null && ((sender as PropertyEditor).Source as SynopticCanvas).Tag.Equals(Synoptic))
            {
                App.MainForm.ChangeSynopticDescription(Synoptic, (string)e.NewValue);
            }
            // Runs for every change whose property was found, whichever branch above was taken.
            this.SynopticContainer.ChangeProperty(e);
            if (e.Owner is SynopticCanvas && e.PropertyName == "Group")
            {
                // Changing a canvas's Group rebuilds the main form's synoptic list.
                App.MainForm.RefillSynoptics();
            }
        }




        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if ( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Sets up the help topic, the icon and a maximized start; the WPF host is added later by
        /// the constructor.
        /// </summary>
        private void InitializeComponent() 
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISynoptic));
            this.help = new System.Windows.Forms.HelpProvider();
            this.SuspendLayout();
            // 
            // help
            // 
            this.help.HelpNamespace = "help.chm";
            // 
            // UISynoptic
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(619, 329);
            this.help.SetHelpKeyword(this, "tele_ide.htm");
            this.help.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "UISynoptic";
            this.help.SetShowHelp(this, true);
            this.Text = "Sinottico";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.ResumeLayout(false);

        }
        #endregion
    }
}
