/*
 * A small control that shows one of two buttons for a property of a designer element, depending on
 * whether that property already has a tag binding: btnEditBW to add one, btnEdit to edit the
 * existing one. CheckEditButtons makes that choice from m_source and m_deletebutton, and it
 * reloads m_binding from EditorHelper.CurrentSynoptic when a binding is shown. Editing opens a
 * BaseTagDialog and, once the dialog is accepted, refreshes the buttons and rebuilds the synoptic.
 * Deleting clears the binding through EditorHelper and the synoptic, then switches back to the add
 * button.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Reflection;
using SelriVo.Runtime;
using SelriVo.Icons;

namespace SelriVo.Designer
{
    /// <summary>
    /// Interaction logic for TagEditor.xaml
    /// </summary>
    public partial class TagEditor : System.Windows.Controls.UserControl
    {

        String m_propertyname;
        String m_propertydescription;
        Type m_propertytype;
        FrameworkElement m_source;
        SEBinding m_binding;
        /// <summary>
        /// True when the property is treated as already bound, so the edit button is shown instead
        /// of the add button.
        /// </summary>
        Boolean m_deletebutton;

        public TagEditor()
        {
            InitializeComponent();
            // Both buttons open the same dialog; the dialog gets m_binding, which is null when no
            // binding has been loaded yet.
            btnEdit.Click += new RoutedEventHandler(btnEdit_Click);
            btnEditBW.Click += new RoutedEventHandler(btnEdit_Click);
        }

        private void btnDelete_Click(object sender, RoutedEventArgs e)
        {
            // The id is read before RemoveProperty runs, so the lookup still sees the property's
            // entry.
            String id = EditorHelper.CurrentSynoptic.GetProperty(m_source, m_propertyname);
            EditorHelper.PerformModifyBinding(null, id);
            EditorHelper.CurrentSynoptic.RemoveProperty(m_source, m_propertyname);
            m_deletebutton = false;
            // The binding is cleared here because CheckEditButtons only reloads m_binding when the
            // edit button is shown, so it would otherwise keep the deleted one.
            m_binding = null;
            CheckEditButtons();
        }

        /// <summary>
        /// The full constructor sets the fields that the handlers depend on; the parameterless
        /// constructor leaves m_source null, so only the add button would show.
        /// </summary>
        public TagEditor(String propertyname, Type propertytype, FrameworkElement source, Boolean deletebutton, String propertydescription)
            : this()
        {
            m_deletebutton = deletebutton;
            m_propertyname = propertyname;
            m_propertytype = propertytype;
            m_source = source;
            m_propertydescription = propertydescription;
            CheckEditButtons();
            btnEditBW.ToolTip = DesignerIconResources.STRING_ADDTAG;
            btnEdit.Tag = propertyname;
            (btnEdit.ContextMenu.Items[0] as MenuItem).Header = DesignerIconResources.MENU_PROPERTIES;
            (btnEdit.ContextMenu.Items[1] as MenuItem).Header = DesignerIconResources.MENU_DELETE;
            (btnEditBW.ContextMenu.Items[0] as MenuItem).Header = DesignerIconResources.MENU_ADDTAG;
            (btnEditBW.ContextMenu.Items[1] as MenuItem).Header = DesignerIconResources.MENU_DELETE;
            // btnEdit is registered in PropertyEditor's shared lists, and it goes into
            // ModifyTagButtons only when the property starts out bound.
            PropertyEditor.TagButtons.Add(btnEdit);
            if (deletebutton)
            {
                PropertyEditor.ModifyTagButtons.Add(btnEdit);
            }
        }

        private void btnEdit_Click(object sender, RoutedEventArgs e)
        {
            BaseTagDialog m_basetagdialog = new BaseTagDialog(m_binding, m_propertyname, m_propertytype, m_source, m_propertydescription);
            if (m_basetagdialog.ShowDialog() == true)
            {
                m_deletebutton = true;
                CheckEditButtons();
                try
                {
                    // FillSynoptic runs after the buttons are refreshed. Any exception from it is
                    // shown to the user in an error box with its message instead of propagating.
                    EditorHelper.CurrentSynoptic.FillSynoptic();
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Problemi nel file XAML del sinottico. " + "\n" + ex.Message + "\nEditare il file con editor per XAML.", "Errore", MessageBoxButton.OK, MessageBoxImage.Error);
                }
            }
            
        }

        private void CheckEditButtons()
        {
            // Both a source element and the bound flag are needed; with a null source, the add
            // button shows even if deletebutton was true.
            if (m_source != null && m_deletebutton)
            {
                btnEditBW.Visibility = Visibility.Collapsed;
                btnEdit.Visibility = Visibility.Visible;
                m_binding = EditorHelper.CurrentSynoptic.GetBinding(m_source, m_propertyname);
            } else
            {
                btnEditBW.Visibility = Visibility.Visible;
                btnEdit.Visibility = Visibility.Collapsed;
            }
            // The tooltip appends the bound ItemID on a new line when a binding is known, e.g. the
            // base modify text followed by the item's id.
            btnEdit.ToolTip = DesignerIconResources.STRING_MODIFYTAG + (m_binding != null ? "\n" + m_binding.ItemID : "");
        }

    }
}
