using System.Drawing;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Combo box whose items carry a value: Add(text, data) fills it, SelectedData reads or
	/// selects by value. With BorderStyle FixedSingle it draws a one-pixel BorderColor frame.
	/// </summary>
	public class ExComboBox : ComboBox
	{
		private class Item
		{
			public string Text;
			public object Data;
			public override string ToString() { return Text; }
		}

		private BorderStyle m_borderStyle = BorderStyle.Fixed3D;
		private Color m_borderColor = Color.Black;

		public BorderStyle BorderStyle { get { return m_borderStyle; } set { m_borderStyle = value; Invalidate(); } }
		public Color BorderColor { get { return m_borderColor; } set { m_borderColor = value; Invalidate(); } }

		public void Add(string text, object data)
		{
			Items.Add(new Item { Text = text, Data = data });
		}

		public object SelectedData
		{
			get { return SelectedItem is Item ? ((Item)SelectedItem).Data : null; }
			set
			{
				for (int i = 0; i < Items.Count; i++)
					if (Equals(((Item)Items[i]).Data, value)) { SelectedIndex = i; return; }
				SelectedIndex = -1;
			}
		}

		protected override void WndProc(ref Message m)
		{
			base.WndProc(ref m);
			if (m.Msg == WindowsMessages.WM_PAINT && m_borderStyle == BorderStyle.FixedSingle)
				using (Graphics g = CreateGraphics())
				using (Pen p = new Pen(m_borderColor))
					g.DrawRectangle(p, 0, 0, Width - 1, Height - 1);
		}
	}
}
