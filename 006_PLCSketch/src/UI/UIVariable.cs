using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Binds a variable block to a memory variable of the program (L:) or of its PLC (G:) of the
	/// block's pin type, or unbinds it, as UIIO does for I/O blocks (used by
	/// UIFBDProgram; the L:/G: names are those of the resources tree).
	/// </summary>
	public class UIVariable : UICodeBlockBase
	{
		private SelectBox cmbVariables = new SelectBox();

		public UIVariable(VariableBlock block, FBDProgram program) : base(block, program)
		{
			bn = block;
			Pin pin = (Pin)block.Pins[0];
			cmbVariables.AddItem(0, App.Resources.GetString("STRING_NOIOASSOCIATED"));
			foreach (Variable v in program.Variables)
				Add(v, "L:", pin);
			foreach (Variable v in program.PLC.Variables)
				Add(v, "G:", pin);
			if (block.VariableID == 0)
				cmbVariables.SelectedIndex = 0;
			else
				cmbVariables.SelectedItem = block.GetVariable(program);
			cmbVariables.SetBounds(txtName.Left, panBottom.Top - 32, txtName.Width, 24);
			cmbVariables.Anchor = AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom;
			Controls.Add(cmbVariables);
			Height += 32;
			txtName.ReadOnly = true;
			btnOK.Click += new EventHandler(btnOK_Click);
		}

		private void Add(Variable v, string scope, Pin pin)
		{
			if (v is MemoryVariable && v.MemoryType != Variable.MemoryTypes.CONTEXT && v.Type == pin.Type)
				cmbVariables.AddItem(v, scope + v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			Variable v = cmbVariables.SelectedItem as Variable;
			VariableBlock block = (VariableBlock)bn;
			if (v != null)
			{
				block.Name = v.Name;
				block.Remark = v.Remark;
				block.VariableID = v.ID;
				block.Local = cmbVariables.SelectedText.Substring(0, 1) == "L";
				((Pin)block.Pins[0]).Address = v.Address;
				((Pin)block.Pins[0]).Len = v.Len;
				((Pin)block.Pins[0]).Allocated = true;
			}
			else
			{
				block.ResetVariable();
				((Pin)block.Pins[0]).Allocated = false;
			}
		}
	}
}
