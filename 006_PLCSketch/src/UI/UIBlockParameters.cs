namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Reflection;
    using System.Windows.Forms;
    using RalroVio.Controls;

    /// <summary>
    /// Parameters of a block (written from its caller, UIFBDProgram, for the blocks whose own
    /// dialog is not in the project): UICodeBlockBase's name and remark, and below them the
    /// block's own settings (the public fields its class adds, of text, number, switch or list
    /// type) one a row, taken back when OK is pressed.
    /// </summary>
    public class UIBlockParameters : UICodeBlockBase
    {
        private Block m_block;
        private DataGridView grid = new DataGridView();

        public UIBlockParameters(Block block, FBDProgram program) : base(block, program)
        {
            m_block = block;
            grid.AllowUserToAddRows = grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.Columns.Add("name", "");
            grid.Columns.Add("value", "");
            grid.Columns[0].ReadOnly = true;
            grid.Columns[0].Width = 160;
            grid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            foreach (FieldInfo f in Fields())
                grid.Rows.Add(f.Name, Convert.ToString(f.GetValue(block)));
            grid.Dock = DockStyle.Bottom;
            grid.Height = Math.Min(300, 24 + grid.Rows.Count * 22);
            Height += grid.Height;
            Controls.Add(grid);
            btnOK.Click += new EventHandler(btnOK_TakeParameters);
        }

        private System.Collections.Generic.List<FieldInfo> Fields()
        {
            System.Collections.Generic.List<FieldInfo> list = new System.Collections.Generic.List<FieldInfo>();
            foreach (FieldInfo f in m_block.GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
                if (f.DeclaringType.IsSubclassOf(typeof(SketchBlock)) && f.DeclaringType != typeof(CodeBlock)
                    && (f.FieldType == typeof(string) || f.FieldType.IsPrimitive || f.FieldType.IsEnum))
                    list.Add(f);
            return list;
        }

        private void btnOK_TakeParameters(object sender, EventArgs e)
        {
            int row = 0;
            foreach (FieldInfo f in Fields())
            {
                string text = Convert.ToString(grid.Rows[row++].Cells[1].Value) ?? "";
                try
                {
                    f.SetValue(m_block, f.FieldType.IsEnum ? Enum.Parse(f.FieldType, text, true) : Convert.ChangeType(text, f.FieldType));
                }
                catch (Exception)
                {
                    MessageBox.Show(this, f.Name + ": " + text, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
        }
    }

    public class UITimer : UIBlockParameters { public UITimer(TimerBlock b, FBDProgram p) : base(b, p) { } }
    public class UITimerC : UIBlockParameters { public UITimerC(TimerBlockC b, FBDProgram p) : base(b, p) { } }
    public class UIFlipFlop : UIBlockParameters { public UIFlipFlop(FlipFlopBlock b, FBDProgram p) : base(b, p) { } }
    public class UIFlipFlopC : UIBlockParameters { public UIFlipFlopC(FlipFlopBlockC b, FBDProgram p) : base(b, p) { } }
    public class UIMoveData : UIBlockParameters { public UIMoveData(MoveDataBlock b, FBDProgram p) : base(b, p) { } }
    public class UIPOnOff : UIBlockParameters { public UIPOnOff(POnOffBlock b, FBDProgram p) : base(b, p) { } }
    public class UICounter : UIBlockParameters { public UICounter(CounterBlock b, FBDProgram p) : base(b, p) { } }
    public class UICounter16C : UIBlockParameters { public UICounter16C(Counter16BlockC b, FBDProgram p) : base(b, p) { } }
    public class UIMath2Args : UIBlockParameters { public UIMath2Args(Math2ArgsBlock b, FBDProgram p) : base(b, p) { } }
    public class UIPromoter : UIBlockParameters { public UIPromoter(PromoterBlock b, FBDProgram p) : base(b, p) { } }
    public class UIMasterC : UIBlockParameters { public UIMasterC(ComMasterC b, FBDProgram p) : base(b, p) { } }
    public class UIVariable : UIBlockParameters { public UIVariable(VariableBlock b, FBDProgram p) : base(b, p) { } }
    public class UICompensator : UIBlockParameters { public UICompensator(CompensatorBlock b, FBDProgram p) : base(b, p) { } }
    public class UIPWM : UIBlockParameters { public UIPWM(PWMBlock b, FBDProgram p) : base(b, p) { } }
    public class UIProperty : UIBlockParameters { public UIProperty(PropertyAddressBlock b, FBDProgram p) : base(b, p) { } }
    public class UIFixedAddress : UIBlockParameters { public UIFixedAddress(FixedCustomAddressBlock b, FBDProgram p) : base(b, p) { } }
}
