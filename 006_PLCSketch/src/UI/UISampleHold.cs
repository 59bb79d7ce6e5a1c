/*
 * Edits a sample-and-hold block: one data type shared by pins X and Y, picked from six pin types,
 * and whether enable pin E is shown. The constructor loads the controls from the pins, and only
 * the OK handler writes them back. A paint handler draws one frame around the type selector and
 * the checkbox.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public partial class UISampleHold : UICodeBlockBase
    {
        private SampleAndHoldBlock m_block;
        public UISampleHold()
        {
            InitializeComponent();
        }
        public UISampleHold(SampleAndHoldBlock block, FBDProgram program)
            : base(block, program)
        {
            InitializeComponent();
            m_block = block;
            cmbType.AddItem(Pin.Types.Bool, Pin.GetTextType(Pin.Types.Bool));
            cmbType.AddItem(Pin.Types.INT, Pin.GetTextType(Pin.Types.INT));
            cmbType.AddItem(Pin.Types.Int16, Pin.GetTextType(Pin.Types.Int16));
            cmbType.AddItem(Pin.Types.Int32, Pin.GetTextType(Pin.Types.Int32));
            cmbType.AddItem(Pin.Types.Real32, Pin.GetTextType(Pin.Types.Real32));
            cmbType.AddItem(Pin.Types.CommState, Pin.GetTextType(Pin.Types.CommState));

            chk2.Checked = !m_block.GetPin("E").Hide;
            // A connected E cannot be hidden.
            chk2.Enabled = !m_block.GetPin("E").Connected;

            // X and Y share one type, so it is locked while either is connected; the current value
            // is read from Y.
            cmbType.Enabled = !m_block.GetPin("X").Connected && !m_block.GetPin("Y").Connected;
            cmbType.SelectedItem = m_block.GetPin("Y").Type;
            Paint += UISampleHold_Paint;

        }
        /// <summary>
        /// The frame spans cmbType's width and reaches 5 px above and 4 px below chk2; chk2 from
        /// y=100 to 120 gives a frame from 95 to 124.
        /// </summary>
        private void UISampleHold_Paint(object sender, PaintEventArgs e)
        {
            Rectangle rect = new Rectangle(cmbType.Left, chk2.Top - 5, cmbType.Width, chk2.Bottom - chk2.Top + 9);
            using (Pen p = new Pen(cmbType.BorderColor))
            {
                e.Graphics.DrawRectangle(p, rect);
            }
        }
        private void btnOK_Click(object sender, EventArgs e)
        {
            // An unchecked box hides E.
            m_block.GetPin("E").Hide = !chk2.Checked;
            Pin.Types t = (Pin.Types)cmbType.SelectedItem;
            // Both pins receive the same type, keeping X and Y alike.
            m_block.GetPin("X").Type = t;
            m_block.GetPin("Y").Type = t;

        }
    }
}
