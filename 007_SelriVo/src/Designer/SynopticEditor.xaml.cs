/*
 * Hosts the editing surface for one synoptic and keeps each WPF element on its SynopticCanvas in
 * step with its XamlObject node in a XamlFile model. Mouse and keyboard handlers choose between
 * two modes: IconContainer selection for icons (click, Shift/Ctrl-click, rubber band), and a
 * path-editing mode for a single Path, which puts draggable ellipse markers on its vertices and
 * rebuilds the geometry string. Each edit is written back through ModifyProperty, and
 * CheckDragPropertyChanged is the common commit point after drags, nudges and resizes. AddUndo
 * stores the whole XAML text together with an OPC configuration before a change and keeps at most
 * ten steps. Copy, paste and library import/export share the "SESynoptics" clipboard format, while
 * Load and FillSynoptic rebuild the canvas from text, so every visual reference is replaced after
 * a reload or undo.
 */
namespace SelriVo.Designer {
    using SelriVo.Designer.Editing;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Resources;
    using System.Security.Cryptography;
    using System.Text.RegularExpressions;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Data;
    using System.Windows.Documents;
    using System.Windows.Input;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Windows.Shapes;
    using System.Xml;
    using System.Xml.Serialization;
    using SelriVo.Designer.XamlParser;
    using SelriVo.Icons;
    using SelriVo.IO;
    using SelriVo.Runtime;
    using SelriVo.Serialization;

    /// <summary>
    /// Interaction logic for SynopticEditor.xaml
    /// </summary>
    public partial class SynopticEditor : System.Windows.Controls.UserControl {
        /// <summary>
        /// Static, so the values are shared by every editor in the process. The constructor sets
        /// them to true/10/10/true, FillSynoptic replaces them with the loaded canvas's own
        /// settings, and AddControl, el_MouseMove and m_pathediting_MouseMove read them when
        /// snapping.
        /// </summary>
        public static bool Snap { get; set; }
        public static bool ShowGrid { get; set; }
        public static int SnapX { get; set; }
        public static int SnapY { get; set; }
 
        /// <summary>
        /// Loaded from embedded .cur resources in the constructor. The add cursor shows on the
        /// edited path while Shift or Ctrl is held; the delete cursor shows over a marker in the
        /// same state.
        /// </summary>
        private System.Windows.Input.Cursor m_AddMarkerCursor;
        private System.Windows.Input.Cursor m_DeleteMarkerCursor;

        /// <summary>
        /// Set by either Shift or Ctrl going down and cleared by any key coming up. Read for
        /// additive selection and for inserting or removing path markers, and also cleared right
        /// after one marker insert or delete so each press edits only once.
        /// </summary>
        private bool m_shiftpressed;

        /// <summary>
        /// True while a path marker holds mouse capture; gridContainer_PreviewMouseDown returns at
        /// once in that state, so dragging a marker cannot change the selection.
        /// </summary>
        private bool m_pathmarkermoving;
        /// <summary>
        /// Recorded when a path enters edit mode (its geometry text contains a lowercase "z") and
        /// used to end every rebuilt data string with "Z".
        /// </summary>
        private bool m_pathisclosed;

        /// <summary>
        /// Rubber-band rectangle, created once and reused; it sits in the canvas only between the
        /// mouse-down that starts a band selection and ClearSelectingRectangle.
        /// </summary>
        private System.Windows.Shapes.Rectangle m_selectionrect;
        /// <summary>
        /// Data string of the edited path as rebuilt from its markers, in the form "M x,y L x,y ...
        /// Z" with one decimal and invariant culture; CheckDragPropertyChanged copies it into the
        /// node's Data attribute.
        /// </summary>
        private string m_editingdatapath;
        /// <summary>
        /// Offset of the mouse from the path's top-left corner at grab time, so that dragging moves
        /// the path without jumping its corner to the cursor.
        /// </summary>
        private System.Windows.Point m_patheditingstartpoint;
        /// <summary>
        /// True from the mouse-down on empty canvas until the band is finished or cleared.
        /// </summary>
        private bool m_selecting;

        /// <summary>
        /// Copy of iconcontents for copy and paste
        /// </summary>
        private static List<XamlParser.XamlObject> m_copyobjects = new List<XamlObject>();
        /// <summary>
        /// Current zoom factor, changed only by SetZoom and only to values strictly between 0.1 and
        /// 4.0.
        /// </summary>
        private double m_scale = 1.0;
        /// <summary>
        /// OPC configuration that AddUndo stores with the next XAML snapshot. AddUndo pushes this
        /// reference as it is, so callers that change the configuration clone it before the change
        /// (DeleteSelection, AddControl, AddOPCItem).
        /// </summary>
        private OPCConfiguration m_lastundoopc;
        /// <summary>
        /// True while one Path is in vertex-edit mode; the key, mouse, copy, delete and z-order
        /// methods then act on m_pathediting and its markers instead of m_iconContainer.
        /// </summary>
        private bool m_pathstreching = false;
        /// <summary>
        /// Raised with a single selected element, or with the canvas itself after ClearSelection so
        /// listeners show the canvas properties.
        /// </summary>
        public event IconSelectedDelegate IconSelected;
        public event IconModifiedDelegate IconModified;
        /// <summary>
        /// IconDropped is raised once per control placed by a drop or a single-object paste;
        /// IconsDropped is raised once for a multi-object paste, with the whole batch.
        /// </summary>
        public event IconDroppedDelegate IconDropped;
        public event IconsDroppedDelegate IconsDropped;
        public event EventHandler<AddOPCItemEventArgs> OnAddOPCItem;

        /// <summary>
        /// Synoptic descriptor whose Area follows the canvas Group property (ChangeProperty,
        /// ReplaceAreas).
        /// </summary>
        private WPFSynoptic m_synoptic;
        /// <summary>
        /// Qui vengono salvate tutte le posizioni dei marker per il disegno degli oggetti svg di tipo path
        /// </summary>
        private List<Ellipse> m_pathmarkers;
        /// <summary>
        /// The Path being vertex-edited; its mouse handlers are attached in AddToSelection and
        /// detached in ClearPathMarkers.
        /// </summary>
        private System.Windows.Shapes.Path m_pathediting = null;

        /// <summary>
        /// Static hand-off for a toolbox item; when set, OnDrop uses it instead of the drag data
        /// and then sets it back to null.
        /// </summary>
        public static ToolBoxItem DropObject;

        /// <summary>
        /// Parallel stacks: entry n of UndoList (full XAML text) and entry n of UndoListOPC belong
        /// to the same step, and every method adds or removes them together.
        /// </summary>
        List<string> UndoList;
        List<OPCConfiguration> UndoListOPC;

        /// <summary>
        /// Payload of IconSelected; SelectedIcon is a canvas element, the canvas itself after
        /// ClearSelection, or null.
        /// </summary>
        public class IconSelectedEventArgs {
            public System.Windows.FrameworkElement SelectedIcon { get; set; }

            public IconSelectedEventArgs(System.Windows.FrameworkElement icon) {
                this.SelectedIcon = icon;
            }
        }

        /// <summary>
        /// Payload of IconModified, raised for each selected object whenever
        /// CheckDragPropertyChanged or a rotation commit runs.
        /// </summary>
        public class IconModifiedEventArgs {
            public System.Windows.FrameworkElement ModifiedIcon { get; set; }

            public IconModifiedEventArgs(System.Windows.FrameworkElement icon) {
                this.ModifiedIcon = icon;
            }
        }

        /// <summary>
        /// Payload of IconDropped: the new visual together with the node that AddControl created
        /// for it.
        /// </summary>
        public class IconDroppedEventArgs {
            public System.Windows.FrameworkElement SelectedIcon { get; set; }
            public XamlParser.XamlObject XamlObject { get; set; }

            public IconDroppedEventArgs(System.Windows.FrameworkElement icon, XamlParser.XamlObject xaml) {
                this.SelectedIcon = icon;
                this.XamlObject = xaml;
            }
        }

        /// <summary>
        /// Payload of IconsDropped: the visuals and nodes of a multi-object paste, in the same
        /// order as the copied objects.
        /// </summary>
        public class IconsDroppedEventArgs {
            public List<System.Windows.FrameworkElement> SelectedIcons { get; set; }
            public List<XamlObject> XamlObjects { get; set; }

            public IconsDroppedEventArgs(List<System.Windows.FrameworkElement> icons, List<XamlObject> xamls) {
                this.SelectedIcons = icons;
                this.XamlObjects = xamls;
            }
        }

        /// <summary>
        /// Payload of OnAddOPCItem; AddOPCItem fills ItemID before the event is raised.
        /// </summary>
        public class AddOPCItemEventArgs : EventArgs {
            public string ItemID { get; set; }

            public AddOPCItemEventArgs() {
            }
        }

        /// <summary>
        /// Handler signatures for the four icon events declared above.
        /// </summary>
        public delegate void IconSelectedDelegate(object sender, IconSelectedEventArgs e);
        public delegate void IconModifiedDelegate(object sender, IconModifiedEventArgs e);
        public delegate void IconDroppedDelegate(object sender, IconDroppedEventArgs e);
        public delegate void IconsDroppedDelegate(object sender, IconsDroppedEventArgs e);

        /// <summary>
        /// Manage the selected objects
        /// </summary>
        private IconContainer m_iconContainer;


        /// <summary>
        /// XML rappresentation of synoptic workspace
        /// </summary>
        private XamlParser.XamlFile m_file;

        /// <summary>
        /// Replaced by a new instance on each FillSynoptic (load or undo), so references to it or
        /// to its children taken earlier no longer point at the displayed canvas.
        /// </summary>
        internal SelriVo.Icons.SynopticCanvas m_containercanvas;

        public SelriVo.Icons.SynopticCanvas ContainerCanvas {
            get { return m_containercanvas; }
        }
        /// <summary>
        /// Returns the factor last accepted by SetZoom, 1.0 until then.
        /// </summary>
        public double GetScale() {
            return m_scale;
        }
        /// <summary>
        /// List of selected objects
        /// </summary>
        private List<XamlParser.XamlObject> m_xamlSelectionObjects;

        /// <summary>
        /// Besides building the UI, this resets the static snap settings for all editors, installs
        /// the ScaleTransform that SetZoom later changes in place, loads both marker cursors, and
        /// attaches a context menu with Paste and Import-from-library.
        /// </summary>
        public SynopticEditor() {
            Snap = true;
            SnapX = 10;
            SnapY = 10;
            ShowGrid = true;
            m_pathmarkers = new List<Ellipse>();
            this.InitializeComponent();
            // SetZoom casts LayoutTransform back to ScaleTransform and edits it, so this object
            // has to stay in place.
            this.gridContainer.LayoutTransform = new ScaleTransform(1.0, 1.0);
            this.Loaded += new RoutedEventHandler(SynopticEditor_Loaded);
            // While both bottom panels are collapsed the scroll area spans both grid rows; the
            // toggle buttons switch it to one row when a panel opens.
            synopticscroll.SetValue(Grid.RowSpanProperty, 2);
            xamlCodePanel.Visibility = Visibility.Collapsed;
            opcPanel.Visibility = Visibility.Collapsed;
            this.FocusVisualStyle = null;
            CursorConverter cc = new CursorConverter();
            // Pack URIs relative to this assembly; the cursor files are embedded resources.
            System.Windows.Resources.StreamResourceInfo strm = Application.GetResourceStream(new Uri("/SelriVo.Designer;component/Images/AddMarkerCursor.cur", UriKind.Relative));
            m_AddMarkerCursor = new System.Windows.Input.Cursor(strm.Stream);

            strm = Application.GetResourceStream(new Uri("/SelriVo.Designer;component/Images/DeleteMarkerCursor.cur", UriKind.Relative));
            m_DeleteMarkerCursor = new System.Windows.Input.Cursor(strm.Stream);
            gridContainer.Focusable = true;
            // Second Loaded handler: moves keyboard focus to the grid so the preview key handlers
            // get the shortcuts without a click first.
            this.Loaded += (object b, RoutedEventArgs c) => {
                Keyboard.Focus(gridContainer);
            };

            // Canvas context menu; Paste goes through PasteSelection and Import through
            // CommandImportLibrary.
            ContextMenu cm = new ContextMenu();
            MenuItem item = new MenuItem();
            item.Header = DesignerIconResources.MENU_PASTE;
            item.Click += new RoutedEventHandler(Paste_Click);
            cm.Items.Add(item);

            cm.Items.Add(new System.Windows.Controls.Separator());

            item = new MenuItem();
            item.Header = DesignerIconResources.MENU_IMPORTFROMLIBRARY;
            item.Click += new RoutedEventHandler(CommandImportLibrary);
            cm.Items.Add(item);

            this.ContextMenu = cm;
        }

        /// <summary>
        /// Context-menu Paste; same route as Ctrl+V.
        /// </summary>
        void Paste_Click(object sender, RoutedEventArgs e) {
            this.PasteSelection();
        }

        /// <summary>
        /// Reads a .syn library file into a PasteObject, points it at the folder that export
        /// creates next to the file, puts it on the clipboard and pastes it. Any read or parse
        /// error is reported in a message box and nothing is pasted.
        /// </summary>
        public void CommandImportLibrary(object sender,RoutedEventArgs e) {
            //sceglie il nome del file da importare
            Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog();
            dlg.Title = DesignerIconResources.STRING_IMPORTLIBRARY;
            dlg.Multiselect = false;
            dlg.CheckFileExists = true;
            dlg.CheckPathExists = true;
            // Opens in the LibSynoptics folder under the documents path that EditorHelper returns.
            dlg.InitialDirectory = EditorHelper.GetDocumentsPath()+"\\LibSynoptics\\";
            dlg.DefaultExt = ".syn";
            dlg.Filter = "Libreria Sinottici|*.syn;";
            var result = dlg.ShowDialog();
            if (result == true) {
                try {
                    System.Xml.Serialization.XmlSerializer xmlser = new System.Xml.Serialization.XmlSerializer(typeof(PasteObject));
                    System.IO.FileStream fs = new System.IO.FileStream(dlg.FileName, System.IO.FileMode.Open);
                    PasteObject paste = (PasteObject)xmlser.Deserialize(fs);

                    fs.Close();
                    // AddImagesDir makes PasteSelection copy images into the project's Images
                    // subfolder. ProjectPath becomes the folder that sits beside the file: for
                    // D:\lib\pumps.syn it is D:\lib\pumps\, and an exported image
                    // D:\lib\pumps\a.png is then copied to <project>\Images\a.png.
                    paste.AddImagesDir = true;
                    paste.ProjectPath = System.IO.Path.GetDirectoryName(dlg.FileName) + "\\" + System.IO.Path.GetFileNameWithoutExtension(dlg.FileName)+"\\";
                    // The paste is routed through the clipboard so that PasteSelection handles it
                    // the same way as a copy from another instance.
                    System.Windows.Clipboard.SetData("SESynoptics", paste);
                    PasteSelection();
                } catch (Exception ex) {
                    MessageBox.Show(DesignerIconResources.STRING_ERROR_CANNOTIMPORTSYN + "\n" + ex.Message, DesignerIconResources.STRING_IMPORT, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                }
            }
        }

        /// <summary>
        /// Exports the selection as a library: CopySelection first refreshes the clipboard object,
        /// then the images are copied into a folder named after the chosen file, their URLs are
        /// rewritten, and the PasteObject is written as XML.
        /// </summary>
        public void CommandExportLibrary(object sender,EventArgs e) {
            this.CopySelection();

            System.Xml.Serialization.XmlSerializer xmlser = new System.Xml.Serialization.XmlSerializer(typeof(PasteObject));
            if (System.Windows.Clipboard.ContainsData("SESynoptics")) {
                PasteObject paste = (PasteObject)System.Windows.Clipboard.GetData("SESynoptics");
                if (paste != null) {
                    Microsoft.Win32.SaveFileDialog dlg = new Microsoft.Win32.SaveFileDialog();
                    dlg.Title = DesignerIconResources.STRING_EXPORTLIBRARY;
                    dlg.CheckFileExists = false;
                    dlg.CheckPathExists = true;
                    dlg.InitialDirectory = EditorHelper.GetDocumentsPath() + "\\LibSynoptics\\";
                    dlg.DefaultExt = ".syn";
                    dlg.Filter = "Libreria Sinottici|*.syn;";
                    var result = dlg.ShowDialog();
                    if (result == true) {
                        try {
                            // m_projectpath has no trailing backslash, so one is added before the
                            // text replacements below.
                            var projectpath =m_projectpath+ @"\";
                            // The image folder has the file's name without extension: saving
                            // D:\lib\pumps.syn uses D:\lib\pumps.
                            var userlibpath = System.IO.Path.GetDirectoryName(dlg.FileName) + "\\" + System.IO.Path.GetFileNameWithoutExtension(dlg.FileName);
                            if (!System.IO.Directory.Exists(userlibpath))
                                System.IO.Directory.CreateDirectory(userlibpath);
                            // Example: <project>\Images\a.png is copied to D:\lib\pumps\a.png, and
                            // that new path replaces the URL stored in the object.
                            int cnt = paste.CopiedImageUrls.Count;
                            for (int i = 0 ;i<cnt;i++) {
                                string img = paste.CopiedImageUrls[i];
                                var imgcopiapath = img.Replace(paste.ProjectPath + @"Images", userlibpath);
                                // An image already present in the library folder is left as it is
                                // and not overwritten.
                                if (!System.IO.File.Exists(imgcopiapath)) {
                                    System.IO.File.Copy(img, imgcopiapath);
                                }
                                var newimgpath=img.Replace(projectpath + @"Images", userlibpath);
                                paste.CopiedImageUrls[i] = newimgpath;
                            }
                            System.Xml.Serialization.XmlSerializer xmlser2 = new System.Xml.Serialization.XmlSerializer(typeof(PasteObject));
                            System.IO.TextWriter xmlfile = new System.IO.StreamWriter(dlg.FileName);
                            paste.AddImagesDir = true;
                            // The ProjectPath written here is replaced by CommandImportLibrary on
                            // import, which rebuilds it from the .syn file's own location.
                            paste.ProjectPath = System.IO.Path.GetDirectoryName(dlg.FileName);
                            xmlser.Serialize(xmlfile, paste);
                            xmlfile.Close();
                        } catch (Exception ex) {
                            System.Windows.MessageBox.Show(DesignerIconResources.STRING_ERROR_CANNOTEXPORTSYN + "\n" + ex.Message, DesignerIconResources.STRING_EXPORT, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Values at or beyond the limits are ignored without a message. The selection is cleared
        /// before the transform changes.
        /// </summary>
        public void SetZoom(double scale) {
            if (scale > 0.1 && scale < 4.0) {
                ClearSelection();
                ScaleTransform st = this.gridContainer.LayoutTransform as ScaleTransform;
                st.ScaleX = scale;
                st.ScaleY = scale;
                m_scale = scale;
            }
        }

        #region Initializations
        /// <summary>
        /// Runs once the control is in the tree. The undo stacks and the selection list are created
        /// here and not in the constructor, so they exist only after loading. ClearSelection at the
        /// end dereferences m_iconContainer, which FillSynoptic creates, so Load is expected to run
        /// before this event.
        /// </summary>
        void SynopticEditor_Loaded(object sender, RoutedEventArgs e) {
            IconBase.DesignMode = true;
            // The first undo OPC entry is the project's live configuration object, not a copy.
            m_lastundoopc = EditorHelper.CurrentProject.OPCConfiguration;
            this.AllowDrop = true;
            this.Focusable = true;
            this.UndoList = new List<string>();
            this.UndoListOPC = new List<OPCConfiguration>();
            m_xamlSelectionObjects = new List<XamlObject>();
            // Preview (tunnelling) handlers on the grid see the mouse before the canvas children
            // do, which lets selection and rubber-band logic act first.
            this.gridContainer.PreviewMouseDown += new MouseButtonEventHandler(gridContainer_PreviewMouseDown);
            this.gridContainer.PreviewMouseUp += new MouseButtonEventHandler(gridContainer_PreviewMouseUp);
            this.gridContainer.MouseMove += new System.Windows.Input.MouseEventHandler(gridContainer_MouseMove);
            this.gridContainer.MouseUp += new MouseButtonEventHandler(gridContainer_MouseUp);
            this.UpdateLayout();
            this.PreviewKeyDown += new KeyEventHandler(SynopticEditor_KeyDown);
            this.PreviewKeyUp += new KeyEventHandler(SynopticEditor_PreviewKeyUp);
            this.btnShowXaml.Click += new RoutedEventHandler(btnShowXaml_Click);
            this.btnShowOPC.Click += new RoutedEventHandler(btnShowOPC_Click);
            ClearSelection();
        }

        /// <summary>
        /// Toggles the XAML text panel. The OPC button is hidden while the panel is open, so at
        /// most one bottom panel is shown and the scroll area shares its row with it.
        /// </summary>
        void btnShowXaml_Click(object sender, RoutedEventArgs e) {
            if(this.xamlCodePanel.Visibility == Visibility.Collapsed)
            {
                this.btnShowOPC.Visibility = Visibility.Collapsed;
                this.xamlCodePanel.Visibility = Visibility.Visible;
                synopticscroll.SetValue(Grid.RowSpanProperty, 1);
            }
            else
            {
                this.btnShowOPC.Visibility = Visibility.Visible;
                synopticscroll.SetValue(Grid.RowSpanProperty, 2);
                this.xamlCodePanel.Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Same toggle for the OPC grid panel, hiding the XAML button while it is open.
        /// </summary>
        void btnShowOPC_Click(object sender, RoutedEventArgs e) {
            if (this.opcPanel.Visibility == Visibility.Collapsed) {
                this.btnShowXaml.Visibility = Visibility.Collapsed;
                this.opcPanel.Visibility = Visibility.Visible;
                synopticscroll.SetValue(Grid.RowSpanProperty, 1);
            } else {
                this.btnShowXaml.Visibility = Visibility.Visible;
                synopticscroll.SetValue(Grid.RowSpanProperty, 2);
                this.opcPanel.Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Any key release clears the modifier flag, even if another modifier is still held, and in
        /// path mode restores the move cursor.
        /// </summary>
        void SynopticEditor_PreviewKeyUp(object sender, System.Windows.Input.KeyEventArgs e) {
            m_shiftpressed = false;
            if (m_pathstreching)
                m_pathediting.Cursor = Cursors.SizeAll;
        }

        /// <summary>
        /// Central keyboard dispatcher: Shift/Ctrl flag, Delete, Ctrl+Z/C/V, arrow nudges, Space
        /// rotation and Escape.
        /// </summary>
        void SynopticEditor_KeyDown(object sender, System.Windows.Input.KeyEventArgs e) {
            if ((e.Key == Key.RightShift) || (e.Key == Key.LeftShift) ||
                (e.Key == Key.LeftCtrl) || (e.Key == Key.RightCtrl)) {
                m_shiftpressed = true;
                if (m_pathstreching)
                    m_pathediting.Cursor = m_AddMarkerCursor;
            }
            if (e.Key == Key.Delete) {
                DeleteSelection();
            }
            // Markers and selection are dropped before Undo because Undo rebuilds the canvas with
            // new elements, and references to the old ones would no longer be valid.
            if ((e.Key == Key.Z) && ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)) {
                ClearPathMarkers();
                ClearSelection();
                Undo();
                gridContainer.Focus();
            }
            if ((e.Key == Key.C) && ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)) {
                CopySelection();
            }
            if ((e.Key == Key.V) && ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)) {
                PasteSelection();
            }
            // Arrow nudge step: the canvas's SnapX when its own Snap flag is on (10 px with
            // defaults), otherwise 1 px. In path mode the path and every marker move together so
            // the markers stay on the vertices. CheckDragPropertyChanged then writes the new
            // position into the nodes with one undo step. The key is marked handled even with no
            // selection.
            if (e.Key == Key.Right) {
                if (m_iconContainer != null) {
                    double snapsize = 1;
                    if (m_containercanvas.Snap)
                        snapsize = m_containercanvas.SnapX;

                    if (!m_pathstreching) {
                        double oldleft = (double)m_iconContainer.GetValue(Canvas.LeftProperty);
                        m_iconContainer.SetValue(Canvas.LeftProperty, oldleft + snapsize);
                    } else {
                        double oldleft = (double)m_pathediting.GetValue(Canvas.LeftProperty);
                        m_pathediting.SetValue(Canvas.LeftProperty, oldleft + snapsize);
                        foreach (Ellipse el in this.m_pathmarkers) {
                            oldleft = (double)el.GetValue(Canvas.LeftProperty);
                            el.SetValue(Canvas.LeftProperty, oldleft + snapsize);
                        }
                    }
                    CheckDragPropertyChanged();
                }
                e.Handled = true;
            }
            // Left nudge, the mirror of Right: subtracts the horizontal step.
            if (e.Key == Key.Left) {
                if (m_iconContainer != null) {
                    double snapsize = 1;
                    if (m_containercanvas.Snap)
                        snapsize = m_containercanvas.SnapX;

                    if (!m_pathstreching) {
                        double oldleft = (double)m_iconContainer.GetValue(Canvas.LeftProperty);
                        m_iconContainer.SetValue(Canvas.LeftProperty, oldleft - snapsize);
                    } else {
                        double oldleft = (double)m_pathediting.GetValue(Canvas.LeftProperty);
                        m_pathediting.SetValue(Canvas.LeftProperty, oldleft - snapsize);
                        foreach (Ellipse el in this.m_pathmarkers) {
                            oldleft = (double)el.GetValue(Canvas.LeftProperty);
                            el.SetValue(Canvas.LeftProperty, oldleft - snapsize);
                        }
                    }
                    CheckDragPropertyChanged();
                }
                e.Handled = true;
            }
            // Up subtracts because canvas Y grows downward; the step comes from SnapY.
            if (e.Key == Key.Up) {
                if (m_iconContainer != null) {
                    double snapsize = 1;
                    if (m_containercanvas.Snap)
                        snapsize = m_containercanvas.SnapY;

                    if (!m_pathstreching) {
                        double oldtop = (double)m_iconContainer.GetValue(Canvas.TopProperty);
                        m_iconContainer.SetValue(Canvas.TopProperty, oldtop - snapsize);
                    } else {
                        double oldtop = (double)m_pathediting.GetValue(Canvas.TopProperty);
                        m_pathediting.SetValue(Canvas.TopProperty, oldtop - snapsize);
                        foreach (Ellipse el in this.m_pathmarkers) {
                            oldtop = (double)el.GetValue(Canvas.TopProperty);
                            el.SetValue(Canvas.TopProperty, oldtop - snapsize);
                        }
                    }
                    CheckDragPropertyChanged();
                }
                e.Handled = true;
            }
            // Down adds the vertical step, with the same path-mode handling as the other arrows.
            if (e.Key == Key.Down) {
                if (m_iconContainer != null) {
                    double snapsize = 1;
                    if (m_containercanvas.Snap)
                        snapsize = m_containercanvas.SnapY;

                    if (!m_pathstreching) {
                        double oldtop = (double)m_iconContainer.GetValue(Canvas.TopProperty);
                        m_iconContainer.SetValue(Canvas.TopProperty, oldtop + snapsize);
                    } else {
                        double oldtop = (double)m_pathediting.GetValue(Canvas.TopProperty);
                        m_pathediting.SetValue(Canvas.TopProperty, oldtop + snapsize);
                        foreach (Ellipse el in this.m_pathmarkers) {
                            oldtop = (double)el.GetValue(Canvas.TopProperty);
                            el.SetValue(Canvas.TopProperty, oldtop + snapsize);
                        }
                    }
                    CheckDragPropertyChanged();
                }
                e.Handled = true;
            }
            // Space turns the selection 90 degrees; with Ctrl held it turns -90 degrees.
            // RelativeRotate then rebuilds the selection.
            if (e.Key == Key.Space) {
                if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control) {
                    RelativeRotate(-90);
                } else if ((Keyboard.Modifiers & ModifierKeys.Control) == 0) {
                    RelativeRotate(90);
                }
            }
            // Escape leaves both selection and path-edit mode.
            if (e.Key == Key.Escape) {
                this.ClearSelection();
                this.ClearPathMarkers();
            }
        }

        /// <summary>
        /// Works out what to paste. Without "SESynoptics" data it does nothing. Data from another
        /// application instance replaces m_copyobjects with nodes parsed from the XAML strings and
        /// copies the referenced images. Data from this instance reuses m_copyobjects as they are,
        /// and an empty list ends the paste.
        /// </summary>
        private void PasteSelection() {
            if (System.Windows.Clipboard.ContainsData("SESynoptics")) {
                PasteObject clip = (PasteObject)System.Windows.Clipboard.GetData("SESynoptics");
                if (clip == null || clip.AppInstance != App.AppInstance || m_copyobjects.Count <= 0) {
                    if (clip != null && clip.AppInstance != App.AppInstance) {
                        m_copyobjects.Clear();
                        foreach (string str in clip.CopiedXaml) {
                            XamlCopiedObject xco = new XamlCopiedObject(str);
                            m_copyobjects.Add(xco);
                        }
                        // Destination image folder: project root, plus Images\ when AddImagesDir
                        // is set. Each URL has the source ProjectPath replaced by this folder:
                        // source "A\Images\x.png" with ProjectPath "A\" becomes "P\Images\x.png"
                        // without AddImagesDir, and "P\Images\Images\x.png" with it.
                        var projectpath = m_projectpath + @"\";
                        var imgfolder = projectpath;
                        if (clip.AddImagesDir)
                            imgfolder += @"Images\";
                        foreach (string str in clip.CopiedImageUrls) {
                            string newimgurl = str.Replace(clip.ProjectPath, imgfolder);
                            try {
                                // A file is copied only if its source lies under the clip's
                                // ProjectPath, its target lies under the image folder, and the
                                // target does not exist yet. Copy errors are swallowed so one bad
                                // image does not stop the paste.
                                if (IsInsideFolder(str, clip.ProjectPath) && IsInsideFolder(newimgurl, imgfolder) && !File.Exists(newimgurl)) {
                                    File.Copy(str, newimgurl);
                                }
                            } catch (Exception) {
                            }
                        }
                    } else {
                        if ((m_copyobjects.Count <= 0))
                            return;
                    }
                }
            } else
                return;

            // Everything pasted is added as a single undo step taken before any element is
            // created.
            ClearSelection();
            ClearPathMarkers();
            List<FrameworkElement> pasteelements = new List<FrameworkElement>();
            //aggiunge una undo
            double[] dx = new double[m_copyobjects.Count];
            double[] dy = new double[m_copyobjects.Count];
            int index = 0;

            AddUndo();

            //calcola il delta per ripristinare le posizioni originali delle icone
            double maxx = 0;
            double minx = 0;
            double maxy = 0;
            double miny = 0;
            this.gridContainer.Cursor = System.Windows.Input.Cursors.Wait;
            if (m_copyobjects.Count > 1) {
                double[] x = new double[m_copyobjects.Count];
                double[] y = new double[m_copyobjects.Count];
                double filex;
                double filey;
                foreach (XamlObject xamlo in m_copyobjects) {
                    // Positions are read from the nodes' Canvas.Left/Canvas.Top attributes with
                    // invariant culture.
                    x[index] = double.Parse((string)xamlo.GetAttribute("Canvas.Left"), NumberFormatInfo.InvariantInfo);
                    y[index] = double.Parse((string)xamlo.GetAttribute("Canvas.Top"), NumberFormatInfo.InvariantInfo);
                    index++;
                }
                filex = x[0];
                filey = y[0];
                for (int i = 0; i < m_copyobjects.Count; i++) {
                    dx[i] = x[i] - filex;
                    dy[i] = y[i] - filey;
                    if (dx[i] > maxx)
                        maxx = dx[i];
                    if (dx[i] < minx)
                        minx = dx[i];
                    if (dy[i] > maxy)
                        maxy = dy[i];
                    if (dy[i] < miny)
                        miny = dy[i];
                }
            }

            index = 0;
            List<System.Windows.FrameworkElement> icons = new List<FrameworkElement>();
            List<XamlObject> xamls = new List<XamlObject>();
            // The mouse position is read once, so all objects of a multi-paste share one anchor
            // and keep their relative layout.
            Point mpos = MouseUtilities.CorrectGetPosition(m_containercanvas);

            foreach (XamlObject xaml in m_copyobjects) {

                System.Windows.FrameworkElement el;
                XamlObject xamlobject;
                // A single object goes through the overload that reads the mouse position itself
                // and raises IconDropped. For several objects the shared anchor is used, no
                // per-object event is raised, and the results are gathered for IconsDropped.
                if (m_copyobjects.Count == 1)
                    el = AddControl(xaml.GetXaml(), true, out xamlobject);
                else {
                    string xml = xaml.GetXaml();
                    el = AddControl(xml, false, mpos, out xamlobject);
                    icons.Add(el);
                    xamls.Add(xamlobject);
                }
                pasteelements.Add(el);
                // AddControl has already placed the element at the snapped anchor; these values
                // are that anchor.
                double l1 = (double)el.GetValue(Canvas.LeftProperty);
                double t1 = (double)el.GetValue(Canvas.TopProperty);
                // Objects that land outside the canvas are pulled back inside by the group's
                // extent. With a single object, the extent is zero, so it is placed at the
                // nearest edge.
                if (l1 < 0)
                    l1 = -minx;
                if (t1 < 0)
                    t1 = -miny;
                if (l1 > m_containercanvas.Width)
                    l1 = m_containercanvas.Width - maxx;
                if (t1 > m_containercanvas.Height)
                    t1 = m_containercanvas.Height - maxy;
                // Final position is anchor plus offset: with the anchor at (300,200), the object
                // with offset (60,30) lands at (360,230).
                el.SetValue(Canvas.LeftProperty, l1 + dx[index]);
                el.SetValue(Canvas.TopProperty, t1 + dy[index]);
                // The node already holds the anchor written by AddControl, so the shifted position
                // has to be written to it as well.
                XamlParser.XamlObject nodo = m_file.GetNode(el);
                bool change = false;
                nodo.ModifyProperty("Canvas.Left", (double)el.GetValue(Canvas.LeftProperty), ref change);

                nodo.ModifyProperty("Canvas.Top", (double)el.GetValue(Canvas.TopProperty), ref change);


                index++;
            }

            // The whole pasted group becomes the new selection.
            AddToSelection(pasteelements);

            // One batch notification for a multi-paste; single pastes were already reported
            // through IconDropped.
            if (m_copyobjects.Count > 1 && IconsDropped != null)
                IconsDropped(this, new IconsDroppedEventArgs(icons, xamls));
            this.gridContainer.Cursor = System.Windows.Input.Cursors.Arrow;
        }

        /// <summary>
        /// Both paths go through GetFullPath so ".." segments are resolved before comparing. The
        /// folder gets a trailing separator so that "C:\Proj" does not match "C:\Project2\a.png".
        /// The comparison ignores case.
        /// </summary>
        private static bool IsInsideFolder(string path, string folder) {
            string full = System.IO.Path.GetFullPath(path);
            string root = System.IO.Path.GetFullPath(folder);
            if (!root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                root += System.IO.Path.DirectorySeparatorChar;
            return full.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Fills m_copyobjects with the nodes of the selected children (or of the edited path) and
        /// puts a PasteObject with their XAML and absolute image paths on the clipboard. The list
        /// is cleared first, so if the container has no content the list ends up empty and the
        /// clipboard is left untouched.
        /// </summary>
        private void CopySelection() {
            m_copyobjects.Clear();
            if (!m_pathstreching) {
                if (this.m_iconContainer.Content == null)
                    return;
                foreach (System.Windows.FrameworkElement child in (this.m_iconContainer.Content as System.Windows.Controls.Canvas).Children) {
                    XamlParser.XamlObject xamlobj = m_file.GetNode(child);

                    m_copyobjects.Add(xamlobj);

                }
            } else {
                XamlParser.XamlObject xamlobj = m_file.GetNode(m_pathediting);

                m_copyobjects.Add(xamlobj);

            }
            PasteObject clip = new PasteObject();
            foreach (XamlObject xamlobj in m_copyobjects) {
                string xml = xamlobj.GetXaml();
                // Image paths are taken from the Source attributes of the form
                // "/SelriVo;component/...". They become absolute file paths under the project, so
                // another instance or a library export can find the files.
                System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex("Source=\"/SelriVo;component/(.+?)\"");
                MatchCollection matches = regex.Matches(xml);

                clip.ProjectPath = m_projectpath +@"\";
                for(int i=0;i<matches.Count;i++ )
                {
                    // Example: Source="/SelriVo;component/Images/pump.png" with project folder P
                    // gives "P\Images\pump.png", with forward slashes turned into backslashes.
                    string ImageUrl = matches[i].Groups[1].Value;
                    ImageUrl = clip.ProjectPath +ImageUrl. Replace("/", "\\");
                    clip.CopiedImageUrls.Add(ImageUrl);
                
                }
                clip.CopiedXaml.Add(xml);
            }
            // Stamping the instance lets PasteSelection tell its own copies, which reuse
            // m_copyobjects, from copies made by another running instance.
            clip.AppInstance = App.AppInstance;
            System.Windows.Clipboard.SetData("SESynoptics", clip);

            // Focus goes back to the grid so keyboard shortcuts keep working after a menu command.
            this.gridContainer.Focus();
        }

        /// <summary>
        /// Deletes the selection as one undo step. For icons it also removes the OPC items they
        /// reference and the image resources found on their ImageSource properties, then takes each
        /// element out of the canvas and the model. In path mode only the edited path is removed.
        /// </summary>
        private void DeleteSelection() {
            if (!m_pathstreching) {
                if (m_iconContainer != null && m_iconContainer.Content != null) {
                    // The children are copied first because ClearSelection empties the container
                    // that holds them.
                    List<System.Windows.FrameworkElement> selection = new List<System.Windows.FrameworkElement>();
                    foreach (System.Windows.FrameworkElement child in (this.m_iconContainer.Content as System.Windows.Controls.Canvas).Children)
                        selection.Add(child);

                    ClearSelection();

                    // The configuration is cloned before AddUndo so the undo entry carries the OPC
                    // items as they were before the removals below.
                    m_lastundoopc = EditorHelper.CurrentProject.OPCConfiguration.Clone();
                    AddUndo();

                    System.Windows.FrameworkElement el = m_iconContainer.Content as System.Windows.FrameworkElement;

                    foreach (System.Windows.FrameworkElement sel in selection) {
                        if (sel is IconBase) {
                            // Item IDs come from the node's bindings plus any the icon adds itself
                            // through AddOtherItems.
                            List<string> itemids = m_file.GetNode(sel).GetItemIDs();
                            (sel as IconBase).AddOtherItems(ref itemids);
                            foreach (string item in itemids) {
                                EditorHelper.CurrentProject.RemoveOPCItem(item);
                            }
                        }
                        //usa la reflection per scorrere le proprietà del controllo: se trova una proprietà che contiene un'immagine la
                        //cerca e la elimina
                        var properties = sel.GetType().GetProperties();

                        foreach (var pi in properties) {
                            if (pi.PropertyType == typeof(ImageSource)) {
                                var source = pi.GetValue(sel, null) as ImageSource;
                                if (source != null) {

                                    EditorHelper.CurrentProject.RemoveImageResource(System.IO.Path.GetFileName(source.ToString()));
                                }
                            }
                        }

                        m_containercanvas.Children.Remove(sel);

                        // Removing the node as well keeps the saved XAML in step with the canvas.
                        m_file.RemoveNode(sel);
                        this.UpdateLayout();
                    }
                    FillXamlCode();
                    this.Focus();
                    return;
                }
            } else {
                // Markers go first; this undo entry reuses the current m_lastundoopc because a
                // path holds no OPC items.
                ClearPathMarkers();
                AddUndo();
                m_containercanvas.Children.Remove(m_pathediting);
                m_file.RemoveNode(m_pathediting);
                this.UpdateLayout();
                FillXamlCode();
            }
        }

        /// <summary>
        /// Pushes the current XAML text and m_lastundoopc as one step. When an eleventh entry
        /// arrives the oldest pair is dropped, so at most ten steps remain.
        /// </summary>
        private void AddUndo() {
            UndoList.Add(m_file.GetXamlCode());
            UndoListOPC.Add(m_lastundoopc);
            if (UndoList.Count > 10) {
                UndoList.RemoveAt(0);
                UndoListOPC.RemoveAt(0);
            }
        }

        /// <summary>
        /// Pops the newest pair, restores its OPC configuration object, reloads the model from the
        /// saved text and rebuilds the canvas. There is no redo, and an empty stack does nothing.
        /// </summary>
        private void Undo() {
            if (UndoList.Count >= 1) {
                var xaml = UndoList[UndoList.Count - 1];
                EditorHelper.CurrentProject.OPCConfiguration = UndoListOPC[UndoListOPC.Count - 1];
                UndoList.RemoveAt(UndoList.Count - 1);
                UndoListOPC.RemoveAt(UndoListOPC.Count - 1);
                m_file.Reload(xaml);
                FillSynoptic();
            }
        }

        /// <summary>
        /// Takes back the newest step when an operation that pushed it turned out to change
        /// nothing; each stack is checked on its own.
        /// </summary>
        private void RemoveUndo() {
            if (UndoList.Count >= 1) {
                UndoList.RemoveAt(UndoList.Count - 1);
            }
            if (UndoListOPC.Count >= 1) {
                UndoListOPC.RemoveAt(UndoListOPC.Count - 1);
            }
        }

        #endregion

        bool m_simulationmode = false;
        public bool Simulate {
            set { m_simulationmode = value; }
        }

        ScadaEngine m_simulationdatasource;

        #region Mouse events
        /// <summary>
        /// Proprietà usata per trascinare l'icona se è presselezionata (cliccata sopra)
        /// </summary>
        private Point? m_startpoint = null;

        /// <summary>
        /// Corner where the rubber band started, in canvas coordinates; gridContainer_MouseUp
        /// compares it with the rectangle's Left/Top to find the drag direction.
        /// </summary>
        private Nullable<System.Windows.Point> m_selectingstartpoint;
        /// <summary>
        /// Delegates to the node linked to the element.
        /// </summary>
        public bool HasBinding(FrameworkElement source, string propertyname) {
            return m_file.GetNode(source).HasBinding(propertyname);
        }
        /// <summary>
        /// Returns an empty list when the element has no node, otherwise the node's binding pairs.
        /// </summary>
        public List<Tuple<string,string>> GetBindings(FrameworkElement source)
        {
            List<Tuple<string, string>> borigen = new List<Tuple<string, string>>();
            XamlParser.XamlObject x = m_file.GetNode(source);
            if(x!=null)
            borigen.AddRange(x.GetBindings());
            return borigen;
        }
        public XamlParser.XamlObject GetNode(FrameworkElement source) {
            return m_file.GetNode(source);
        }
        /// <summary>
        /// Ritrova la SEBinding collegata alla proprietà di source indicata da propertyname
        /// </summary>
        /// <param name="source"></param>
        /// <param name="propertyname"></param>
        /// <returns></returns>
        public SelriVo.Runtime.SEBinding GetBinding(FrameworkElement source,string propertyname) {
            // Finds the public static "<name>Property" field, inherited ones included; "Value"
            // looks up ValueProperty. The name has to match such a field. The result is the
            // binding on that property if it is an SEBinding, otherwise null.
            if (source == null)
                return null;
            DependencyProperty dp = (DependencyProperty)source.GetType().GetField(propertyname + "Property", BindingFlags.Public | BindingFlags.Static | BindingFlags.FlattenHierarchy).GetValue(null);
            BindingExpression exp = source.GetBindingExpression(dp);
            if (exp != null) {
                return exp.ParentBinding as SEBinding;
            }
            return null;
        }
        /// <summary>
        /// Every mouse release inside the grid resets the cursor, ends the rubber band's capture
        /// and commits any moved or resized geometry.
        /// </summary>
        void gridContainer_PreviewMouseUp(object sender, MouseButtonEventArgs e) {
            this.gridContainer.Cursor = System.Windows.Input.Cursors.Arrow;
            if (m_selectionrect != null) {
                m_selectionrect.ReleaseMouseCapture();
            }
            CheckDragPropertyChanged();
        }

        /// <summary>
        /// Finito il resize di un controllo registra la nuova dimensione
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void m_iconContainer_EndResizeChanged(object sender, EventArgs e) {
            // Commits the size reached at the end of a container resize.
            CheckDragPropertyChanged();
        }

        /// <summary>
        /// Writes the container's rotation to every selected node as one undo step, taken back if
        /// nothing changed. A single selected child that is not an IconBase is skipped. The stored
        /// angle is taken modulo 360: an event angle of 450 is stored as 90.
        /// </summary>
        private void m_iconContainer_EndRotateChanged(object sender, IconContainer.EndRotateChangedEventArgs e) {
            bool change = false;
            if (m_iconContainer.Content is System.Windows.Controls.Canvas) {
                var can = m_iconContainer.Content as System.Windows.Controls.Canvas;
                if ((can.Children.Count == 1)) {
                    if (!(can.Children[0] is IconBase))
                        return;
                }
            }
            change = false;
            AddUndo();
            foreach (XamlObject xamlo in m_xamlSelectionObjects) {
                var oldangle = xamlo.GetAttribute("RotationAngle");
                double oldangledouble = 0;
                xamlo.ModifyProperty("RotationAngle", (e.Angle + oldangledouble) % 360, ref change);
                if (IconModified != null)
                    IconModified(this, new IconModifiedEventArgs(xamlo.Visual));
            }
            if (change == false)
                RemoveUndo();
            FillXamlCode();
        }

        /// <summary>
        /// Verifica se le proprietà di Canvas.Left e Canvas.Top dell'elemento sono variate: se sì esegue il modify della xaml iconcontainer
        /// </summary>
        private void CheckDragPropertyChanged() {
            // Compares the on-screen geometry of each selected object with its node and writes any
            // differences. The first difference found pushes a single AddUndo, so a whole drag
            // becomes one step; nothing pushes a step when nothing differs. Width and Height are
            // checked only when exactly one object is selected, against the node's
            // OldWidth/OldHeight. IconModified is raised for every selected object either way, and
            // the XAML text is refreshed.
            bool change = false;
            bool change2 = false;
            int i = 0;
            foreach (var xamlo in m_xamlSelectionObjects) {
                if (m_pathstreching) {
                    // In path mode the size comes from the marker bounding box that el_MouseMove
                    // computed.
                    if (m_pathediting.Width != xamlo.OldWidth && m_xamlSelectionObjects.Count == 1) {
                        if (!change) {
                            AddUndo();

                        }
                        change = true;
                        change2 = true;
                        xamlo.ModifyProperty("Width", m_pathediting.Width, ref change2);

                    }
                    if (m_pathediting.Height != xamlo.OldHeight && m_xamlSelectionObjects.Count == 1) {
                        if (!change) {
                            AddUndo();

                        }
                        change = true;
                        change2 = true;
                        xamlo.ModifyProperty("Height", m_pathediting.Height, ref change2);
                    }
                    // ModifyPropertyWillChange is asked before ModifyProperty so the undo snapshot
                    // is taken while the node still holds the old value; the other order would
                    // store the new state.
                    if (xamlo.ModifyPropertyWillChange("Canvas.Left", System.Windows.Controls.Canvas.GetLeft(m_pathediting) + this.Offsetx(i))) {
                        if (!change) {
                            this.AddUndo();

                        }
                        change = true;
                        xamlo.ModifyProperty("Canvas.Left", System.Windows.Controls.Canvas.GetLeft(m_pathediting) + this.Offsetx(i), ref change2);
                    }
                    if (xamlo.ModifyPropertyWillChange("Canvas.Top", System.Windows.Controls.Canvas.GetTop(m_pathediting) + this.Offsety(i))) {
                        if (!change) {
                            this.AddUndo();

                        }
                        change = true;
                        xamlo.ModifyProperty("Canvas.Top", System.Windows.Controls.Canvas.GetTop(m_pathediting) + this.Offsety(i), ref change2);
                    }
                    // The data string rebuilt from the markers replaces the node's Data.
                    if (xamlo.ModifyPropertyWillChange("Data", m_editingdatapath)) {
                        if (!change) {
                            this.AddUndo();
                        }
                        change = true;
                        xamlo.ModifyProperty("Data", m_editingdatapath, ref change2);

                    }
                    // i walks the selection in list order and picks the matching per-object offset
                    // through Offsetx/Offsety.
                    i += 1;
                    if (IconModified != null)
                        IconModified(this, new IconModifiedEventArgs(xamlo.Visual));

                } else {



                    if (m_iconContainer.Width != xamlo.OldWidth && m_xamlSelectionObjects.Count == 1) {
                        if (!change) {
                            AddUndo();

                        }
                        change = true;
                        change2 = true;
                        xamlo.ModifyProperty("Width", m_iconContainer.Width, ref change2);

                    }
                    if (m_iconContainer.Height != xamlo.OldHeight && m_xamlSelectionObjects.Count == 1) {
                        if (!change) {
                            AddUndo();

                        }

                        change = true;
                        change2 = true;
                        xamlo.ModifyProperty("Height", m_iconContainer.Height, ref change2);
                    }
                    // Node position is container position plus the object's offset inside it:
                    // container Left 200 and offset 35 give Canvas.Left 235.
                    if (xamlo.ModifyPropertyWillChange("Canvas.Left", System.Windows.Controls.Canvas.GetLeft(m_iconContainer) + this.Offsetx(i))) {
                        if (!change) {
                            this.AddUndo();

                        }
                        change = true;
                        xamlo.ModifyProperty("Canvas.Left", System.Windows.Controls.Canvas.GetLeft(m_iconContainer) + this.Offsetx(i), ref change2);
                    }
                    if (xamlo.ModifyPropertyWillChange("Canvas.Top", System.Windows.Controls.Canvas.GetTop(m_iconContainer) + this.Offsety(i))) {
                        if (!change) {
                            this.AddUndo();

                        }
                        change = true;
                        xamlo.ModifyProperty("Canvas.Top", System.Windows.Controls.Canvas.GetTop(m_iconContainer) + this.Offsety(i), ref change2);
                    }
                    i += 1;
                    if (IconModified != null)
                        IconModified(this, new IconModifiedEventArgs(xamlo.Visual));
                }
            }
            FillXamlCode();
        }

        /// <summary>
        /// In path mode the path itself is positioned, so the offset is 0; otherwise the value is
        /// the container's stored offset for selection index i.
        /// </summary>
        private double Offsetx(int i) {
            if (m_pathstreching)
                return 0;
            return m_iconContainer.m_offsetx[i];
        }
        private double Offsety(int i) {
            if (m_pathstreching)
                return 0;
            return m_iconContainer.m_offsety[i];
        }
        /// <summary>
        /// Applies one value from the property editor to both the element and its node. The CLR
        /// property is found by reflection; attached names such as "Canvas.Left" have none, so they
        /// take their own branches. Every change except position and size pushes an undo step
        /// first. ImageSource values load the file from the project Images folder and store a
        /// component path in the node.
        /// </summary>
        public void ChangeProperty(PropertyEditor.PropertyChangedEventArgs e) {
            if ((e.Owner is SynopticCanvas) && (e.PropertyName == "Group"))
                m_synoptic.Area = (string)e.NewValue;

            PropertyInfo pi = e.Owner.GetType().GetProperty(e.PropertyName);
            bool changed = false;
            XamlParser.XamlObject xamlo = m_file.GetNode(e.Owner as FrameworkElement);

            if (xamlo != null) {
                if ((e.PropertyName != "Canvas.Left") && (e.PropertyName != "Canvas.Top") && (e.PropertyName != "Width") && (e.PropertyName != "Height")) {
                    AddUndo();
                }
                if ((pi != null) && (pi.PropertyType == typeof(ImageSource))) {
                    // A null or empty value clears the image on the element and empties the
                    // attribute.
                    if ((e.NewValue == null) || (((e.NewValue is string)) && (e.NewValue as string) == "")) {
                        pi.SetValue(e.Owner, null, null);
                        xamlo.ModifyProperty(pi.Name, "", ref changed);

                        return;
                    }

                    string fname = (string)e.NewValue;

                    // The image is always looked up by file name in <project>\Images. OnLoad
                    // caching and IgnoreImageCache make the bitmap read the file now and not from
                    // a cached copy.
                    Uri uri = new System.Uri("file:///" + m_projectpath+@"\Images\"+ System.IO.Path.GetFileName(fname), UriKind.RelativeOrAbsolute);
                    BitmapImage bitmap = new System.Windows.Media.Imaging.BitmapImage();
                    bitmap.BeginInit();
                    bitmap.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
                    bitmap.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache;
                    bitmap.UriSource = uri;
                    bitmap.EndInit();
                    if (((e.Owner is ExtendedImage) && (e.PropertyName == "BackgroundImageSource")) ||
                        ((e.Owner is SwitchImage) && ((e.PropertyName == "Image0Source") || (e.PropertyName == "Image1Source")))) {
                        // The bitmap is scaled by 60/340 and rounded to a multiple of 10, at least
                        // 10. A 680x340 bitmap gives h=120, which goes to Width, and w=60, which
                        // goes to Height.
                        double h = (bitmap.Width / 340 * 60);
                        double w = (bitmap.Height / 340) * 60;
                        h = Math.Max(10, Math.Round(Math.Round((double)h / 10) * 10));
                        w = Math.Max(10, Math.Round(Math.Round((double)w / 10) * 10));
                        if (e.Owner is ExtendedImage) {
                            (e.Owner as ExtendedImage).Width = h;
                            (e.Owner as ExtendedImage).Height = w;
                        } else if (e.Owner is SwitchImage) {
                            (e.Owner as SwitchImage).Width = h;
                            (e.Owner as SwitchImage).Height = w;
                        }
                        xamlo.ModifyProperty("Width", h, ref changed);
                        xamlo.ModifyProperty("Height", w, ref changed);
                    }
                    Image img = new Image();
                    img.Source = bitmap;
                    pi.SetValue(e.Owner, bitmap, null);
                    // The node keeps the component form of the path; FillSynoptic turns it back
                    // into a file URI when loading.
                    xamlo.ModifyProperty(pi.Name, "/SelriVo;component/Images/" + System.IO.Path.GetFileName(fname), ref changed);
                    return;

                } else
                    if (pi != null) {
                        // Snap settings edited on the canvas also update the static values that
                        // the snapping handlers read.
                        if (e.PropertyName == "SnapX") {
                            SnapX = (int)e.NewValue;
                        } else if (e.PropertyName == "SnapY") {
                            SnapY = (int)e.NewValue;
                        } else if (e.PropertyName == "Snap") {
                            Snap = (bool)e.NewValue;
                        } else if (e.PropertyName == "ShowGrid") {
                            ShowGrid = (bool)e.NewValue;
                        } else if ((e.PropertyName == "RotationAngle") || (e.PropertyName == "FlipV") || (e.PropertyName == "FlipH")) {
                            List<System.Windows.FrameworkElement> oldselection = new List<FrameworkElement>();
                            foreach (System.Windows.FrameworkElement child in m_iconContainer.m_selectedelements)
                                oldselection.Add(child);
                            ClearSelection();
                            pi.SetValue(e.Owner, e.NewValue, null);
                            AddToSelection(oldselection);
                        }
                        if ((e.PropertyName != "RotationAngle") && (e.PropertyName != "FlipV") && (e.PropertyName != "FlipH"))
                            pi.SetValue(e.Owner, e.NewValue, null);
                    } else if (e.PropertyName == "Canvas.Left") {
                        if ((m_iconContainer.Content as System.Windows.Controls.Canvas).Children.Contains(e.Owner as FrameworkElement))
                            System.Windows.Controls.Canvas.SetLeft(this.m_iconContainer, (double)e.NewValue);
                        else
                            System.Windows.Controls.Canvas.SetLeft(e.Owner as FrameworkElement, (double)e.NewValue);
                    } else if (e.PropertyName == "Canvas.Top") {
                        if ((m_iconContainer.Content as System.Windows.Controls.Canvas).Children.Contains(e.Owner as FrameworkElement))
                            System.Windows.Controls.Canvas.SetTop(this.m_iconContainer, (double)e.NewValue);
                        else
                            System.Windows.Controls.Canvas.SetTop(e.Owner as FrameworkElement, (double)e.NewValue);
                    }

                // Each branch except the ImageSource ones ends here: node update, XAML refresh,
                // and a notice to the icon itself.
                xamlo.ModifyProperty(e.PropertyName, e.NewValue, ref changed);
                FillXamlCode();
                if ((e.Owner != null) && (e.Owner is SelriVo.Icons.IconBase)) {
                    (e.Owner as SelriVo.Icons.IconBase).PropertyIsChangedFromDesigner(e.PropertyName, e.NewValue);
                }
            }
        }
        /// <summary>
        /// Collects number pairs of the form "x;y" from a geometry string; "M10;20L30;40" gives
        /// (10,20) and (30,40). Tokens not joined by ";" are not matched.
        /// </summary>
        private List<Point> ParseGeometry(string geometry) {
            List<Point> points = new List<Point>();
            string regexp = @"(?<pointX>[-+]?[0-9]*\.?[0-9]*);(?<pointY>[-+]?[0-9]*\.?[0-9]*)";
            Regex cntx = new Regex(regexp);
            MatchCollection matches = cntx.Matches(geometry);
            foreach (Match mt in matches) {
                Point p = new Point();
                p.X = double.Parse(mt.Groups["pointX"].Value);
                p.Y = double.Parse(mt.Groups["pointY"].Value);
                points.Add(p);
            }
            return points;
        }
        /// <summary>
        /// Ends a marker drag and commits the resulting path data and size.
        /// </summary>
        void el_MouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            m_pathmarkermoving = false;
            (sender as System.Windows.Shapes.Ellipse).ReleaseMouseCapture();
            CheckDragPropertyChanged();
        }

        /// <summary>
        /// With Shift or Ctrl held in path mode, a click deletes the marker, but only while at
        /// least three exist so the path keeps two points. The geometry is rebuilt from the
        /// remaining markers by calling el_MouseMove with a null event on marker 0, committed, and
        /// Reselect recreates the markers. Otherwise the click starts a drag with mouse capture.
        /// </summary>
        void el_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            if (m_pathstreching && m_shiftpressed && m_pathmarkers.Count >= 3) {
                var source = sender as Ellipse;
                m_pathmarkers.Remove(source);
                m_containercanvas.Children.Remove(source);
                el_MouseMove(m_pathmarkers[0], null);
                m_pathediting.Data = Geometry.Parse(m_editingdatapath);
                CheckDragPropertyChanged();
                Reselect();
                m_shiftpressed = false;
                return;
            }
            m_pathmarkermoving = true;
            (sender as System.Windows.Shapes.Ellipse).CaptureMouse();
            e.Handled = true;
        }

        /// <summary>
        /// Hovering with the button up only changes the cursor. Dragging (or a call with a null
        /// event, which keeps the marker in place) snaps the marker centre, then rebuilds the path
        /// from all marker centres. The path moves to the padded bounding-box corner and its data
        /// is written relative to that corner.
        /// </summary>
        void el_MouseMove(object sender, System.Windows.Input.MouseEventArgs e) {
            if ((e != null) && (m_pathstreching && m_shiftpressed && (e.LeftButton == MouseButtonState.Released))) {
                (sender as Ellipse).Cursor = m_DeleteMarkerCursor;
                return;
            }
            if ((e != null) && (m_pathstreching && (m_shiftpressed == false) && (e.LeftButton == MouseButtonState.Released))) {
                (sender as Ellipse).Cursor = Cursors.Hand;
                return;
            }
            if ((e == null) || ((m_pathstreching && (e.LeftButton == MouseButtonState.Pressed)))) {
                var source = sender as System.Windows.Shapes.Ellipse;
                System.Windows.Point? currentpoint;
                if (e == null) {

                    double x = (double)source.GetValue(Canvas.LeftProperty) + source.Width / 2;
                    double y = (double)source.GetValue(Canvas.TopProperty) + source.Height / 2;
                    currentpoint = new System.Windows.Point(x, y);

                } else {

                    currentpoint = e.GetPosition(m_containercanvas);
                }
                double deltax = currentpoint.Value.X;
                double deltay = currentpoint.Value.Y;
                if (Snap) {
                    // Snapping truncates to a multiple of the step: 137 with SnapX 10 becomes 130.
                    deltax = (int)deltax - ((int)deltax % SnapX);
                    deltay = (int)deltay - ((int)deltay % SnapY);
                }
                source.Cursor = Cursors.Hand;
                source.SetValue(Canvas.LeftProperty, deltax - source.Width / 2);
                source.SetValue(Canvas.TopProperty, deltay - source.Height / 2);
                double minx = double.MaxValue;
                double miny = double.MaxValue;
                double maxx = double.MinValue;
                double maxy = double.MinValue;
                foreach (Ellipse el in this.m_pathmarkers) {
                    double x = (double)el.GetValue(Canvas.LeftProperty) + el.Width / 2;
                    double y = (double)el.GetValue(Canvas.TopProperty) + el.Height / 2;
                    if (x < minx)
                        minx = x;
                    if (y < miny)
                        miny = y;
                    if (x > maxx)
                        maxx = x;
                    if (y > maxy)
                        maxy = y;
                }
                // The box grows by twice the stroke thickness on every side; a stroke of 2 adds 4
                // px each way.
                minx -= m_pathediting.StrokeThickness * 2;
                miny -= m_pathediting.StrokeThickness * 2;
                maxx += m_pathediting.StrokeThickness * 2;
                maxy += m_pathediting.StrokeThickness * 2;
                m_pathediting.SetValue(Canvas.LeftProperty, minx);
                m_pathediting.SetValue(Canvas.TopProperty, miny);
                double first_x = (double)m_pathmarkers[0].GetValue(Canvas.LeftProperty) + m_pathmarkers[0].Width / 2;
                double first_y = (double)m_pathmarkers[0].GetValue(Canvas.TopProperty) + m_pathmarkers[0].Height / 2;
                // Example: centres (50,40), (90,40), (90,80) with stroke 1 give a corner of
                // (48,38), data "M2.0,2.0L42.0,2.0L42.0,42.0" and a size of 44x44.
                string geom = string.Format(NumberFormatInfo.InvariantInfo, "M{0:0.0},{1:0.0}", first_x - minx, first_y - miny);
                for (int i = 1; i < this.m_pathmarkers.Count; i++) {
                    Ellipse el = this.m_pathmarkers[i];
                    double x = (double)el.GetValue(Canvas.LeftProperty) - minx + el.Width / 2;
                    double y = (double)el.GetValue(Canvas.TopProperty) - miny + el.Height / 2;
                    geom += string.Format(NumberFormatInfo.InvariantInfo, "L{0:0.0},{1:0.0}", x, y);
                }
                if (m_pathisclosed)
                    geom += "Z";
                m_pathediting.Width = maxx - minx;
                m_pathediting.Height = maxy - miny;
                m_editingdatapath = geom;
                m_pathediting.Data = Geometry.Parse(geom);
            }
        }
        /// <summary>
        /// Drags the whole path: its new corner is the mouse position minus the grab offset,
        /// snapped. Each marker is placed at that corner plus its parsed vertex minus 4. The number
        /// of markers must equal the number of parsed points, otherwise an exception is thrown.
        /// </summary>
        void m_pathediting_MouseMove(object sender, System.Windows.Input.MouseEventArgs e) {
            if ((m_pathstreching) && (e.LeftButton == MouseButtonState.Pressed)) {
                System.Windows.Point? current_mouse_point = e.GetPosition(m_containercanvas);
                double deltax = current_mouse_point.Value.X - m_patheditingstartpoint.X;
                double deltay = current_mouse_point.Value.Y - m_patheditingstartpoint.Y;
                if (Snap) {
                    deltax = (int)deltax - ((int)deltax % SnapX);
                    deltay = (int)deltay - ((int)deltay % SnapY);
                }
                m_pathediting.SetValue(Canvas.LeftProperty, deltax);
                m_pathediting.SetValue(Canvas.TopProperty, deltay);
                string geom = (m_pathediting.Data as StreamGeometry).ToString();
                List<Point> points = ParseGeometry(geom);
                int i = 0;
                if (this.m_pathmarkers.Count == points.Count) {
                    foreach (Ellipse el in this.m_pathmarkers) {
                        el.SetValue(Canvas.LeftProperty, deltax + points[i].X - 4);
                        el.SetValue(Canvas.TopProperty, deltay + points[i].Y - 4);
                        i++;
                    }
                } else 
                    throw new System.Exception();
            }
        }

        /// <summary>
        /// Ends a whole-path drag; the commit comes from the grid's PreviewMouseUp.
        /// </summary>
        void m_pathediting_MouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            m_pathediting.ReleaseMouseCapture();
            this.m_pathmarkermoving = false;
        }
        /// <summary>
        /// With a modifier held, inserts a marker after the first pair of neighbouring markers
        /// whose Left/Top box, widened by 5 px, contains the click, so it becomes a new vertex
        /// between them. The geometry is rebuilt only once a marker moves. Without a modifier, the
        /// grab offset is recorded and the path captures the mouse.
        /// </summary>
        void m_pathediting_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            if (m_shiftpressed) {
                m_shiftpressed = false;
                System.Windows.Point? current_mouse_point = e.GetPosition(m_containercanvas);
                for (int i = 0; i < this.m_pathmarkers.Count - 1; i++) {
                    double leftp1 = (double)this.m_pathmarkers[i].GetValue(Canvas.LeftProperty);
                    double leftp2 = (double)this.m_pathmarkers[i + 1].GetValue(Canvas.LeftProperty);
                    double topp1 = (double)this.m_pathmarkers[i].GetValue(Canvas.TopProperty);
                    double topp2 = (double)this.m_pathmarkers[i + 1].GetValue(Canvas.TopProperty);
                    if (leftp1 > leftp2) {
                        double d3 = leftp1;
                        leftp1 = leftp2;
                        leftp2 = d3;
                    }
                    if (topp1 > topp2) {
                        double d3 = topp1;
                        topp1 = topp2;
                        topp2 = d3;
                    }
                    if ((current_mouse_point.Value.X >= leftp1-5) && (current_mouse_point.Value.X <= leftp2+5) &&
                       (current_mouse_point.Value.Y >= topp1-5) && (current_mouse_point.Value.Y <= topp2+5)) {
                        var el = new Ellipse();
                        el.Width = 8;
                        el.Height = 8;
                        el.Stroke = null;
                        el.Cursor = Cursors.Hand;
                        el.Fill = new RadialGradientBrush(System.Windows.Media.Colors.White,
                            System.Windows.Media.Color.FromArgb(255, 0, 0, 160));
                        el.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(this.el_MouseLeftButtonDown);
                        el.MouseMove += new System.Windows.Input.MouseEventHandler(this.el_MouseMove);
                        el.MouseLeftButtonUp += new System.Windows.Input.MouseButtonEventHandler(this.el_MouseLeftButtonUp);
                        m_containercanvas.Children.Add(el);
                        el.SetValue(Canvas.LeftProperty, current_mouse_point.Value.X - 4);
                        el.SetValue(Canvas.TopProperty, current_mouse_point.Value.Y - 4);
                        m_pathmarkers.Insert(i + 1, el);
                        return;
                    }
                }
                return;
            }
            System.Windows.Point? startp = e.GetPosition(m_containercanvas);
            double l = (double)m_pathediting.GetValue(Canvas.LeftProperty);
            double t = (double)m_pathediting.GetValue(Canvas.TopProperty);
            this.m_patheditingstartpoint = new System.Windows.Point(startp.Value.X - l, startp.Value.Y-t);
            m_pathediting.CaptureMouse();
        }
        #endregion
        /// <summary>
        /// Detaches the path handlers, removes every marker from the canvas and leaves path mode.
        /// m_pathediting keeps its value.
        /// </summary>
        public void ClearPathMarkers() {
            if (m_pathediting != null) {
                m_pathediting.MouseLeftButtonDown -= new System.Windows.Input.MouseButtonEventHandler(this.m_pathediting_MouseLeftButtonDown);
                m_pathediting.MouseLeftButtonUp -= new System.Windows.Input.MouseButtonEventHandler(this.m_pathediting_MouseLeftButtonUp);
                m_pathediting.MouseMove -= new System.Windows.Input.MouseEventHandler(this.m_pathediting_MouseMove);
            }
            foreach (Ellipse el in m_pathmarkers)
                m_containercanvas.Children.Remove(el);
            m_pathmarkers.Clear();
            if (this.m_pathstreching) {
                if (m_pathediting != null)
                    m_pathediting.Cursor = System.Windows.Input.Cursors.Arrow;
                m_pathstreching = false;
            }
        }
        /// <summary>
        /// Rebuilds the selection from current state. In path mode the markers are recreated from
        /// the path's present geometry; otherwise the same elements are cleared and added again so
        /// a new container wraps them.
        /// </summary>
        public void Reselect() {
            if (m_pathstreching) {
                List<System.Windows.FrameworkElement> topath = new List<FrameworkElement>();
                topath.Add(m_pathediting);
                ClearPathMarkers();
                AddToSelection(topath); 
                return;
            }
            List<System.Windows.FrameworkElement> oldselection = new List<FrameworkElement>();
            foreach (System.Windows.FrameworkElement child in m_iconContainer.m_selectedelements)
                oldselection.Add(child);
            ClearSelection();
            AddToSelection(oldselection);

        }
        /// <summary>
        /// One Path with StreamGeometry data, outside path mode, enters vertex editing: one marker
        /// per parsed point and a normalised data string. A single Path with any other data type
        /// ends up with nothing selected. Any other set, outside path mode, gets a new
        /// IconContainer with its command events wired to this editor. In path mode neither branch
        /// runs.
        /// </summary>
        private void AddToSelection(System.Collections.Generic.List<System.Windows.FrameworkElement> elements) {

            if (((elements.Count == 1) && (elements[0] is System.Windows.Shapes.Path)) && (m_pathstreching == false)) {
                ClearSelection();
                ClearPathMarkers();
                System.Windows.Media.StreamGeometry geom = (elements[0] as System.Windows.Shapes.Path).Data as System.Windows.Media.StreamGeometry;
                if (geom != null) {
                    m_pathstreching = true;
                    m_pathediting = (elements[0] as System.Windows.Shapes.Path);
                    m_pathediting.Cursor = Cursors.SizeAll;
                    m_pathediting.MouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(this.m_pathediting_MouseLeftButtonDown);
                    m_pathediting.MouseLeftButtonUp += new System.Windows.Input.MouseButtonEventHandler(this.m_pathediting_MouseLeftButtonUp);
                    m_pathediting.MouseMove += new System.Windows.Input.MouseEventHandler(this.m_pathediting_MouseMove);

                    double left = (double)elements[0].GetValue(Canvas.LeftProperty);
                    double top = (double)elements[0].GetValue(Canvas.TopProperty);
                    string geometry = geom.ToString();
                    if (geometry != "") {
                        List<Point> points = ParseGeometry(geometry);
                        // Only a lowercase "z" in the geometry text marks the path as closed.
                        if (geometry.Contains("z"))
                            this.m_pathisclosed = true;
                        else
                            this.m_pathisclosed = false;
                        // Rewrites the points with one decimal and invariant culture: (0,0),(40,0)
                        // gives "M0.0,0.0L40.0,0.0".
                        string geom2 = string.Format(NumberFormatInfo.InvariantInfo, "M{0:0.0},{1:0.0}", points[0].X, points[0].Y);
                        int i = 0;
                        foreach (var po in points) {
                            if (i > 0) { 
                            geom2+=string.Format(NumberFormatInfo.InvariantInfo, "L{0:0.0},{1:0.0}", points[i].X, points[i].Y);
                            }
                            i++;
                            Ellipse el2 = new System.Windows.Shapes.Ellipse();
                            el2.Width = 8;
                            el2.Height = 8;
                            el2.Stroke = null;
                            el2.Cursor = Cursors.Hand;
                            el2.Fill = new RadialGradientBrush(System.Windows.Media.Colors.White,
                                System.Windows.Media.Color.FromArgb(255, 0, 0, 160));
                            el2.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(this.el_MouseLeftButtonDown);
                            el2.MouseMove += new System.Windows.Input.MouseEventHandler(this.el_MouseMove);
                            el2.MouseLeftButtonUp += new System.Windows.Input.MouseButtonEventHandler(this.el_MouseLeftButtonUp);

                            m_containercanvas.Children.Add(el2);
                            // Geometry points are relative to the path, so the path's Left/Top is
                            // added; -4 centres the 8 px marker on the point.
                            el2.SetValue(Canvas.LeftProperty, left + po.X - 4);
                            el2.SetValue(Canvas.TopProperty, top + po.Y - 4);
                            m_pathmarkers.Add(el2);
                        }
                        if(m_pathisclosed)
                            geom2+="Z";
                        m_editingdatapath = geom2;
                    }
                    foreach (System.Windows.FrameworkElement el in elements) {
                        var xamlo = m_file.GetNode(el);
                        if (xamlo != null) {
                            if (IconSelected != null)
                                IconSelected(this, new IconSelectedEventArgs(el));
                            m_xamlSelectionObjects.Add(xamlo);
                        }
                    }
                    if (elements.Count > 1)
                        this.IconSelected(this, new IconSelectedEventArgs(null));
                    // Run at once so the node receives the normalised data string if it differs,
                    // as its own undo step.
                    CheckDragPropertyChanged();
                    return;
                } 
            } else if (m_pathstreching == false) {
                m_xamlSelectionObjects.Clear();
                // A new container is built for every selection, and the container's
                // Copy/Paste/Delete/ExportLib/DoubleClick requests are routed to this editor's
                // commands.
                m_iconContainer = new IconContainer(m_containercanvas);
                m_iconContainer.EndResizeChanged += new EventHandler(m_iconContainer_EndResizeChanged);
                m_iconContainer.EndRotateChanged += new EventHandler<IconContainer.EndRotateChangedEventArgs>(m_iconContainer_EndRotateChanged);
                m_iconContainer.Copy += new EventHandler(m_iconContainer_Copy);
                m_iconContainer.Paste += new EventHandler(m_iconContainer_Paste);
                m_iconContainer.Delete += new EventHandler(m_iconContainer_Delete);
                m_iconContainer.ExportLib += new EventHandler(CommandExportLibrary);
                m_iconContainer.CommandLink += m_iconContainer_DoubleClick;
                m_iconContainer.DoubleClick += new EventHandler(m_iconContainer_DoubleClick);
                this.m_containercanvas.UpdateLayout();
                if (m_iconContainer != null)
                    m_iconContainer.ClearSelection();
                foreach (System.Windows.FrameworkElement el in elements) {
                    XamlParser.XamlObject xamlo = m_file.GetNode(el);
                    if (xamlo != null) {
                        // IconSelected is raised only for a single element; multi-selections do
                        // not raise it here.
                        if (IconSelected != null && (elements.Count == 1))
                            IconSelected(this, new IconSelectedEventArgs(el));
                        m_xamlSelectionObjects.Add(xamlo);
                    }
                }
                // The container takes the elements and records their offsets, which
                // Offsetx/Offsety read later.
                m_iconContainer.AddToSelection(elements);
                CheckDragPropertyChanged();
            }
        }

        private void m_iconContainer_Delete(object sender, EventArgs e) {
            DeleteSelection();
        }

        private void m_iconContainer_Copy(object sender, EventArgs e) {
            CopySelection();
        }

        private void m_iconContainer_Paste(object sender, EventArgs e) {
            PasteSelection();
        }

        /// <summary>
        /// Double-click presses the first tag-edit button of the property editor by raising its
        /// Click event, or opens the default property when there is none.
        /// </summary>
        private void m_iconContainer_DoubleClick(object sender, EventArgs e) {
            if (PropertyEditor.ModifyTagButtons.Count > 0) {
                PropertyEditor.ModifyTagButtons[0].RaiseEvent(new RoutedEventArgs(ButtonBase.ClickEvent));
            } else {
                PropertyEditor.OpenDefaultProperty();
            }
        }

        /// <summary>
        /// Grows the rubber band while the button is held, and finishes it if the button was
        /// released without a MouseUp arriving here.
        /// </summary>
        private void gridContainer_MouseMove(object sender, System.Windows.Input.MouseEventArgs e) {
            if (e.LeftButton == MouseButtonState.Released)
                this.gridContainer.Cursor = System.Windows.Input.Cursors.Arrow;
            if ((m_selecting) && (e.LeftButton == MouseButtonState.Released)) {
                gridContainer_MouseUp(null, null);
                return;
            }
            if ((m_selecting) && (e.LeftButton == MouseButtonState.Pressed)) {
                System.Windows.Point? currentpoint = e.GetPosition(m_containercanvas);
                double deltax = currentpoint.Value.X - m_selectingstartpoint.Value.X;
                double deltay = currentpoint.Value.Y - m_selectingstartpoint.Value.Y;
                // The fill shows the mode: an almost transparent red when dragging left or up
                // (touching objects are also selected), a translucent white when dragging right
                // and down (enclosed objects only).
                if (deltax < 0 || deltay < 0) {
                    m_selectionrect.Fill = new SolidColorBrush(Color.FromArgb(1, 255, 0, 0));
                } else {
                    m_selectionrect.Fill = new SolidColorBrush(Color.FromArgb(63, 255, 255, 255));
                }

                // A negative delta moves the rectangle's corner to the cursor so width and height
                // stay positive: start (100,100), cursor (60,130) gives Left 60, Width 40, Height
                // 30.
                if (deltax < 0) {
                    deltax = -deltax;
                    m_selectionrect.SetValue(Canvas.LeftProperty, currentpoint.Value.X);
                }
                if (deltay < 0) {
                    deltay = -deltay;
                    m_selectionrect.SetValue(Canvas.TopProperty, currentpoint.Value.Y);
                }
                m_selectionrect.Width = deltax;
                m_selectionrect.Height = deltay;
                return;

            }
        }
        #region Mouse Up

        /// <summary>
        /// Turns the rubber band into a selection. With a modifier held, the previous selection is
        /// kept. A band dragged right and down selects only objects fully inside it (right and
        /// bottom edges strictly inside). Any other direction also selects objects that contain the
        /// band's top-left corner.
        /// </summary>
        private void gridContainer_MouseUp(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            m_pathmarkermoving = false;
            if (m_selecting) {
                List<System.Windows.FrameworkElement> addon = new List<FrameworkElement>();
                if (m_shiftpressed) {
                    foreach (System.Windows.FrameworkElement child in m_iconContainer.m_selectedelements)
                        addon.Add(child);
                }
                ClearSelection();
                bool selectbyinclusion = false;
                double left = (double)m_selectionrect.GetValue(Canvas.LeftProperty);
                double top = (double)m_selectionrect.GetValue(Canvas.TopProperty);
                double width = m_selectionrect.Width;
                double height = m_selectionrect.Height;
                if ((m_selectingstartpoint.Value.X == left) && 
                    (m_selectingstartpoint.Value.Y == top))
                    selectbyinclusion = false;
                else
                    selectbyinclusion = true;
                // The rectangle is removed before the children are scanned, so it cannot select
                // itself.
                ClearSelectingRectangle();
                int i = 0;
                foreach (System.Windows.FrameworkElement child in (m_containercanvas.Children)) {
                    // Leading Image children are skipped as the synoptic background; i stays 0
                    // until the first child that is not an Image.
                    if ((i == 0) && (child is Image)) { //sfondo del sinottico
                        continue;
                    }
                    i++;
                    if (!addon.Contains(child)) {
                        Rect rect = IconContainer.GetBounds(child,m_containercanvas);
                        double x2 = rect.X;
                        double y2 = rect.Y;
                        double width2 = rect.Width;
                        double height2 = rect.Height;
                        if (selectbyinclusion) {
                            if ((left < x2 + width2 && left > x2 && top < y2 + height2 && top > y2) ||
                                (x2 >= left && (x2 + width2 < left + width) && y2 >= top && (y2 + height2 < top + height)))
                                addon.Add(child);
                        } else
                            if ((x2 >= left && (x2 + width2 < left + width) && y2 >= top && (y2 + height2 < top + height)))
                                addon.Add(child);
                    }
                }
                if (addon.Count > 0) {
                    AddToSelection(addon);
                }
                // Focus goes to the container so arrow keys and shortcuts act on the new
                // selection.
                m_iconContainer.Focus();
                return;
            }
        }

        /// <summary>
        /// Ends band mode and takes the rectangle out of the canvas if it is there.
        /// </summary>
        private void ClearSelectingRectangle() {
            m_selecting = false;
            if (m_containercanvas.Children.Contains(m_selectionrect)) {
                m_containercanvas.Children.Remove(m_selectionrect);
            }
        }

        #endregion
        #region Control selection
        /// <summary>
        /// Decides what a mouse-down means, in order: ignore it during a marker drag or before a
        /// file is loaded; let marker hits through; turn clicks on empty canvas near a path into
        /// path hits; select a clicked element, adding to the old selection with a modifier; clear
        /// on empty canvas; and finally start a rubber band.
        /// </summary>
        private void gridContainer_PreviewMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            // se stiamo spostando un punto di stretch non selezioniamo nessun altro oggetto
            if (m_pathmarkermoving)
                return;
            object originalSource = e.Source;
            if (m_file == null)
                return;


            // A press inside a marker's square returns here so the marker's own handlers run.
            foreach (Ellipse el in m_pathmarkers) {
                Nullable<System.Windows.Point> point = e.GetPosition(m_containercanvas);
                double xm = (double)el.GetValue(Canvas.LeftProperty) + el.Width / 2;
                double ym = (double)el.GetValue(Canvas.TopProperty) + el.Height / 2;
                if (point.Value.X <= xm + el.Width / 2 && (point.Value.X >= xm - el.Width / 2) && (point.Value.Y <= ym + el.Height / 2) && (point.Value.Y >= ym - el.Height / 2))
                    return;
            }
            if (originalSource is SelriVo.Icons.SynopticCanvas) {
                Nullable<System.Windows.Point> point = e.GetPosition(m_containercanvas);

                double x0 = point.Value.X;
                double y0 = point.Value.Y;
                foreach (System.Windows.FrameworkElement child in m_containercanvas.Children) {
                    // Paths are hit-tested by distance (9 px) because their thin strokes rarely
                    // receive the click themselves.
                    if ((child is System.Windows.Shapes.Path) && GetPathProximity(child as System.Windows.Shapes.Path, x0, y0, 9)) {
                        originalSource = child;
                        if (m_pathstreching && (child == m_pathediting)) {
                            this.gridContainer.Cursor = System.Windows.Input.Cursors.SizeAll;
                            m_pathediting_MouseLeftButtonDown(sender, e); //force mouse down
                            return;

                        } else if (m_pathstreching && (child != m_pathediting) && (m_pathediting != null)) {
                            ClearPathMarkers();
                        }

                        break;
                    }
                }
            }
            // Clicks on the editor, canvas, container, grid or any Image are not treated as
            // element selection.
            if ((originalSource != this) && (originalSource != m_containercanvas) && (!(originalSource is Image))
                && (originalSource != m_iconContainer) && (originalSource != gridContainer)
                && (e.LeftButton == MouseButtonState.Pressed)) {
                this.m_pathstreching = false;
                ClearPathMarkers();
                System.Collections.Generic.List<System.Windows.FrameworkElement> oldselection = new List<FrameworkElement>();
                if(m_selecting)
                    ClearSelectingRectangle();
                if (m_shiftpressed) {
                    foreach (System.Windows.FrameworkElement child in m_iconContainer.m_selectedelements)
                        oldselection.Add(child);
                }
                ClearSelection();
                ClearPathMarkers();
                oldselection.Add(originalSource as System.Windows.FrameworkElement);
                AddToSelection(oldselection);
                // The drag start point is recorded only when the new selection did not enter path
                // mode.
                if(!m_pathstreching)
                m_startpoint = e.GetPosition(m_containercanvas);
            } else {
                if (((originalSource == this) || (originalSource == m_containercanvas)) && (e.LeftButton == MouseButtonState.Pressed)) {
                    if (m_selecting) {
                        this.ClearSelectingRectangle();
                    }
                    ClearSelection();
                    ClearPathMarkers();
                    m_pathstreching = false;
                }
                if (((originalSource) != null) && m_selecting) {
                    ClearSelectingRectangle();
                }
            }
            // A rubber band starts on empty canvas, or in path mode when the pointer is not over
            // the edited path. Capturing the mouse keeps the band tracking outside the canvas, and
            // the event is marked handled.
            if ((originalSource == m_containercanvas) || (m_pathstreching && (m_pathediting.IsMouseOver == false))) {
                ClearPathMarkers();
                m_pathstreching = false;
                m_startpoint = e.GetPosition(m_containercanvas);
                m_selecting = true;
                m_selectingstartpoint = this.m_startpoint;
                if (m_selectionrect == null) {
                    m_selectionrect = new System.Windows.Shapes.Rectangle();
                }
                m_selectionrect.Stroke = new SolidColorBrush(Colors.Black);
                m_selectionrect.StrokeThickness = 1;
                double[] dashes = { 0.1, 0.5 };
                m_selectionrect.StrokeDashArray = new DoubleCollection(dashes);
                m_selectionrect.SetValue(Canvas.LeftProperty, m_selectingstartpoint.Value.X);
                m_selectionrect.SetValue(Canvas.TopProperty, m_selectingstartpoint.Value.Y);
                m_selectionrect.Width = 0;
                m_selectionrect.Height = 0;
                m_selectionrect.CaptureMouse();
                m_containercanvas.Children.Add(m_selectionrect);
                e.Handled = true;
            }


        }

        /// <summary>
        /// After a bounding-box check widened by maxdistance, each pair of consecutive vertices is
        /// tested. Horizontal and vertical segments use the plain axis distance, sloped ones the
        /// perpendicular distance to the whole line, and zero-length ones the point distance.
        /// Example: vertices (0,0),(10,10) at the path origin and a click at (10,0) give slope 1
        /// and distance about 7.07, which is a hit for 9.
        /// </summary>
        private bool GetPathProximity(System.Windows.Shapes.Path path, double x0, double y0, int maxdistance) {
            List<Point> points = ParseGeometry(path.Data.ToString());
            double x1, x2, y1, y2;
            double distance = double.MaxValue;
            double X = (double)path.GetValue(Canvas.LeftProperty);
            double Y = (double)path.GetValue(Canvas.TopProperty);
            Rect r = path.Data.Bounds;
            double xmin = X + r.Left;
            double ymin = Y + r.Top;
            if ((x0 > xmin - maxdistance) && (x0 < xmin + r.Width + maxdistance) && (y0 > ymin - maxdistance) && (y0 < ymin + r.Height + maxdistance)) {
                for (int i = 0; i < points.Count - 1; i++) {
                    x1 = points[i].X + X;
                    x2 = points[i + 1].X + X;
                    y1 = points[i].Y + Y;
                    y2 = points[i + 1].Y + Y;
                    if (((x2 - x1) != 0) && ((y2 - y1) == 0)) //horizontal
                        distance = Math.Abs(y2 - y0);
                    else if (((x2 - x1) == 0) && ((y2 - y1) != 0)) //vertical
                        distance = Math.Abs(x2 - x0);
                    else if (((x2 - x1) != 0) && ((y2 - y1) != 0)) {
                        double m = (y2 - y1) / (x2 - x1);
                        double q = y1 - m * x1;
                        distance = (y0 - m * x0 - q) / (Math.Sqrt(1 + m * m));
                    } else if (((x2 - x1) == 0) && ((y2 - y1) == 0)) {
                        distance = Math.Sqrt(((x2 - x0) * (x2 - x0)) + ((y2 - y0) * (y2 - y0)));
                    }
                    if (Math.Abs(distance) < maxdistance) {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Empties the node list and the container, reports the canvas as the selected object, and
        /// sorts the model into visual order. m_iconContainer must exist, so this depends on
        /// FillSynoptic having run.
        /// </summary>
        public void ClearSelection()
        {
            if (m_xamlSelectionObjects != null) {
                m_xamlSelectionObjects.Clear();
            }
            m_iconContainer.ClearSelection();
            if (IconSelected != null) {
                IconSelected(this, new IconSelectedEventArgs(m_containercanvas));
            }
            if (m_file != null)
                m_file.SortByVisual();
        }
        #endregion
        #region drag&drop
        /// <summary>
        /// Every drag over the editor is offered as a copy.
        /// </summary>
        protected override void OnDragOver(System.Windows.DragEventArgs e) {
            base.OnDragOver(e);
            e.Effects = System.Windows.DragDropEffects.Copy;

        }
        /// <summary>
        /// Places the control at the current mouse position on the canvas.
        /// </summary>
        protected System.Windows.FrameworkElement AddControl(string xamlcode, bool fireicondroppedevent, out XamlParser.XamlObject controlxamlobject) {
            System.Windows.Point point = MouseUtilities.CorrectGetPosition(m_containercanvas);
            return AddControl(xamlcode, fireicondroppedevent,point, out controlxamlobject);
        }
        /// <summary>
        /// Parses a XAML fragment into a new canvas element at the given point, snapped. It creates
        /// its node, gives it a unique name, and raises IconDropped if asked. DEFIMG placeholders
        /// become project image resources or empty strings. The node keeps the text with component
        /// paths, while the parsed copy uses file URIs.
        /// </summary>
        protected System.Windows.FrameworkElement AddControl(string xamlcode, bool fireicondroppedevent, System.Windows.Point point, out XamlParser.XamlObject controlxamlobject) {
            bool changed = false;
            string replacedxamlcode = xamlcode;
            Regex cntximage = null;
            cntximage=new Regex(@"<DEFIMG\b[^>]*>(.*?)</DEFIMG>");
            if (cntximage.IsMatch(xamlcode)) {
                foreach (Match match in cntximage.Matches(xamlcode)) {
                    string img = match.Groups[1].Value;
                    var filename = System.IO.Path.GetFileName(img);
                    //riscrive l'immagine nella cartella Images del progetto, se non la trova mette una stringa vuota
                    var fi = new System.IO.FileInfo(EditorHelper.GetDocumentsPath() + @"\Icons\" + img);
                    if (fi.Exists) {
                        try {
                            EditorHelper.CurrentProject.AddImageResource(fi.FullName);
                            if(EditorHelper.CurrentSLProject!=null)
                                EditorHelper.CurrentSLProject.AddImageResource(fi.FullName);
                            // Found images are registered in the project (and in CurrentSLProject
                            // when there is one), and the placeholder becomes a quoted component
                            // path.
                            replacedxamlcode = replacedxamlcode.Replace(match.Value, @"""/SelriVo;component/Images/" + filename + @"""");
                        } catch {
                            replacedxamlcode = replacedxamlcode.Replace(match.Value, "\"\"");
                        }
                    } else
                        replacedxamlcode = replacedxamlcode.Replace(match.Value, "\"\"");

                }
            }

            //fa la replace dei path dell'immagine 
            var projectpath = "file:///" + m_projectpath+@"\";
            // A "/Name;component" prefix is replaced by the project file URI, and any other Source
            // value gets that URI put in front, so the parsed element can load images from disk.
            Regex cntximage2 = new Regex(@"(Source=""/[A-Za-z0-9]*;component)|(Source="")|(Source=""/)");
            string replacedxamlcode2 = cntximage2.Replace(replacedxamlcode, @"Source=""" + projectpath,int.MaxValue);

            if (Snap) {

                // Snapping truncates: (137,84) with steps of 10 becomes (130,80).
                point.X = (int)point.X - (int)point.X % SnapX;
                point.Y = (int)point.Y - (int)point.Y % SnapY;
            }

            System.Reflection.Assembly myAssembly = Assembly.GetAssembly(typeof(SelriVo.Icons.IconBase));
            string path = myAssembly.GetName().Name;

            System.Windows.Markup.ParserContext parsercontext = new System.Windows.Markup.ParserContext();
            //Find root element
            Regex cntxmlroot;
            Match matchroot;

            // Matches the root tag with its prefix and following whitespace, such as "<sei:Pump ",
            // so the namespace declarations can be put right after it and the fragment can be
            // parsed on its own.
            cntxmlroot = new Regex(@"(<[A-Za-z0-9_]*:*[A-Za-z0-9_]+\s+)");
            matchroot = cntxmlroot.Match(replacedxamlcode2);
            System.Windows.FrameworkElement element=null;

            element = System.Windows.Markup.XamlReader.Load(System.Xml.XmlReader.Create(new System.IO.StringReader(replacedxamlcode2.Replace(matchroot.Value,
                matchroot.Value + " xmlns:x=\"http://schemas.microsoft.com/winfx/2006/xaml\" "
                + "xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\" "
                + "xmlns:sei=\"clr-namespace:SelriVo.Icons;assembly=SelriVo.Icons\" "
                + "xmlns:ser=\"clr-namespace:SelriVo.Runtime;assembly=SelriVo.Runtime\" "
                )))) as System.Windows.FrameworkElement;
            m_containercanvas.Children.Add(element);
            // The node is built from the text before the file-URI rewrite, so saved XAML keeps
            // portable component paths.
            XamlParser.XamlObject xamlobj=m_file.AddElement(replacedxamlcode, element);
            Canvas.SetLeft(element, point.X);
            Canvas.SetTop(element, point.Y);


            this.UpdateLayout();

            xamlobj.ModifyProperty("Canvas.Left", point.X, ref changed);
            xamlobj.ModifyProperty("Canvas.Top", point.Y, ref changed);
            
            // For controls bound to OPC items the configuration is cloned here; OnDrop stores this
            // clone in the undo entry it pushed before calling.
            if (xamlobj.GetItemIDs().Count > 0)
                m_lastundoopc = EditorHelper.CurrentProject.OPCConfiguration.Clone();
            // The generated name is set on both the node and the element so they match.
            string n = EditorHelper.GetNewName(this,element);
            xamlobj.ModifyProperty("x:Name", n, ref changed);
            element.Name = n;
            FillXamlCode();
            if ((IconDropped != null)&&(fireicondroppedevent))
                IconDropped(this, new IconDroppedEventArgs(element, xamlobj));
            controlxamlobject = xamlobj;
           
            return element;
        }

        /// <summary>
        /// Current XAML text of the model.
        /// </summary>
        internal string GetXaml() {
            return m_file.GetXamlCode();
        }

        /// <summary>
        /// Accepts toolbox items from "iconFormat" drag data or the static DropObject, which wins
        /// and is then cleared. The drop is one undo step, the project is marked changed, and the
        /// new control becomes the selection.
        /// </summary>
        protected override void OnDrop(System.Windows.DragEventArgs e) {
            base.OnDrop(e);
            if ((e.Data.GetDataPresent("iconFormat"))||(DropObject!=null)) {

                AddUndo();

                ToolBoxItem format;

                if (DropObject != null) {
                    format = DropObject;
                } else {
                    format = e.Data.GetData("iconFormat") as ToolBoxItem;
                }
                DropObject = null;
                List<System.Windows.FrameworkElement> addon = new List<FrameworkElement>();
                XamlParser.XamlObject xamlo;
                System.Windows.FrameworkElement el = AddControl(format.Xaml, true, out xamlo);
                addon.Add(el);
                if (xamlo.GetItemIDs().Count > 0)
                    this.UndoListOPC[UndoListOPC.Count - 1] = m_lastundoopc;
                EditorHelper.CurrentProject.Changed = true;
                ClearSelection();


                AddToSelection(addon);
                m_iconContainer.Focus();

            }
        }

        #endregion

        #region ToolBarCommands

        /// <summary>
        /// Loads again with the arguments of the last Load call.
        /// </summary>
        public bool Reload() {
            return Load(m_projectpath, m_path,m_synoptic);
        }
        /// <summary>
        /// Renames the area only when the loaded canvas belongs to oldarea, and updates both the
        /// canvas and the synoptic.
        /// </summary>
        public void ReplaceAreas(string oldarea, string newarea) {
            if (m_containercanvas != null && m_containercanvas.Group == oldarea) {
                m_containercanvas.Group = newarea;
                m_synoptic.Area=newarea;
                ClearSelection();
                ClearPathMarkers();
            }
        }
        /// <summary>
        /// Project root without a trailing backslash; the code adds "\" where it builds paths.
        /// </summary>
        string m_projectpath;
        string m_path;
        /// <summary>
        /// Reuses the XamlFile already cached in the project for this path, so editors on the same
        /// path share one model; otherwise one is created and cached. A broken synoptic is reported
        /// in a message box while Load still returns true; false comes only from an exception
        /// outside FillSynoptic.
        /// </summary>
        public bool Load(string projectpath, string path,WPFSynoptic synoptic) {
            try {
                m_synoptic = synoptic;
                m_projectpath = projectpath;
                m_path = path;
                if (EditorHelper.CurrentProject.XamlSynoticsFiles.ContainsKey(path))
                {
                    m_file = EditorHelper.CurrentProject.XamlSynoticsFiles[path];
                }else
                {
                    m_file = new XamlParser.XamlFile(path);
                    EditorHelper.CurrentProject.XamlSynoticsFiles.Add(path,m_file);
                }
                try {
                    FillSynoptic();
                } catch (Exception ex) {
                    MessageBox.Show("Problemi nel file XAML del sinottico. \n"+ex.Message+"\nEditare il file con editor per XAML.","Errore",MessageBoxButton.OK,MessageBoxImage.Hand);
                }
                return true;
            } catch {
                return false;
            }
        }

        /// <summary>
        /// Rebuilds the canvas from the model text. x:Class is removed because XamlReader.Load does
        /// not accept it in loose XAML, and image sources become file URIs under the project. Every
        /// visual is replaced, the snap statics follow the canvas settings, and IconBase children
        /// with bindings get a tooltip listing them.
        /// </summary>
        internal void FillSynoptic() {
            try {
                string xaml = m_file.GetXamlCode();
                FillXamlCode(xaml);
                Regex cntx1 = new Regex("x:Class=\"[^\"\n\r]*\"");
                xaml = cntx1.Replace(xaml, "", 1);
                Regex cntx2 = new Regex(@"(Source=""/[A-Za-z0-9]*;component)|(Source="")|(Source=""/)");

                string projectpath = "file:///" + m_projectpath + "\\";
                xaml = cntx2.Replace(xaml, @"Source=""" + projectpath, int.MaxValue);

                if ((this.m_containercanvas != null)&&(gridContainer.Children.Contains(m_containercanvas))) {
                    gridContainer.Children.Remove(m_containercanvas);
                }
                gridContainer.Children.Clear();
                this.m_containercanvas = (SelriVo.Icons.SynopticCanvas)System.Windows.Markup.XamlReader.Load(XmlReader.Create(new System.IO.StringReader(xaml)));
                SnapX = m_containercanvas.SnapX;
                SnapY = m_containercanvas.SnapY;
                Snap = m_containercanvas.Snap;
                m_containercanvas.Margin = new System.Windows.Thickness(25);
                m_iconContainer = new IconContainer(m_containercanvas);
                gridContainer.Children.Add(m_containercanvas);

                // Links each node to its new visual, which GetNode depends on from now on.
                m_file.LinkWithVisual(m_containercanvas);
                ClearSelection();
                ClearPathMarkers();

                foreach (System.Windows.FrameworkElement child in m_containercanvas.Children) {
                    if (child is IconBase) {
                        try {
                            List<Tuple<string, string>> bindings = GetBindings(child);
                            if (bindings.Count > 0) {
                                StackPanel panel = new StackPanel();
                                panel.Orientation = Orientation.Vertical;
                                Label label = new Label();
                                label.Content = DesignerIconResources.STRING_DESCRIPTION;
                                label.Background = Brushes.LightGray;
                                label.Margin = new Thickness(2);
                                label.Padding = new Thickness(2);
                                label.FontWeight = FontWeights.Bold;
                                panel.Children.Add(label);
                                label = new Label();
                                label.Content = (child as IconBase).Description;
                                label.FontWeight = FontWeights.Normal;
                                panel.Children.Add(label);
                                label = new Label();
                                label.Margin = new Thickness(2);
                                label.Padding = new Thickness(2);
                                label.Content = DesignerIconResources.STRING_BINDINGS;
                                label.Background = Brushes.LightGray;
                                label.FontWeight = FontWeights.Bold;
                                panel.Children.Add(label);
                                string text = "";
                                int count = 0;
                                // One "property : source" line per binding with no trailing
                                // newline: two bindings give "Value : A\nAlarm : B".
                                foreach (Tuple<string, string> binding in bindings) {
                                    text = text + binding.Item1 + " : " + binding.Item2;
                                    if (count < bindings.Count - 1)
                                        text += "\n";
                                    count++;
                                }
                                label = new Label();
                                label.Content = text;
                                label.FontWeight = FontWeights.Normal;
                                panel.Children.Add(label);
                                ToolTip tooltip = new ToolTip() { Content = panel };
                                tooltip.Background = Brushes.White;
                                child.ToolTip = tooltip;
                            }
                        } catch {
                        }
                    }
                }
            } catch (Exception ex) {
                throw ex;
            }
        }

        /// <summary>
        /// Writes the model to its file.
        /// </summary>
        public void Save() {
            m_file.Save();
        }

        /// <summary>
        /// Thin helpers that act on the node of an element; the element must be linked to the
        /// model.
        /// </summary>
        internal void RemoveProperty(FrameworkElement element, string propertyname) {
            m_file.GetNode(element).RemoveProperty(propertyname);
        }
        internal void ModifyProperty(FrameworkElement element, string propertyname, string value) {
            bool change = false;
            m_file.GetNode(element).ModifyProperty(propertyname,value, ref change);

        }
        internal string GetProperty(FrameworkElement element, string propertyname) {
            return m_file.GetNode(element).GetProperty(propertyname);
        }

        /// <summary>
        /// Only when a handler is attached: pushes an undo step with the last saved configuration,
        /// stores a clone of the current one for the next step, then asks the handler to add the
        /// item.
        /// </summary>
        internal void AddOPCItem(string itemid) {
            AddOPCItemEventArgs args = new AddOPCItemEventArgs();
            args.ItemID = itemid;
            if (OnAddOPCItem != null) {
                AddUndo();
                m_lastundoopc = EditorHelper.CurrentProject.OPCConfiguration.Clone();
                OnAddOPCItem(this, args);
            }
        }

        /// <summary>
        /// In path mode the path moves to the top of the z-order with its markers above it;
        /// otherwise the container reorders its elements. Reselect rebuilds either selection
        /// afterwards.
        /// </summary>
        public void SelectionBringToFront() {
            if (m_pathstreching) {
                m_containercanvas.Children.Remove(m_pathediting);
                m_containercanvas.Children.Insert(m_containercanvas.Children.Count, m_pathediting);
                foreach (Ellipse el in m_pathmarkers) {
                    m_containercanvas.Children.Remove(el);
                    m_containercanvas.Children.Insert(m_containercanvas.Children.Count, el);
                }
                Reselect();
                return;
            }
            m_iconContainer.BringToFront();
            Reselect();
        }

        /// <summary>
        /// An Image in the first slot is treated as background, so the path goes to index 1 above
        /// it; the markers still go to the top so they stay clickable.
        /// </summary>
        public void SelectionBringToBack() {
            if (m_pathstreching) {
                m_containercanvas.Children.Remove(m_pathediting);
                if (m_containercanvas.Children.Count >= 1 && m_containercanvas.Children[0] is Image)
                    m_containercanvas.Children.Insert(1, m_pathediting);
                else
                    m_containercanvas.Children.Insert(0, m_pathediting);
                foreach (Ellipse el in m_pathmarkers) {
                    m_containercanvas.Children.Remove(el);
                    m_containercanvas.Children.Insert(m_containercanvas.Children.Count, el);
                }
                Reselect();
                return;
            }
            m_iconContainer.BringToBack();
            Reselect();
        }

        /// <summary>
        /// Shows or hides the design border of every icon.
        /// </summary>
        public void HideBorders(bool hide) {
            foreach (System.Windows.FrameworkElement child in m_containercanvas.Children) {
                if (child is IconBase)
                    (child as IconBase).HideDesignBorder(hide);
            }
        }

        #region Icon Commands
        /// <summary>
        /// Turns the container by angle degrees, then reselects so the container wraps the rotated
        /// bounds.
        /// </summary>
        public void RelativeRotate(int angle) {
            m_iconContainer.RelativeRotate(angle);
            Reselect();
        }
        public void FlipH() {
            if (m_iconContainer.m_selectedelements.Count == 1 && ((m_iconContainer.m_selectedelements[0]) is Icons.IconBase) &&
                (Math.Abs((m_iconContainer.m_selectedelements[0] as Icons.IconBase).RotationAngle) == 90)) {
                internalFlipV(); //una rotazione di 90° in qualche modo avvia la FlipH e la FlipV se
                                 //l'oggetto è flippato è ruotato di 90° (o 270°) la flip è invertita (e non dovuta 
                                 //all'asse di rotazione...)
            } else
                internalFlipH();
        }

        /// <summary>
        /// Both getters return false unless exactly one IconBase is selected.
        /// </summary>
        public bool GetFlipH() {
            return (m_iconContainer != null && m_iconContainer.m_selectedelements.Count == 1 &&
                (m_iconContainer.m_selectedelements[0] is Icons.IconBase)) ? (m_iconContainer.m_selectedelements[0] as Icons.IconBase).FlipH : false;
        }

        public bool GetFlipV() {
            return (m_iconContainer != null && m_iconContainer.m_selectedelements.Count == 1 &&
                (m_iconContainer.m_selectedelements[0] is Icons.IconBase)) ? (m_iconContainer.m_selectedelements[0] as Icons.IconBase).FlipV : false;
        }

        /// <summary>
        /// Works only on a single selected IconBase. The container flips it, the resulting flag is
        /// read back and written to the nodes as one undo step, which is taken back if nothing
        /// changed.
        /// </summary>
        private void internalFlipH() {
            if ((m_iconContainer.m_selectedelements.Count == 1) && (m_iconContainer.m_selectedelements[0] is Icons.IconBase)) {
                m_iconContainer.FlipH();
                bool flip = (m_iconContainer.m_selectedelements[0] as Icons.IconBase).FlipH;
                bool change = false;
                AddUndo();
                foreach (XamlObject xamlo in m_xamlSelectionObjects) {
                    xamlo.ModifyProperty("FlipH", flip, ref change);
                }               
                if (change == false)
                    RemoveUndo();
                FillXamlCode();
                Reselect();
            }
        }

        private void FillXamlCode() {
            FillXamlCode(m_file.GetXamlCode());
        }
        /// <summary>
        /// ItemsSource is set to null and back so the grid re-reads the same Items collection.
        /// </summary>
        private void FillXamlCode(string xaml) {
            this.txtXaml.Text = xaml;
            if (EditorHelper.CurrentProject != null && (EditorHelper.CurrentProject.OPCConfiguration !=null)) {
                this.gridOPC.ItemsSource = null;
                this.gridOPC.UpdateLayout();
                this.gridOPC.ItemsSource = EditorHelper.CurrentProject.OPCConfiguration.Items;
            }
        }

        /// <summary>
        /// Mirror of FlipH: at a rotation of ±90 degrees the horizontal flip is used instead.
        /// </summary>
        public void FlipV() {
            if (m_iconContainer.m_selectedelements.Count == 1 && ((m_iconContainer.m_selectedelements[0]) is IconBase) &&
                (Math.Abs((m_iconContainer.m_selectedelements[0] as Icons.IconBase).RotationAngle) == 90)) {
                internalFlipH(); //una rotazione di 90° in qualche modo avvia la FlipH e la FlipV se
                                 //l'oggetto è flippato è ruotato di 90° (o 270°) la flip è invertita (e non dovuta 
                                 //all'asse di rotazione...)
            } else
                internalFlipV();
        }

        /// <summary>
        /// Same steps as internalFlipH for the vertical flag.
        /// </summary>
        private void internalFlipV() {
            if (m_iconContainer.m_selectedelements.Count == 1 && (m_iconContainer.m_selectedelements[0] is IconBase)) {
                m_iconContainer.FlipV();
                bool flip = (m_iconContainer.m_selectedelements[0] as Icons.IconBase).FlipV;

                bool change = false;
                AddUndo();
                foreach (XamlObject xamlo in m_xamlSelectionObjects) {
                    xamlo.ModifyProperty("FlipV", flip, ref change);
                }
                if (change == false)
                    RemoveUndo();
                FillXamlCode();
                Reselect();
            }
        }

        /// <summary>
        /// Changes grid display on the canvas and clears the selection.
        /// </summary>
        public void SetShowGrid(bool showgrid) {
            m_containercanvas.ShowGrid = showgrid;
            ClearSelection();
        }

        /// <summary>
        /// Updates the canvas flag, which the arrow keys read, and the static one, which snapping
        /// drags and drops read, so both agree.
        /// </summary>
        public void SetSnap(bool snap) {
            m_containercanvas.Snap = snap;
            Snap = snap;
            ClearSelection();
        }
        #endregion
#endregion
    }
}
