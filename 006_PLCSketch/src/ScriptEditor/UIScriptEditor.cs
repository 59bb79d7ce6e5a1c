/*
 * Shows the current project's script in an editable text box, seeding an empty script with a
 * default entry text, and writes the edited text back to the project whenever the form loses focus
 * or starts closing.
 */
using System;
using System.Windows.Forms;

using PLCSketch.Resources;

namespace PLCSketch.ScriptEditor {
    public partial class UIScriptEditor : Form {
        public UIScriptEditor() {
            //
            // The InitializeComponent() call is required for Windows Forms designer support.
            //
            InitializeComponent();

            if (App.CurrentProject.Script == "")
            {
                App.CurrentProject.Script = ResStrings.STRING_SCRIPTENTRYCODE;
            }
            txtCode.Text = App.CurrentProject.Script;
            this.LostFocus += new EventHandler(UIScriptEditor_LostFocus);
            // Saving again on closing keeps edits typed since the last focus loss.
            this.FormClosing += new FormClosingEventHandler(UIScriptEditor_FormClosing);
        }

        private void UIScriptEditor_LostFocus(object sender, EventArgs e)
        {
            App.CurrentProject.Script = txtCode.Text;
        }

        private void UIScriptEditor_FormClosing(object sender, FormClosingEventArgs e)
        {
            App.CurrentProject.Script = txtCode.Text;
        }
    }
}
