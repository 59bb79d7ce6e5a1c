/*
 * Editor panel for a ScreenClockBlock with a preview of the screen. The constructor loads the
 * modify flags, the title and the title position into the controls. It then wires text, spin and
 * reverse changes to picDisplay.Invalidate. The paint handler draws the title at the cached
 * m_TitleX/m_TitleY, a sample time in the large font at the block's Var1 position and a sample
 * date at its Var2 position. btnOK_Click copies the edited values back to the block; nothing else
 * here writes to it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public partial class UISAScreenClock : UICodeBlockBase
	{

		ScreenClockBlock m_block;
		private int	m_var1X;
		private int	m_var1Y;
		private int	m_var2X;
		private int	m_var2Y;
		private int	m_var3X;
		private int	m_var3Y;
		private int	m_State1X;
		private int	m_State1Y;
		private int	m_State2X;
		private int	m_State2Y;
		/// <summary>
		/// Title position held 1-based, as the spin boxes show it. picDisplay_Paint reads these
		/// fields rather than the controls, so updwVar_ValueChanged must keep them current.
		/// </summary>
		private int m_TitleX;
		private int m_TitleY;
		string m_test1;
		string m_test2;
        string m_test3;
		
		public UISAScreenClock()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UISAScreenClock(ScreenClockBlock block, FBDProgram program) 
			: base(block, program)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			// set pointer to block
			m_block = block;
			
			// default positions
            m_var1X = 1;
            m_var1Y = 2;
            m_var2X = 1;
            m_var2Y = 1;
            m_var3X = 1;
            m_var3Y = 3;
            m_TitleX = 1;
            m_TitleY = 1;

			chkModifyPassword.Checked = m_block.ModifyPasswordV1 = m_block.ModifyPasswordV2;
			chkModify.Checked = m_block.ModifyV1 = m_block.ModifyV2;
			// set paint event
			this.picDisplay.Paint += new System.Windows.Forms.PaintEventHandler(this.picDisplay_Paint);
			// Handlers are attached before the values are loaded, so the loads below can already
			// trigger repaints and position updates.
			this.txtTitle.TextChanged += new System.EventHandler(this.Value_Changed);
			this.updwXTitle.ValueChanged += new System.EventHandler(this.updwVar_ValueChanged);
			this.updwYTitle.ValueChanged += new System.EventHandler(this.updwVar_ValueChanged);
			
			// NumericUpDown throws ArgumentOutOfRangeException for a value outside
			// Minimum..Maximum. DescriptionX must therefore be 1..128 and DescriptionY 1..8, the
			// designer's limits, or construction fails.
			this.updwXTitle.Value = m_TitleX = m_block.DescriptionX;
			this.updwYTitle.Value = m_TitleY = m_block.DescriptionY;
			this.txtTitle.Text = m_block.Title;

			chkReverse.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
						
			// refresh display
			Recalc();
 		}
		
		private void chkUseS_CheckedChanged(object sender, System.EventArgs e)
		{
			Recalc();			
		}

		private void cmbV_SelectedValueChanged(object sender, System.EventArgs e)
		{
			Recalc();					
		}

        private void Recalc()
        {
            picDisplay.Invalidate();
        }

        private void Value_Changed(object sender, System.EventArgs e)
        {
            picDisplay.Invalidate();
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // The same checkbox value goes into both the V1 and V2 properties, so one checkbox
            // sets both.
            m_block.ModifyPasswordV1 = m_block.ModifyPasswordV2 = chkModifyPassword.Checked;
            m_block.ModifyV1 = m_block.ModifyV2 = chkModify.Checked;
            // The title is saved uppercased, matching the preview, which also draws it with
            // ToUpper.
            m_block.Title = txtTitle.Text.ToUpper();
            m_block.DisplayReverse = chkReverse.Checked;
			m_block.DescriptionX = (int) updwXTitle.Value;
			m_block.DescriptionY = (int) updwYTitle.Value;
        }

		private void picDisplay_Paint(object sender, PaintEventArgs e)
		{
			SolidBrush l_blackBrush;	
			Graphics gc = e.Graphics;
            if (chkReverse.Checked)
            {
                this.picDisplay.BackColor = Color.Black;
                l_blackBrush = new SolidBrush(Color.White);
            }
            else
            {
                this.picDisplay.BackColor = Color.FromArgb(255, 255, 255);
                l_blackBrush = new SolidBrush(Color.Black);
            }        
			// Stored positions are 1-based, so 1 is subtracted before the helper scales them. A
			// title at (1,1) lands at pixel (0, -5).
			DrawLittleString(gc, m_TitleX-1, m_TitleY-1, txtTitle.Text.ToUpper());
			// The time and date are fixed sample strings. Their positions come straight from the
			// block's Var1 and Var2 fields, which no control on this form edits.
			DrawLargeString(gc, m_block.Var1X-1, m_block.Var1Y-1, "8:30:00");
			DrawLittleString(gc, m_block.Var2X-1, m_block.Var2Y-1, "13/01/13 VEN");
            gc = null;
		}

        private void DrawLittleString(Graphics gc, int x, int y, string s)
        {
            int lX,lY;	// local label positions
            SolidBrush lb;
            if (chkReverse.Checked)
                lb = new SolidBrush(Color.White);
            else
                lb = new SolidBrush(Color.Black);
            Font l_font = new Font("System", 20, FontStyle.Regular, GraphicsUnit.Pixel);

            // Zero-based cells: x is scaled by 2 and y by 16 (8 times 2), then raised 5 px. For
            // example, x=127 and y=7 gives (254, 107).
            lX = (x) * 2;
            lY = (y * 8) * 2 - 5;
            s = s.ToUpper();
            for (int i = 0; i < s.Length; i++)
            {
                gc.DrawString(s[i].ToString(), l_font, lb, lX, lY);
                // Characters are placed one by one at a fixed 16 px step, giving monospaced cells.
                lX += 16;
            }
        }


        private void DrawLargeString(Graphics gc, int x, int y, string s)
        {
            int lX,lY;	// local label positions
            SolidBrush lb;
            if (chkReverse.Checked)
                lb = new SolidBrush(Color.White);
            else
                lb = new SolidBrush(Color.Black);
            Font l_font = new Font("System", 48, FontStyle.Regular, GraphicsUnit.Pixel);

            lX = (x) * 2;
            // Same grid as the small text but raised another 24 px for the 48 px font. For
            // example, y=2 gives 32-24-5=3, and the step is 32 px.
            lY = (y * 8) * 2 - 24 - 5;
            s = s.ToUpper();
            for (int i = 0; i < s.Length; i++)
            {
                gc.DrawString(s[i].ToString(), l_font, lb, lX, lY);
                lX += 32;
            }
        }

        private void updwVar_ValueChanged(object sender, EventArgs e)
        {
            // Both spin boxes share this handler, and both values are reread so the cached
            // position is always taken as a pair.
            m_TitleX = (int)updwXTitle.Value;
            m_TitleY = (int)updwYTitle.Value;
            picDisplay.Invalidate();
        }
    }
}
