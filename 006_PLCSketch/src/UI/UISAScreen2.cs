/*
 * Editor panel for a Screen2Block. The constructor copies the block's Modify and ModifyPassword
 * flags into their checkboxes. It then fills cmbPOnOff with a leading "none" entry plus every
 * POnOffBlockSA found in the PLC's programs, and preselects the block's ProgramName. The block
 * changes only in btnOK_Click, which the designer wires to the OK button. Every refresh path ends
 * in picDisplay.Invalidate. The paint handler only sets the preview's background colour from
 * chkReverse.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.Resources;

namespace PLCSketch.UI
{
	public partial class UISAScreen2 : UICodeBlockBase
	{

		/// <summary>
		/// Block being edited; in this class only btnOK_Click writes to it.
		/// </summary>
		Screen2Block m_block;
        string m_test3;
		
		public UISAScreen2()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

        public UISAScreen2(Screen2Block block, FBDProgram program)
            : base(block, program)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

			// set pointer to block
			m_block = block;

            chkModifyPassword.Checked = m_block.ModifyPassword;
            chkModify.Checked = m_block.Modify;
            // Added before the scan so the entry labelled with ResStrings.STRING_NONE stays first,
            // ahead of every listed block.
            cmbPOnOff.AddItem("", ResStrings.STRING_NONE);

            // list the power on/off blocks of all programs
            foreach (FBDProgram prog in program.PLC.GetAllPrograms())
            {
                // Walks every diagram of every program that the PLC returns, including the one
                // being edited, so the list can hold power on/off blocks from other programs.
                foreach (RalroVio.Controls.Diagram dia in prog.Diagrams)
                {
                    foreach (RalroVio.Controls.Block block1 in dia.Blocks)
                    {
                        if (block1 is POnOffBlockSA)
                        {
                            // The name is the first argument and "name(remark)" is the second; for
                            // example, a block P1 with remark Pump appears as "P1(Pump)".
                            cmbPOnOff.AddItem(block1.Name, block1.Name + "(" + block1.Remark + ")");
                        }
                    }
                }
            }

            // Selection happens after the list is filled, so the stored name can be matched
            // against the entries just added.
            cmbPOnOff.SelectedItem = m_block.ProgramName;

            // set paint event
            picDisplay.Paint += new System.Windows.Forms.PaintEventHandler(this.picDisplay_Paint);
						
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
            m_block.ModifyPassword = chkModifyPassword.Checked;
            m_block.Modify = chkModify.Checked;
            // Saves the selected entry into the same property the constructor used to preselect
            // it, so the choice carries over to the next time the editor opens.
            m_block.ProgramName = (string)cmbPOnOff.SelectedItem;
        }

		private void picDisplay_Paint(object sender, PaintEventArgs e)
		{
			Graphics gc = e.Graphics;
            // Nothing else is painted, so the preview shows only a black or white background
            // depending on chkReverse.
            if (chkReverse.Checked)
            {
                this.picDisplay.BackColor = Color.Black;
            }
            else
            {
                this.picDisplay.BackColor = Color.FromArgb(255, 255, 255);
            }        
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

            // x and y are zero-based cells: x is scaled by 2 and y by 16, then raised 5 px. For
            // example, x=3 and y=2 gives (6, 27).
            lX = (x) * 2;
            lY = (y * 8) * 2 - 5;
            s = s.ToUpper();
            for (int i = 0; i < s.Length; i++)
            {
                gc.DrawString(s[i].ToString(), l_font, lb, lX, lY);
                // Each character is drawn on its own with a fixed 16 px step, so widths stay
                // monospaced whatever the font's spacing.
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
            // This is the same grid as DrawLittleString but raised a further 24 px for the 48 px
            // font. For example, y=2 gives 32-24-5=3, and characters step 32 px.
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
            picDisplay.Invalidate();
        }
    }
}
