namespace PLCSketch.UI
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Reflection;
    using System.Windows.Forms;
    using RalroVio.Controls;

    /// <summary>
    /// Parameters of a block (used by UIFBDProgram, for the blocks whose own
    /// dialog is not in the project): UICodeBlockBase's name and remark, and below them the
    /// block's own settings (the public fields and read/write properties its class adds, of
    /// text, number, switch or list type) one a row, taken back when OK is pressed.
    /// </summary>
    public class UIBlockParameters : UICodeBlockBase
    {
        private ParameterGrid grid;

        public UIBlockParameters(Block block, FBDProgram program) : base(block, program)
        {
            grid = new ParameterGrid(block, t => t.IsSubclassOf(typeof(SketchBlock)) && t != typeof(CodeBlock) && t != typeof(CodeBlockc));
            grid.Dock = DockStyle.Bottom;
            grid.Height = Math.Min(300, 24 + grid.Rows.Count * 22);
            Height += grid.Height;
            Controls.Add(grid);
            btnOK.Click += delegate { grid.Take(this, Text); };
        }
    }

    /// <summary>
    /// The own settings of an object (a block or a board) one a row: the public fields and
    /// read/write properties of simple type that the classes chosen by own declare (an override
    /// belongs to the class that first declared it). Take writes back the values that were changed.
    /// </summary>
    public class ParameterGrid : DataGridView
    {
        private object m_target;
        private List<MemberInfo> m_members = new List<MemberInfo>();

        public ParameterGrid(object target, Predicate<Type> own)
        {
            m_target = target;
            AllowUserToAddRows = AllowUserToDeleteRows = false;
            RowHeadersVisible = false;
            Columns.Add("name", "");
            Columns.Add("value", "");
            Columns[0].ReadOnly = true;
            Columns[0].Width = 160;
            Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            foreach (MemberInfo m in target.GetType().GetMembers(BindingFlags.Public | BindingFlags.Instance))
            {
                PropertyInfo p = m as PropertyInfo;
                if (!(m is FieldInfo) && (p == null || !p.CanRead || p.GetSetMethod() == null || p.GetIndexParameters().Length > 0
                    || p.GetGetMethod().GetBaseDefinition().DeclaringType != p.DeclaringType))
                    continue;
                Type type = TypeOf(m);
                if (own(m.DeclaringType) && (type == typeof(string) || type.IsPrimitive || type.IsEnum))
                {
                    string text;
                    // A property this object can't give is none of its settings (a Move's Enable: it has no E pin).
                    try { text = Convert.ToString(m is FieldInfo ? ((FieldInfo)m).GetValue(target) : p.GetValue(target, null)); }
                    catch (TargetInvocationException) { continue; }
                    m_members.Add(m);
                    Rows[Rows.Add(m.Name, text)].Cells[1].Tag = text;
                }
            }
        }

        private static Type TypeOf(MemberInfo m)
        {
            return m is FieldInfo ? ((FieldInfo)m).FieldType : ((PropertyInfo)m).PropertyType;
        }

        public void Take(IWin32Window owner, string caption)
        {
            EndEdit();
            for (int row = 0; row < m_members.Count; row++)
            {
                MemberInfo m = m_members[row];
                Type type = TypeOf(m);
                string text = Convert.ToString(Rows[row].Cells[1].Value) ?? "";
                if (text == (string)Rows[row].Cells[1].Tag)
                    continue;
                try
                {
                    object value = type.IsEnum ? Enum.Parse(type, text, true) : Convert.ChangeType(text, type);
                    if (m is FieldInfo)
                        ((FieldInfo)m).SetValue(m_target, value);
                    else
                        ((PropertyInfo)m).SetValue(m_target, value, null);
                }
                catch (Exception)
                {
                    MessageBox.Show(owner, m.Name + ": " + text, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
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
    public class UICompensator : UIBlockParameters { public UICompensator(CompensatorBlock b, FBDProgram p) : base(b, p) { } }
    public class UIPWM : UIBlockParameters { public UIPWM(PWMBlock b, FBDProgram p) : base(b, p) { } }
    public class UIProperty : UIBlockParameters { public UIProperty(PropertyAddressBlock b, FBDProgram p) : base(b, p) { } }
}
