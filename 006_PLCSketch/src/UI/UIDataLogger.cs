/*
 * Edits a data-logger block's settings in a dialog. The constructor copies the block's option
 * flags, per-input types, pointer and trigger settings, trigger levels and input count into the
 * controls, and btnOK_Click writes them back. btnOK_Click then shows or hides the X pins and
 * points the DB pin at a structure in the project that is compatible with the block. Visibility
 * and enablement come from a chain of handlers: cmbInputs_SelectIndexChanged shows rows 1..N and
 * then calls cmbType_SelectIndexChanged, which gives each row either a numeric level box or an
 * edge selector. chk4_PostClick and chkTrg_PostClick keep at least one trigger box checked unless
 * triggers are ignored.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI {
    public partial class UIDataLogger : UICodeBlockBase {
        /// <summary>
        /// The block being edited. Only the parameterized constructor sets it; the parameterless
        /// one leaves it unset.
        /// </summary>
        private DataLoggerBlock m_block;
        /// <summary>
        /// Builds only the designer controls. No block data is loaded and no handlers are attached.
        /// </summary>
        public UIDataLogger() {
            InitializeComponent();
        }
        /// <summary>
        /// The order inside matters. The selectors are filled before their SelectedItem is
        /// assigned, and the visibility handlers run last, because they unbox SelectedItem and read
        /// the restored count.
        /// </summary>
        public UIDataLogger(DataLoggerBlock block, FBDProgram program) : base(block, program) {
            this.m_block = block;

            // Required for Windows Form Designer support
            
            InitializeComponent();

            // The count choices are ushort values 1 to 5. cmbType_SelectIndexChanged,
            // cmbInputs_SelectIndexChanged and btnOK_Click all cast SelectedItem back to ushort,
            // so the items must stay ushort.
            cmbInputs.AddItem((ushort)1, "1");
            cmbInputs.AddItem((ushort)2, "2");
            cmbInputs.AddItem((ushort)3, "3");
            cmbInputs.AddItem((ushort)4, "4");
            cmbInputs.AddItem((ushort)5, "5");

            chk1.Checked = m_block.ExternalClock;
            // An option can be edited only while its pin is unwired. A connected CLK pin locks the
            // external-clock choice at its stored value.
            chk1.Enabled = !m_block.GetPin("CLK").Connected;

            chk2.Checked = m_block.ExternalTimeStamp;
            chk2.Enabled = !m_block.GetPin("T").Connected;
            // chk2 has a PostClick handler because chk3 depends on it.
            chk2.PostClick+=new Checker.PostClickDelegate(chk2_PostClick);
            
            chk3.Checked = m_block.TisDateTime;
            // This enable state is only provisional; the chk2_PostClick call below recomputes it
            // from chk2 as well as the T pin.
            chk3.Enabled = !m_block.GetPin("T").Connected;

            chk4.Checked = m_block.NoTrigger;
            chk4.PostClick += new Checker.PostClickDelegate(chk4_PostClick);

            chk5.Checked = m_block.StartTrigger;
            chk6.Checked = m_block.OneShootArray;

            // Called directly with null arguments so that the same rule as a click applies on
            // load. If chk2 is unchecked, chk3 is cleared and disabled even when the block had
            // TisDateTime set.
            chk2_PostClick(null, null);     //Establece el estado del enabled de chk3

            cmbInputs.SelectIndexChanged+=new SelectBox.SelectIndexChangedDelegate(cmbInputs_SelectIndexChanged);
            // All five type selectors get the same list, BOOL through DINT, in the same order.
            // Each label is looked up in Pin.TypeStrings by the enum's integer value.
            cmbType1.AddItem(Pin.Types.BOOL, Pin.TypeStrings[(int)Pin.Types.BOOL]);
            cmbType2.AddItem(Pin.Types.BOOL, Pin.TypeStrings[(int)Pin.Types.BOOL]);
            cmbType3.AddItem(Pin.Types.BOOL, Pin.TypeStrings[(int)Pin.Types.BOOL]);
            cmbType4.AddItem(Pin.Types.BOOL, Pin.TypeStrings[(int)Pin.Types.BOOL]);
            cmbType5.AddItem(Pin.Types.BOOL, Pin.TypeStrings[(int)Pin.Types.BOOL]);
            
            cmbType1.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            cmbType2.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            cmbType3.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            cmbType4.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            cmbType5.AddItem(Pin.Types.BYTE, Pin.TypeStrings[(int)Pin.Types.BYTE]);
            
            cmbType1.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbType2.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbType3.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbType4.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            cmbType5.AddItem(Pin.Types.WORD, Pin.TypeStrings[(int)Pin.Types.WORD]);
            
            cmbType1.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            cmbType2.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            cmbType3.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            cmbType4.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            cmbType5.AddItem(Pin.Types.DWORD, Pin.TypeStrings[(int)Pin.Types.DWORD]);
            
            cmbType1.AddItem(Pin.Types.SINT, Pin.TypeStrings[(int)Pin.Types.SINT]);
            cmbType2.AddItem(Pin.Types.SINT, Pin.TypeStrings[(int)Pin.Types.SINT]);
            cmbType3.AddItem(Pin.Types.SINT, Pin.TypeStrings[(int)Pin.Types.SINT]);
            cmbType4.AddItem(Pin.Types.SINT, Pin.TypeStrings[(int)Pin.Types.SINT]);
            cmbType5.AddItem(Pin.Types.SINT, Pin.TypeStrings[(int)Pin.Types.SINT]);
            
            cmbType1.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbType2.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbType3.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbType4.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbType5.AddItem(Pin.Types.INT, Pin.TypeStrings[(int)Pin.Types.INT]);
            
            cmbType1.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
            cmbType2.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
            cmbType3.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
            cmbType4.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
            cmbType5.AddItem(Pin.Types.DINT, Pin.TypeStrings[(int)Pin.Types.DINT]);
                       
            // The edge selectors are used only for rows whose type is BOOL. The choices are
            // rising, falling, or both edges.
            cmbTrg1.AddItem(DataLoggerBlock.TriggerTypes.TRG_01, "0->1");
            cmbTrg1.AddItem(DataLoggerBlock.TriggerTypes.TRG_10, "1->0");
            cmbTrg1.AddItem(DataLoggerBlock.TriggerTypes.TRG_BOTH, "0->1 1->0");
            
            cmbTrg2.AddItem(DataLoggerBlock.TriggerTypes.TRG_01, "0->1");
            cmbTrg2.AddItem(DataLoggerBlock.TriggerTypes.TRG_10, "1->0");
            cmbTrg2.AddItem(DataLoggerBlock.TriggerTypes.TRG_BOTH, "0->1 1->0");
            
            cmbTrg3.AddItem(DataLoggerBlock.TriggerTypes.TRG_01, "0->1");
            cmbTrg3.AddItem(DataLoggerBlock.TriggerTypes.TRG_10, "1->0");
            cmbTrg3.AddItem(DataLoggerBlock.TriggerTypes.TRG_BOTH, "0->1 1->0");
            
            cmbTrg4.AddItem(DataLoggerBlock.TriggerTypes.TRG_01, "0->1");
            cmbTrg4.AddItem(DataLoggerBlock.TriggerTypes.TRG_10, "1->0");
            cmbTrg4.AddItem(DataLoggerBlock.TriggerTypes.TRG_BOTH, "0->1 1->0");
            
            cmbTrg5.AddItem(DataLoggerBlock.TriggerTypes.TRG_01, "0->1");
            cmbTrg5.AddItem(DataLoggerBlock.TriggerTypes.TRG_10, "1->0");
            cmbTrg5.AddItem(DataLoggerBlock.TriggerTypes.TRG_BOTH, "0->1 1->0");

            // The level boxes accept positive integers only. btnOK_Click also caps the stored
            // value at 10000.
            txtTrg1.Filter = ExTextBox.Filters.Integer | ExTextBox.Filters.Positive;
            txtTrg2.Filter = ExTextBox.Filters.Integer | ExTextBox.Filters.Positive;
            txtTrg3.Filter = ExTextBox.Filters.Integer | ExTextBox.Filters.Positive;
            txtTrg4.Filter = ExTextBox.Filters.Integer | ExTextBox.Filters.Positive;
            txtTrg5.Filter = ExTextBox.Filters.Integer | ExTextBox.Filters.Positive;
            
            txtTrg1.Value = m_block.TriggerValue1;
            txtTrg2.Value = m_block.TriggerValue2;
            txtTrg3.Value = m_block.TriggerValue3;
            txtTrg4.Value = m_block.TriggerValue4;
            txtTrg5.Value = m_block.TriggerValue5;


            //COMBOS
            //Agrega un manejador de select
            cmbType1.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);
            cmbType2.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);
            cmbType3.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);
            cmbType4.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);
            cmbType5.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);

            // The stored types are restored after the handlers are attached.
            // cmbType_SelectIndexChanged is still called explicitly at the end of the constructor,
            // so the final layout does not depend on whether these assignments raise the event.
            cmbType1.SelectedItem = m_block.XType1;
            cmbType2.SelectedItem = m_block.XType2;
            cmbType3.SelectedItem = m_block.XType3;
            cmbType4.SelectedItem = m_block.XType4;
            cmbType5.SelectedItem = m_block.XType5;

            // A connected X pin locks that row's type, and its pointer flag below, so the data
            // wired into it cannot change shape from this dialog.
            cmbType1.Enabled = !m_block.GetPin("X1").Connected;
            cmbType2.Enabled = !m_block.GetPin("X2").Connected;
            cmbType3.Enabled = !m_block.GetPin("X3").Connected;
            cmbType4.Enabled = !m_block.GetPin("X4").Connected;
            cmbType5.Enabled = !m_block.GetPin("X5").Connected;

            // The input count can be changed only while none of X1..X5 is connected. A lower count
            // makes btnOK_Click hide the higher X pins.
            cmbInputs.Enabled = cmbType1.Enabled && cmbType2.Enabled && cmbType3.Enabled && cmbType4.Enabled && cmbType5.Enabled;

            chkTrg1.Checked = m_block.Trigger1;
            chkTrg2.Checked = m_block.Trigger2;
            chkTrg3.Checked = m_block.Trigger3;
            chkTrg4.Checked = m_block.Trigger4;
            chkTrg5.Checked = m_block.Trigger5;

            chkPtr1.Checked = m_block.Pointer1;
            chkPtr2.Checked = m_block.Pointer2;
            chkPtr3.Checked = m_block.Pointer3;
            chkPtr4.Checked = m_block.Pointer4;
            chkPtr5.Checked = m_block.Pointer5;

            chkPtr1.Enabled = !m_block.GetPin("X1").Connected;
            chkPtr2.Enabled = !m_block.GetPin("X2").Connected;
            chkPtr3.Enabled = !m_block.GetPin("X3").Connected;
            chkPtr4.Enabled = !m_block.GetPin("X4").Connected;
            chkPtr5.Enabled = !m_block.GetPin("X5").Connected;

            cmbTrg1.SelectedItem = m_block.TriggerType1;
            cmbTrg2.SelectedItem = m_block.TriggerType2;
            cmbTrg3.SelectedItem = m_block.TriggerType3;
            cmbTrg4.SelectedItem = m_block.TriggerType4;
            cmbTrg5.SelectedItem = m_block.TriggerType5;

            // Redraws the frame around the option checkboxes on every paint.
            this.Paint += UIDataLogger_Paint;

            chkTrg1.PostClick+=new Checker.PostClickDelegate(chkTrg_PostClick);
            chkTrg2.PostClick += new Checker.PostClickDelegate(chkTrg_PostClick);
            chkTrg3.PostClick += new Checker.PostClickDelegate(chkTrg_PostClick);
            chkTrg4.PostClick += new Checker.PostClickDelegate(chkTrg_PostClick);
            chkTrg5.PostClick += new Checker.PostClickDelegate(chkTrg_PostClick);

            // Applies the chk4 rule once. If triggers are ignored, all five trigger boxes are
            // cleared and disabled; otherwise at least one is left checked.
            chk4_PostClick(null, null);

            chk4.PostClick += new Checker.PostClickDelegate(chk4_PostClick);
                                
            // The count is restored last. cmbType_SelectIndexChanged reads cmbInputs.SelectedItem,
            // so both calls below must come after this assignment to lay out the rows correctly.
            cmbInputs.SelectedItem = m_block.VarCount;
            cmbType_SelectIndexChanged(null, null);
            cmbInputs_SelectIndexChanged(null, null);

        }

  
        /// <summary>
        /// The frame spans txtName's width, from 2 px above chk1 to 3 px below chk6. For example,
        /// chk1.Top = 100 and chk6.Bottom = 200 give y = 98 and height = 105, so the bottom edge is
        /// at 203.
        /// </summary>
        private void UIDataLogger_Paint(object sender, PaintEventArgs e)    {
            Rectangle rc = new Rectangle(txtName.Left, chk1.Top - 2, txtName.Width, chk6.Bottom - chk1.Top + 5);
            // A new pen is created and disposed on each paint, in txtName's border colour.
            using (Pen p=new Pen(txtName.BorderColor)) {
                e.Graphics.DrawRectangle(p, rc);
            }
        }


        #region "HANDLERS"
        /// <summary>
        /// The designer gives btnOK a DialogResult of None, so the dialog result comes only from
        /// the assignment in this handler.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e) {
            // Enforces the trigger rule before the flags are copied. Unless NoTrigger is set, the
            // block is never stored with all five triggers off; chkTrg1 is forced on instead.
            if(!chk4.Checked && !chkTrg1.Checked && !chkTrg2.Checked && !chkTrg3.Checked && !chkTrg4.Checked && !chkTrg5.Checked)
                chkTrg1.Checked = true;

            m_block.Pointer1 = chkPtr1.Checked;
            m_block.Pointer2 = chkPtr2.Checked;
            m_block.Pointer3 = chkPtr3.Checked;
            m_block.Pointer4 = chkPtr4.Checked;
            m_block.Pointer5 = chkPtr5.Checked;

            // Each type and edge selector must hold a selection here, because SelectedItem is
            // unboxed directly to the enum.
            m_block.XType1 = (Pin.Types)cmbType1.SelectedItem;
            m_block.XType2 = (Pin.Types)cmbType2.SelectedItem;
            m_block.XType3 = (Pin.Types)cmbType3.SelectedItem;
            m_block.XType4 = (Pin.Types)cmbType4.SelectedItem;
            m_block.XType5 = (Pin.Types)cmbType5.SelectedItem;

            m_block.Trigger1 = chkTrg1.Checked;
            m_block.Trigger2 = chkTrg2.Checked;
            m_block.Trigger3 = chkTrg3.Checked;
            m_block.Trigger4 = chkTrg4.Checked;
            m_block.Trigger5 = chkTrg5.Checked;

            m_block.TriggerType1 = (DataLoggerBlock.TriggerTypes)cmbTrg1.SelectedItem;
            m_block.TriggerType2 = (DataLoggerBlock.TriggerTypes)cmbTrg2.SelectedItem;
            m_block.TriggerType3 = (DataLoggerBlock.TriggerTypes)cmbTrg3.SelectedItem;
            m_block.TriggerType4 = (DataLoggerBlock.TriggerTypes)cmbTrg4.SelectedItem;
            m_block.TriggerType5 = (DataLoggerBlock.TriggerTypes)cmbTrg5.SelectedItem;

            // Caps each level at 10000. A typed 25000 is stored as 10000, while 500 is stored
            // unchanged.
            m_block.TriggerValue1 = Math.Min((ushort)txtTrg1.Value,(ushort)10000);
            m_block.TriggerValue2 = Math.Min((ushort)txtTrg2.Value, (ushort)10000);
            m_block.TriggerValue3 = Math.Min((ushort)txtTrg3.Value, (ushort)10000);
            m_block.TriggerValue4 = Math.Min((ushort)txtTrg4.Value, (ushort)10000);
            m_block.TriggerValue5 = Math.Min((ushort)txtTrg5.Value, (ushort)10000);

            m_block.ExternalClock = chk1.Checked;
            m_block.TisDateTime = chk3.Checked;
            m_block.ExternalTimeStamp = chk2.Checked;
            m_block.NoTrigger = chk4.Checked;
            m_block.StartTrigger = chk5.Checked;
            m_block.OneShootArray = chk6.Checked;
            // X1..XN are shown and XN+1..X5 are hidden. X1 is never hidden because the count is at
            // least 1. For example, VarCount 3 shows X1, X2 and X3 and hides X4 and X5.
            m_block.VarCount= (ushort)cmbInputs.SelectedItem;
            if(m_block.VarCount >= 1)   m_block.GetPin("X1").Hide = false;
            if(m_block.VarCount >= 2)   m_block.GetPin("X2").Hide = false;
            if(m_block.VarCount >= 3)   m_block.GetPin("X3").Hide = false;
            if(m_block.VarCount >= 4)   m_block.GetPin("X4").Hide = false;
            if(m_block.VarCount >= 5)   m_block.GetPin("X5").Hide = false;

            if(m_block.VarCount < 2)   m_block.GetPin("X2").Hide = true;
            if(m_block.VarCount < 3)   m_block.GetPin("X3").Hide = true;
            if(m_block.VarCount < 4)   m_block.GetPin("X4").Hide = true;
            if(m_block.VarCount < 5)   m_block.GetPin("X5").Hide = true;

            // The result is set before the structure step, so it stays OK even when no PLC is
            // found below.
            DialogResult = DialogResult.OK;

            //COMPRUEBA/CREA COMPATIBLE struct
              StructType S = m_block.CreateCompatibleStruct();

            // N ends up holding either the name of an existing compatible structure or the name of
            // the newly added one.
            string N;
            // Without a PLC, the project structures and the DB pin are left as they were.
            PLC P = m_block.GetPLC();
            if(P != null) {
                // With no compatible structure, S is named "DL_" plus the block name (for example
                // "DL_Log1" for a block named Log1). Any structure already using that name is
                // removed first, so that the name refers only to S.
                if(P.Project.ExistsCompatibleStructure(S, out N) == false)
                {
                    S.Name = "DL_" + m_block.Name;
                    N = S.Name;
                    StructType X = P.Project.GetStructure(N);
                    if(X != null)
                        P.Project.RemoveStructure(X);

                    P.Project.Structures.Add(S);
                }
                //AJUSTA PIN DATABLOCK
                m_block.GetPin("DB").StructureName = N;
            }
        }
        
        /// <summary>
        /// Each row gets either a level box or an edge selector. For example, with count 2, row 1
        /// INT and row 2 BOOL: txtTrg1 shows and cmbTrg1 hides, txtTrg2 hides and cmbTrg2 shows,
        /// and rows 3 to 5 show neither.
        /// </summary>
        private void cmbType_SelectIndexChanged(Object sender, EventArgs e)
        {
            txtTrg1.Enabled = ((Pin.Types)cmbType1.SelectedItem != Pin.Types.BOOL);
            txtTrg2.Enabled = ((Pin.Types)cmbType2.SelectedItem != Pin.Types.BOOL);
            txtTrg3.Enabled = ((Pin.Types)cmbType3.SelectedItem != Pin.Types.BOOL);
            txtTrg4.Enabled = ((Pin.Types)cmbType4.SelectedItem != Pin.Types.BOOL);
            txtTrg5.Enabled = ((Pin.Types)cmbType5.SelectedItem != Pin.Types.BOOL);
            // The count is read on every call, so this handler depends on cmbInputs already having
            // a selection.
            ushort Items=(ushort)cmbInputs.SelectedItem;

            txtTrg1.Visible = ((Pin.Types)cmbType1.SelectedItem != Pin.Types.BOOL) && Items>=1;
            txtTrg2.Visible = ((Pin.Types)cmbType2.SelectedItem != Pin.Types.BOOL) && Items>=2;
            txtTrg3.Visible = ((Pin.Types)cmbType3.SelectedItem != Pin.Types.BOOL) && Items>=3;
            txtTrg4.Visible = ((Pin.Types)cmbType4.SelectedItem != Pin.Types.BOOL) && Items>=4;
            txtTrg5.Visible = ((Pin.Types)cmbType5.SelectedItem != Pin.Types.BOOL) && Items>=5;
            
            // The edge selector's enablement is the inverse of the level box's enablement, not of
            // its visibility. Rows beyond the count therefore still get a consistent enabled
            // state.
            cmbTrg1.Enabled = !txtTrg1.Enabled;
            cmbTrg2.Enabled = !txtTrg2.Enabled;
            cmbTrg3.Enabled = !txtTrg3.Enabled;
            cmbTrg4.Enabled = !txtTrg4.Enabled;
            cmbTrg5.Enabled = !txtTrg5.Enabled;

            cmbTrg1.Visible=!txtTrg1.Enabled && Items>=1;
            cmbTrg2.Visible = !txtTrg2.Enabled && Items>=2;
            cmbTrg3.Visible = !txtTrg3.Enabled && Items>=3;
            cmbTrg4.Visible = !txtTrg4.Enabled && Items>=4;
            cmbTrg5.Visible = !txtTrg5.Enabled && Items>=5;
        }
        
        /// <summary>
        /// Hides the label, type selector, pointer box and trigger box of every row, then shows
        /// rows 1 up to the selected count. Starting from all hidden means that lowering the count
        /// needs no separate branch.
        /// </summary>
        private void cmbInputs_SelectIndexChanged(Object sender, EventArgs e)
        {
            lblX1.Visible = false;
            cmbType1.Visible = false;
            chkPtr1.Visible = false;
            chkTrg1.Visible = false;

            lblX2.Visible = false;
            cmbType2.Visible = false;
            chkPtr2.Visible = false;
            chkTrg2.Visible = false;

            lblX3.Visible = false;
            cmbType3.Visible = false;
            chkPtr3.Visible = false;
            chkTrg3.Visible = false;

            lblX4.Visible = false;
            cmbType4.Visible = false;
            chkPtr4.Visible = false;
            chkTrg4.Visible = false;

            lblX5.Visible = false;
            cmbType5.Visible = false;
            chkPtr5.Visible = false;
            chkTrg5.Visible = false;

            if ((ushort)cmbInputs.SelectedItem >= 1) {
                lblX1.Visible = true;
                cmbType1.Visible = true;
                chkPtr1.Visible = true;
                chkTrg1.Visible = true;
            }

            if ((ushort)cmbInputs.SelectedItem >= 2) {
                lblX2.Visible = true;
                cmbType2.Visible = true;
                chkPtr2.Visible = true;
                chkTrg2.Visible = true;
            }

            if ((ushort)cmbInputs.SelectedItem >= 3) {
                lblX3.Visible = true;
                cmbType3.Visible = true;
                chkPtr3.Visible = true;
                chkTrg3.Visible = true;
            }

            if ((ushort)cmbInputs.SelectedItem >= 4) {
                lblX4.Visible = true;
                cmbType4.Visible = true;
                chkPtr4.Visible = true;
                chkTrg4.Visible = true;
            }

            if ((ushort)cmbInputs.SelectedItem >= 5) {
                lblX5.Visible = true;
                cmbType5.Visible = true;
                chkPtr5.Visible = true;
                chkTrg5.Visible = true;
            }

            // The level boxes and edge selectors also depend on the count, so they are recomputed
            // after each count change.
            cmbType_SelectIndexChanged(null, null);
       }
        
        /// <summary>
        /// If chk4 is checked, all trigger boxes are cleared and disabled. If it is unchecked, they
        /// are re-enabled and chkTrg_PostClick makes sure at least one is checked.
        /// </summary>
        private void chk4_PostClick(Object sender, EventArgs e)     //Ignorar trigger
        {
            if(chk4.Checked) {
                chkTrg1.Checked = false;
                chkTrg2.Checked = false;
                chkTrg3.Checked = false;
                chkTrg4.Checked = false;
                chkTrg5.Checked = false;
            }
            else
                chkTrg_PostClick(null, null);

            chkTrg1.Enabled=!chk4.Checked;
            chkTrg2.Enabled = !chk4.Checked;
            chkTrg3.Enabled = !chk4.Checked;
            chkTrg4.Enabled = !chk4.Checked;
            chkTrg5.Enabled = !chk4.Checked;
        }

        /// <summary>
        /// chk3 only applies together with chk2. Unchecking chk2 clears and disables chk3.
        /// Rechecking chk2 enables chk3 only while the T pin is unconnected, and does not restore
        /// chk3's previous check.
        /// </summary>
        private void chk2_PostClick(Object sender, EventArgs e) {
            if (chk2.Checked == false) {
                chk3.Checked = false;
                chk3.Enabled = false;
            }
            else
                if (m_block.GetPin("T").Connected == false)
                    chk3.Enabled = true;
        }

        /// <summary>
        /// If all five trigger boxes are unchecked, chkTrg1 is checked again. Hidden rows count
        /// too: with count 1 and only chkTrg3 checked, chkTrg1 is left unchecked.
        /// </summary>
        private void chkTrg_PostClick(object sender, EventArgs e)
        {
            bool HayAlgunoTrg=false;

            if(chkTrg1.Checked) HayAlgunoTrg=true;
            if (chkTrg2.Checked) HayAlgunoTrg = true;
            if (chkTrg3.Checked) HayAlgunoTrg = true;
            if (chkTrg4.Checked) HayAlgunoTrg = true;
            if (chkTrg5.Checked) HayAlgunoTrg = true;

            if(!HayAlgunoTrg)
                chkTrg1.Checked=true;

        }
        
        #endregion




    }
}
