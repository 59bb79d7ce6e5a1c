/*
 * Lets a designer pick one image file for a named property of an owner object, and shows that
 * image's file name and a preview. The property is found by reflection in the constructor. A
 * chosen full path is not written directly; it is handed to the shared static PropertyEditor.
 * UpdateSource then reads the property back and loads the preview from the current project's image
 * resources by file name alone. Clearing sends an empty string along the same route and removes
 * the old resource from whichever current projects exist.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using SelriVo.Runtime;
using Microsoft.Win32;
using System.Reflection;
using System.CodeDom;
namespace SelriVo.Designer
{
	/// <summary>
	/// An editor component used to select a single image file, and to preview it.
	/// </summary>
	public partial class ImageSourceEditor : UserControl, IEditor
	{
		private object m_owner = null;
		private string m_propertyname = null;
		private string m_initialdirectory = null;
		private System.Reflection.PropertyInfo m_propertyinfo = null;//Keeps track of the property mapped to us.
		/// <summary>
		/// Shared by every instance. While it is null, browsing only refreshes the display, and
		/// clearing removes resources without changing the owner's property.
		/// </summary>
		internal static PropertyEditor m_PropertyEditor;

		#region ==========   PUBLIC   ==========
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="owner">Instance that contains the property to edit with this UI</param>
		/// <param name="propertyname">Name of the property to be mapped to an UI element</param>
		public ImageSourceEditor(object owner, string propertyname, string displayname, string initialdirectory)
		{
			InitializeComponent();
			(grd.ContextMenu.Items[0] as MenuItem).Header = DesignerIconResources.MENU_BROWSEIMAGE;            
			(grd.ContextMenu.Items[1] as MenuItem).Header = DesignerIconResources.MENU_DELETE;

			m_propertyname = propertyname;
			m_owner = owner;
			m_initialdirectory = initialdirectory;
			// GetProperty returns null for an unknown name, so UpdateSource then does nothing and
			// the labels stay blank.
			m_propertyinfo = m_owner.GetType().GetProperty(propertyname);
			this.lblDisplayName.Text = displayname;
			this.lblImagePath.Text = "";
			UpdateSource();
		}

        public void Browse()
        {
            btnBrowse_Click(null, null);
        }
		#endregion ==========   PUBLIC   ==========


		private void btnBrowse_Click(object sender, RoutedEventArgs e)
		{
			Microsoft.Win32.OpenFileDialog openfileDlg = new OpenFileDialog();
			openfileDlg.Title = DesignerIconResources.STRING_ADDRESOURCE;
			openfileDlg.Multiselect = false;
			openfileDlg.CheckFileExists = true;
			openfileDlg.CheckPathExists = true;
			openfileDlg.InitialDirectory = EditorHelper.GetDocumentsPath() + @"\Icons\" + m_initialdirectory;
			openfileDlg.DefaultExt = ".png";
			openfileDlg.Filter = "Immagini|*.png;*.jpg;*.bmp";
			
			if (openfileDlg.ShowDialog() == true)
			{
				string entry = openfileDlg.FileName;
				if (m_PropertyEditor != null)
				{
					m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyinfo.Name, entry);
				}
				UpdateSource();
			}
		}
		public string GetPropertyName()
		{
			return m_propertyname;
		}
		public void UpdateSource()
		{
			if (m_propertyinfo != null)
            {
                // Only the file name is kept, so a stored C:\img\logo.png shows and is looked up
                // as logo.png. A null value converts to an empty string.
                string filename = Path.GetFileName(Convert.ToString(m_propertyinfo.GetValue(m_owner,null)));
                lblImagePath.Text = filename;
                imgPreview.Source = EditorHelper.CurrentProject.GetImageResource(filename);
                (grd.ContextMenu.Items[1] as MenuItem).IsEnabled = (imgPreview.Source != null);
				imgPreview.UpdateLayout();
			}
		}

		/// <summary>
		/// Resets the editor to an empty image resource path
		/// </summary>
		private void btnCancel_Click(object sender, RoutedEventArgs e)
		{
			if (m_PropertyEditor != null)
			{
				m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyinfo.Name, "");
			}
            if (EditorHelper.CurrentProject != null)
            {
                // Uses the label text, so it must run before the label is cleared below.
                EditorHelper.CurrentProject.RemoveImageResource(lblImagePath.Text);
            }
            if (EditorHelper.CurrentSLProject != null)
            {
                EditorHelper.CurrentSLProject.RemoveImageResource(lblImagePath.Text);
            }
			lblImagePath.Text = "";
            UpdateSource();
		}

        private void lblImagePath_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            btnBrowse_Click(null, null);
        }
	}
}
