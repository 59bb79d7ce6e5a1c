/*
 * Holds one validation message for a dialog, made of a description, a title and the control it
 * concerns; DialogBase passes lists of these to ErrorsWindow.
 */
#define FORSILVERLIGHT
using System.Windows.Controls;

namespace SelriVo.Icons.Dialogs
{
    public class DialogError
    {
        public Control Control;

        private string m_description;
        public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }

        private string m_title;
        public string Title
        {
            get { return m_title; }
            set { m_title = value; }
        }

        public DialogError(string description, string title, Control control)
        {
            this.Description = description;
            this.Title = title;
            this.Control = control;
        }
    }
}
