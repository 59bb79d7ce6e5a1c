using System;
using System.Globalization;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// A static block at an address the user gives (used by UIFBDProgram, like
	/// UIFixedAddressConst): the name is the address in the library's form, "hhhhhhH" or "hhhhhhH:b"
	/// for a bit; OK sets the pin's address and bit from it, as CreateLibrary does.
	/// </summary>
	public class UIFixedAddress : UICodeBlockBase
	{
		public UIFixedAddress(FixedCustomAddressBlock block, FBDProgram program) : base(block, program)
		{
			bn = block;
			txtName.Text = bn.Name;
			txtName.ReadOnly = false;
			txtName.Filter = ExTextBox.Filters.NONE;
			txtRemark.Text = bn.Remark;
			txtRemark.ReadOnly = false;
			chkShowRemark.Checked = bn.ShowRemark;
			btnOK.Click += new EventHandler(btnOK_Click);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			string[] parts = txtName.Text.Trim().TrimEnd('h', 'H').Split(':');
			int address;
			byte bit = 0;
			if (!int.TryParse(parts[0].TrimEnd('h', 'H'), NumberStyles.HexNumber, null, out address)
				|| (parts.Length > 1 && !byte.TryParse(parts[1], out bit)))
			{
				MessageBox.Show(this, txtName.Text, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}
			FixedCustomAddressBlock block = (FixedCustomAddressBlock)bn;
			block.Name = txtName.Text.Trim();
			block.Remark = txtRemark.Text;
			block.ShowRemark = chkShowRemark.Checked;
			block.YPin.AbsoluteAddress = address;
			block.YPin.Bit = bit;
			block.YPin.Address = String.Format("VI.{0:x6}", address);
		}
	}
}
