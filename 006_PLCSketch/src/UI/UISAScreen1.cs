/*
 * Edits the settings of a Screen1Block in a dialog and draws a live preview of the screen those
 * settings describe. The constructor copies the block's positions, texts, flags and type choices
 * into the controls, then hooks handlers so that later edits either call Recalc, which rebuilds
 * the sample value strings and enables or clears dependent check boxes, or just invalidate
 * picDisplay. picDisplay_Paint reads the controls and the cached position fields and draws each
 * used item through DrawLittleString, DrawLargeString or an icon image. Nothing reaches the block
 * until btnOK_Click, which checks the V2 limits first and then copies every control back and hides
 * the pins of unused items.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Text;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class UISAScreen1 : UICodeBlockBase
    {
        /// <summary>
        /// Block being edited; it is read in the constructor and written only by btnOK_Click.
        /// </summary>
        Screen1Block m_block;
        private System.Windows.Forms.Label lblOperation;
        private System.Windows.Forms.PictureBox picDisplay;
        protected RalroVio.Controls.ExTextBox txtTitle;
        protected RalroVio.Controls.ExTextBox txtVar1;
        protected RalroVio.Controls.ExTextBox txtVar2;
        protected RalroVio.Controls.ExTextBox txtState1OFF;
        protected RalroVio.Controls.ExTextBox txtState2OFF;
        protected RalroVio.Controls.ExTextBox txtVar3;
        private System.Windows.Forms.Label label7;
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Preview positions of each item in the spinners' units, column 1 to 128 and row 1 to 8;
        /// picDisplay_Paint reads these fields rather than the spinners, and updwVar_ValueChanged
        /// refreshes them.
        /// </summary>
        private int m_var1X;
        private int m_var1Y;
        private int m_var2X;
        private int m_var2Y;
        private int m_var3X;
        private int m_var3Y;
        private int m_State1X;
        private int m_State1Y;
        private int m_State2X;
        private int m_State2Y;
        private int m_TitleX;
        private int m_TitleY;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.CheckBox chkUMV1;
        private System.Windows.Forms.CheckBox chkUMV2;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.CheckBox chkModifyV1;
        private System.Windows.Forms.CheckBox chkModifyV2;
        private System.Windows.Forms.CheckBox chkUseV1;
        private System.Windows.Forms.CheckBox chkUseV2;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.CheckBox chkUseS2;
        private System.Windows.Forms.CheckBox chkUseS1;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.Label label13;
        protected RalroVio.Controls.ExTextBox txtMinV2;
        protected RalroVio.Controls.ExTextBox txtMaxV2;
        private System.Windows.Forms.CheckBox chkUseV3;
        private System.Windows.Forms.CheckBox chkModifyV3;
        private System.Windows.Forms.ComboBox cmbV2;
        private System.Windows.Forms.CheckBox chkUseIconV2;
        private System.Windows.Forms.ComboBox cmbV1;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.CheckBox chkUseIconV1;
        private System.Windows.Forms.NumericUpDown updwYVar1;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.NumericUpDown updwXVar1;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.CheckBox chkLargeChar2;
        private System.Windows.Forms.CheckBox chkLargeChar1;
        /// <summary>
        /// Sample value text for V1, with its unit when the unit box allows it, which Recalc builds
        /// from the selected type and the preview draws after the label or icon; m_test2 plays the
        /// same role for V2.
        /// </summary>
        private string m_test1;
        private string m_test2;
        private System.Windows.Forms.CheckBox chkModPassword4;
        private System.Windows.Forms.CheckBox chkModPassword3;
        private System.Windows.Forms.CheckBox chkModPassword2;
        private System.Windows.Forms.CheckBox chkModPassword1;
        private System.Windows.Forms.CheckBox chkModPassword5;
        private System.Windows.Forms.Label label19;
        private System.Windows.Forms.CheckBox chkReverse;
        private System.Windows.Forms.NumericUpDown updwYVar3;
        private System.Windows.Forms.NumericUpDown updwYState1;
        private System.Windows.Forms.NumericUpDown updwYVar2;
        private System.Windows.Forms.NumericUpDown updwYState2;
        private System.Windows.Forms.NumericUpDown updwXState2;
        private System.Windows.Forms.NumericUpDown updwXState1;
        private System.Windows.Forms.NumericUpDown updwXVar3;
        private System.Windows.Forms.NumericUpDown updwXVar2;
        private System.Windows.Forms.NumericUpDown updwYTitle;
        private System.Windows.Forms.NumericUpDown updwXTitle;
        private System.Windows.Forms.Label label20;
        private System.Windows.Forms.Label label21;
        private System.Windows.Forms.CheckBox chkModifyState1;
        private System.Windows.Forms.CheckBox chkModifyState2;
        private System.Windows.Forms.CheckBox chkUseIconS1;
        private System.Windows.Forms.CheckBox chkUseIconS2;
        private System.Windows.Forms.CheckBox chkUseIconV3;
        protected RalroVio.Controls.ExTextBox txtState1ON;
        protected RalroVio.Controls.ExTextBox txtState2ON;
        private System.Windows.Forms.PictureBox imgT;
        private System.Windows.Forms.PictureBox imgUR;
        private System.Windows.Forms.PictureBox imgSun;
        private System.Windows.Forms.PictureBox imgMoon;
        private System.Windows.Forms.PictureBox imgIce;
        private System.Windows.Forms.ComboBox cmbS2;
        private System.Windows.Forms.PictureBox imgON;
        private string m_test3;
		
        /// <summary>
        /// Builds the controls only: m_block stays null, no block values are loaded and no change
        /// handlers are hooked.
        /// </summary>
        public UISAScreen1()
        {
           this.InitializeComponent();
        }

        /// <summary>
        /// Loads the block into the controls and wires the handlers; the order of the steps matters
        /// because several handlers read controls that must already hold values.
        /// </summary>
        public UISAScreen1(Screen1Block block, FBDProgram program)
            : base(block, program)
        {
            InitializeComponent();
            m_block = block;
            // Starting positions for some items; the block's own values replace all of them
            // further down.
            m_var1X = 1;
            m_var1Y = 2;
            m_var2X = 1;
            m_var2Y = 1;
            m_var3X = 1;
            m_var3Y = 3;
            m_TitleX = 1;
            m_TitleY = 1;
			
            // Repaint-only handlers go first: Value_Changed just toggles the V1 and V2 label boxes
            // and invalidates the preview, so it can fire while the controls are still being
            // filled.
            this.picDisplay.Paint += new PaintEventHandler(picDisplay_Paint);
            txtTitle.TextChanged += new EventHandler(Value_Changed);
            txtVar1.TextChanged += new EventHandler(Value_Changed);
            txtVar2.TextChanged += new EventHandler(Value_Changed);
            txtVar3.TextChanged += new EventHandler(Value_Changed);
            txtState1OFF.TextChanged += new EventHandler(Value_Changed);
            txtState2OFF.TextChanged += new EventHandler(Value_Changed);

            chkUMV1.CheckedChanged += new EventHandler(Value_Changed);
            chkUMV2.CheckedChanged += new EventHandler(Value_Changed);
            chkUseV1.CheckedChanged += new EventHandler(Value_Changed);
            chkUseV2.CheckedChanged += new EventHandler(Value_Changed);
            chkUseV3.CheckedChanged += new EventHandler(Value_Changed);
            chkUseS1.CheckedChanged += new EventHandler(Value_Changed);
            chkUseS2.CheckedChanged += new EventHandler(Value_Changed);
            chkUseIconV1.CheckedChanged += new EventHandler(Value_Changed);
            chkUseIconV2.CheckedChanged += new EventHandler(Value_Changed);
            chkUseIconV3.CheckedChanged += new EventHandler(Value_Changed);
            chkUseIconS1.CheckedChanged += new EventHandler(Value_Changed);
            chkUseIconS2.CheckedChanged += new EventHandler(Value_Changed);


            // Spinner handlers are hooked before the spinners are loaded, so each load below can
            // fire updwVar_ValueChanged; the Use boxes still hold their initial state then, so the
            // handler may skip item positions, while it re-reads both title spinners every time.
            updwXVar1.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwYVar1.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwXVar2.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwYVar2.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwXVar3.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwYVar3.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwYState1.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwXState1.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwXState2.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwYState2.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwXTitle.ValueChanged += new EventHandler(updwVar_ValueChanged);
            updwYTitle.ValueChanged += new EventHandler(updwVar_ValueChanged);


            // The chained assignment writes the field first and the spinner second, so the field
            // holds the block's value even when the handler skips the item or no ValueChanged
            // fires because the value is unchanged. NumericUpDown throws
            // ArgumentOutOfRangeException outside its range, so stored X positions must lie in 1
            // to 128 and Y positions in 1 to 8.
            updwXVar1.Value = this.m_var1X = block.Var1X;
            updwYVar1.Value = this.m_var1Y = block.Var1Y;
            updwXVar2.Value = this.m_var2X = block.Var2X;
            updwYVar2.Value = this.m_var2Y = block.Var2Y;
            updwXVar3.Value = this.m_var3X = block.Var3X;
            updwYVar3.Value = this.m_var3Y = block.Var3Y;
            updwXState1.Value = this.m_State1X = block.VarState1X;
            updwYState1.Value = this.m_State1Y = block.VarState1Y;
            updwXState2.Value = this.m_State2X = block.VarState2X;
            updwYState2.Value = this.m_State2Y = block.VarState2Y;
            updwXTitle.Value = this.m_TitleX = block.DescriptionX;
            updwYTitle.Value = this.m_TitleY = block.DescriptionY;


            txtTitle.Text = block.Title;
            txtVar1.Text = block.DescriptionV1;
            txtVar2.Text = block.DescriptionV2;
            txtVar3.Text = block.DescriptionV3;
            txtState1OFF.Text = block.DescriptionState1OFF;
            txtState2OFF.Text = block.DescriptionState2OFF;
            txtState1ON.Text = block.DescriptionState1ON;
            txtState2ON.Text = block.DescriptionState2ON;

            chkModifyV1.Checked = block.ModifyV1;
            chkModifyV2.Checked = block.ModifyV2;
            chkModifyV3.Checked = block.ModifyV3;
            chkModifyState1.Checked = block.ModifyS1;
            chkModifyState2.Checked = block.ModifyS2;
            chkUMV1.Checked = block.ShowUMV1;
            chkUMV2.Checked = block.ShowUMV2;
            chkUseV1.Checked = block.UseV1;
            chkUseV2.Checked = block.UseV2;
            chkUseV3.Checked = block.UseV3;
            chkUseS1.Checked = block.UseS1;
            chkUseS2.Checked = block.UseS2;

            // A Use box can be changed unless its pin is both connected and in use; V1 used with a
            // connected pin gives false || false, so the box is disabled and the item cannot be
            // switched off while wired.
            chkUseV1.Enabled = (!block.GetPin("V1").Connected) || (!block.UseV1);
            chkUseV2.Enabled = (!block.GetPin("V2").Connected) || (!block.UseV2);
            chkUseV3.Enabled = (!block.GetPin("V3").Connected) || (!block.UseV3);
            chkUseS1.Enabled = (!block.GetPin("S1").Connected) || (!block.UseS1);
            chkUseS2.Enabled = (!block.GetPin("S2").Connected) || (!block.UseS2);

            chkLargeChar1.Checked = block.Var1Large;
            chkLargeChar2.Checked = block.Var2Large;
            chkReverse.Checked = block.DisplayReverse;

            // Recalc handlers are hooked only after the Use, large-character and reverse boxes are
            // loaded, because Recalc dereferences the selected items of cmbV1 and cmbV2, which are
            // still empty here; the first Recalc comes when the icon boxes are loaded, after both
            // combos have a selection.
            this.chkUseV1.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseV2.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseV3.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseS1.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseS2.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkReverse.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseIconV1.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseIconV2.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseIconV3.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseIconS1.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUseIconS2.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUMV1.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkUMV2.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);


            this.chkLargeChar1.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);
            this.chkLargeChar2.CheckedChanged += new EventHandler(chkUseS_CheckedChanged);

            // The combo holds TItem objects whose ToString returns Description, so the list shows
            // the description while the code reads the code property of SelectedItem directly.
            cmbV1.ValueMember = "code";
            cmbV1.DisplayMember = "Description";
     
            // Codes 0 to 3 drive Recalc and the preview: 0 and 1 are values shown with a unit and
            // an optional icon, 2 is shown masked as asterisks, and 3 as a plain number with
            // neither unit nor icon.
            cmbV1.Items.Add(new TItem() { code = 0, Description = "T(°C)"});
            cmbV1.Items.Add(new TItem() { code = 1, Description = "UR(%)" });
            cmbV1.Items.Add(new TItem() { code = 2, Description = "Password" });
            cmbV1.Items.Add(new TItem() { code = 3, Description = "Numero Positivo" });

            // Selects the entry whose code equals the stored type; with no match SelectedItem
            // stays null, and Recalc and btnOK_Click dereference it, so Var1Type must be one of 0
            // to 3.
            foreach (TItem ai in cmbV1.Items)
            {
                if (ai.code == block.Var1Type)
                {
                    cmbV1.SelectedItem = ai;
                    break;
                }
            }

            // false pairs with the moon image and true with the ice image in the preview;
            // btnOK_Click saves the chosen value as IconTypeS2.
            cmbS2.Items.Add(new IconS2Item() { value = false, Description = "moon/sun" });
            cmbS2.Items.Add(new IconS2Item() { value = true, Description = "ice/sun" });

            foreach (IconS2Item ai in cmbS2.Items)
            {
                if (ai.value == block.IconTypeS2)
                {
                    cmbS2.SelectedItem = ai;
                    break;
                }
            }



            // Hooked after the initial selection so selecting the stored type does not call Recalc
            // while cmbV2 is still empty.
            cmbV1.SelectedValueChanged += new EventHandler(cmbV_SelectedValueChanged);

            cmbV2.DisplayMember = "Description";

            cmbV2.Items.Add(new TItem() { code = 0, Description = "T(°C)" });
            cmbV2.Items.Add(new TItem() { code = 1, Description = "UR(%)" });
            cmbV2.Items.Add(new TItem() { code = 2, Description = "Password" });
            cmbV2.Items.Add(new TItem() { code = 3, Description = "Numero Positivo" });

            foreach (TItem ai in cmbV2.Items)
            {
                if (ai.code == block.Var2Type)
                {
                    cmbV2.SelectedItem = ai;
                    break;
                }
            }

            // Both are hooked after cmbV2 and cmbS2 have their selections, for the same reason.
            this.cmbV2.SelectedValueChanged += new EventHandler(cmbV_SelectedValueChanged);
            this.cmbS2.SelectedValueChanged += new EventHandler(cmbV_SelectedValueChanged);


            chkModPassword1.Checked = block.ModifyPasswordV1;
            chkModPassword2.Checked = block.ModifyPasswordV2;
            chkModPassword3.Checked = block.ModifyPasswordV3;
            chkModPassword4.Checked = block.ModifyPasswordState1;
            chkModPassword5.Checked = block.ModifyPasswordState2;

            // Loading the icon boxes fires both Value_Changed and Recalc, which can now read both
            // combo selections; Recalc may clear a state-modify box whose icon box is unchecked.
            chkUseIconV1.Checked = block.ShowIconV1;
            chkUseIconV2.Checked = block.ShowIconV2;
            chkUseIconV3.Checked = block.ShowIconV3;
            chkUseIconS1.Checked = block.ShowIconS1;
            chkUseIconS2.Checked = block.ShowIconS2;

            // The state-modify boxes are reloaded from the block after the icon boxes fired
            // Recalc; the final Recalc below still clears each one whose icon box is unchecked.
            chkModifyState1.Checked = block.ModifyS1;
            chkModifyState2.Checked = block.ModifyS2;

            // The V2 limits are shown as text; btnOK_Click parses them back into 16-bit integers.
            txtMinV2.Value = block.V2Min;
            txtMaxV2.Value = block.V2Max;
            

            // Builds the sample strings and applies the per-type rules to the loaded values even
            // if no handler fired during loading, and queues the first paint.
            this.Recalc();
        }

        /// <summary>
        /// Shared by the Use, icon, unit, large-character and reverse boxes, since any of them can
        /// change what Recalc enables or what the preview shows.
        /// </summary>
        private void chkUseS_CheckedChanged(object sender, EventArgs e)
        { 
          this.Recalc();
        }
        /// <summary>
        /// Shared by cmbV1, cmbV2 and cmbS2.
        /// </summary>
        private void cmbV_SelectedValueChanged(object sender, EventArgs e)
        { 
          this.Recalc();
        }
        /// <summary>
        /// Derives the preview's sample value strings from the selected types and enforces which
        /// options each type allows, then invalidates the preview. Clearing a box that has this
        /// method as its handler calls it again from inside; the nested run reads the same
        /// selections, and since setting a box to the value it already has fires no event, the
        /// nesting ends.
        /// </summary>
        private void Recalc()
        {
            string sValue1 = "", sValue2 = "";
            string cUM1 = "";
            string cUM2 = "";

            // Rebuilt from empty on each call so repeated calls do not append to the previous
            // result.
            m_test1 = ""; 
            m_test2 = "";
            m_test3 = "";

            // Example: code 0 with the unit box checked gives m_test1 = "23.5°C"; code 2 gives
            // "*****" and clears and disables the icon, unit and large-character boxes, so a
            // masked value never gets a unit or icon. A code outside 0 to 3 leaves m_test1 empty.
            switch ((cmbV1.SelectedItem as TItem).code)
            {
                case 0:
                    chkUseIconV1.Enabled = true;
                    chkUMV1.Enabled = true;
                    chkLargeChar1.Enabled = true;
                    sValue1 = "23.5"; cUM1 = "°C";
                    break;
                case 1:
                    chkUseIconV1.Enabled = true;
                    chkUMV1.Enabled = true;
                    chkLargeChar1.Enabled = true;
                    sValue1 = "55"; cUM1 = "%";
                    break;
                case 2:
                    chkUseIconV1.Enabled = false;
                    chkUMV1.Enabled = false;
                    chkUseIconV1.Checked = false;
                    chkUMV1.Checked = false; 
                    chkLargeChar1.Checked = false;
                    chkLargeChar1.Enabled = false;
                    sValue1 = "*****"; cUM1 = "";
                    break;
                case 3:
                    chkUseIconV1.Enabled = false;
                    chkUMV1.Enabled = false;
                    chkUseIconV1.Checked = false;
                    chkUMV1.Checked = false;
                    chkLargeChar1.Enabled = false;
                    cUM1 = "";
                    sValue1 = "65535";
                    break;

                default:
                    break;
            }

            m_test1 += sValue1;
            // Read after the switch, so for codes 2 and 3 the box has just been cleared and no
            // unit is added.
            if (chkUMV1.Checked)
            {
                m_test1 += cUM1; //units of measure
            }

            // Same rules for V2; only the temperature sample differs, "21.0" instead of "23.5".
            switch ((cmbV2.SelectedItem as TItem).code)
            {
                case 0:
                    chkUseIconV2.Enabled = true;
                    chkUMV2.Enabled = true;
                    chkLargeChar2.Enabled = true;
                    sValue2 = "21.0";
                    cUM2 = "°C";
                    break;
                case 1:
                    chkUseIconV2.Enabled = true;
                    chkUMV2.Enabled = true;
                    chkLargeChar2.Enabled = true;
                    sValue2 = "55"; cUM2 = "%";
                    break;
                case 2:
                    chkUseIconV2.Enabled = false;
                    chkUMV2.Enabled = false;
                    chkUseIconV2.Checked = false;
                    chkUMV2.Checked = false; 
                    chkLargeChar2.Checked = false;
                    chkLargeChar2.Enabled = false;
                    sValue2 = "*****"; cUM2 = "";
                    break;
                case 3:
                    chkUseIconV2.Enabled = false;
                    chkUMV2.Enabled = false;
                    chkUseIconV2.Checked = false;
                    chkUMV2.Checked = false;
                    chkLargeChar2.Enabled = false;
                    cUM2 = "";
                    sValue2 = "65535";
                    break;
                default:
                    break;
            }
            m_test2 += sValue2;
            if (chkUMV2.Checked)
            {
                m_test2 += cUM2; //units of measure
            }



            // Each time Recalc runs, a state's modify box is cleared if its icon box is off; the
            // modify boxes have no handler of their own, so checking one afterwards stays until
            // Recalc runs again.
            if (!chkUseIconS1.Checked)
            {
                chkModifyState1.Checked = false;
            }
            if (!chkUseIconS2.Checked)
            {
                chkModifyState2.Checked = false;
            }
            this.picDisplay.Invalidate();         
        }

        /// <summary>
        /// Runs for title, label and state text edits and for the Use, unit and icon boxes; the V1
        /// and V2 label boxes are disabled while an icon takes the label's place in the preview.
        /// </summary>
        private void Value_Changed(object sender, EventArgs e)
        {
            txtVar1.Enabled = !chkUseIconV1.Checked;
            txtVar2.Enabled = !chkUseIconV2.Checked;

            this.picDisplay.Invalidate();  
        }

        /// <summary>
        /// Disposes the component container when one was created, then lets the base class dispose
        /// the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }




#region Component Designer generated code

		/// <summary>
		/// Creates the controls, applies their localized resources, places them in the table and
		/// sets the spinner ranges, 1 to 128 for X and 1 to 8 for Y; it also configures controls
		/// inherited from the base class and wires btnOK's Click to btnOK_Click.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UISAScreen1));
			this.lblOperation = new System.Windows.Forms.Label();
			this.picDisplay = new System.Windows.Forms.PictureBox();
			this.txtTitle = new RalroVio.Controls.ExTextBox();
			this.txtVar1 = new RalroVio.Controls.ExTextBox();
			this.txtVar2 = new RalroVio.Controls.ExTextBox();
			this.txtState1OFF = new RalroVio.Controls.ExTextBox();
			this.txtState2OFF = new RalroVio.Controls.ExTextBox();
			this.txtVar3 = new RalroVio.Controls.ExTextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.label10 = new System.Windows.Forms.Label();
			this.chkUMV1 = new System.Windows.Forms.CheckBox();
			this.chkUMV2 = new System.Windows.Forms.CheckBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.chkModifyV1 = new System.Windows.Forms.CheckBox();
			this.chkModifyV2 = new System.Windows.Forms.CheckBox();
			this.chkUseV1 = new System.Windows.Forms.CheckBox();
			this.chkUseV2 = new System.Windows.Forms.CheckBox();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.chkUseIconV3 = new System.Windows.Forms.CheckBox();
			this.chkUseIconS1 = new System.Windows.Forms.CheckBox();
			this.chkUseIconS2 = new System.Windows.Forms.CheckBox();
			this.chkModifyState1 = new System.Windows.Forms.CheckBox();
			this.updwYVar3 = new System.Windows.Forms.NumericUpDown();
			this.updwYState1 = new System.Windows.Forms.NumericUpDown();
			this.updwYVar2 = new System.Windows.Forms.NumericUpDown();
			this.updwXState1 = new System.Windows.Forms.NumericUpDown();
			this.updwXVar3 = new System.Windows.Forms.NumericUpDown();
			this.updwXVar2 = new System.Windows.Forms.NumericUpDown();
			this.chkModPassword4 = new System.Windows.Forms.CheckBox();
			this.chkModPassword3 = new System.Windows.Forms.CheckBox();
			this.chkModPassword2 = new System.Windows.Forms.CheckBox();
			this.chkModPassword1 = new System.Windows.Forms.CheckBox();
			this.chkModPassword5 = new System.Windows.Forms.CheckBox();
			this.label19 = new System.Windows.Forms.Label();
			this.chkLargeChar2 = new System.Windows.Forms.CheckBox();
			this.chkLargeChar1 = new System.Windows.Forms.CheckBox();
			this.label18 = new System.Windows.Forms.Label();
			this.updwYVar1 = new System.Windows.Forms.NumericUpDown();
			this.label17 = new System.Windows.Forms.Label();
			this.label16 = new System.Windows.Forms.Label();
			this.cmbV2 = new System.Windows.Forms.ComboBox();
			this.chkUseIconV2 = new System.Windows.Forms.CheckBox();
			this.chkUseS2 = new System.Windows.Forms.CheckBox();
			this.chkUseS1 = new System.Windows.Forms.CheckBox();
			this.label14 = new System.Windows.Forms.Label();
			this.label13 = new System.Windows.Forms.Label();
			this.label12 = new System.Windows.Forms.Label();
			this.cmbV1 = new System.Windows.Forms.ComboBox();
			this.label11 = new System.Windows.Forms.Label();
			this.txtMinV2 = new RalroVio.Controls.ExTextBox();
			this.txtMaxV2 = new RalroVio.Controls.ExTextBox();
			this.chkUseV3 = new System.Windows.Forms.CheckBox();
			this.chkModifyV3 = new System.Windows.Forms.CheckBox();
			this.label15 = new System.Windows.Forms.Label();
			this.chkUseIconV1 = new System.Windows.Forms.CheckBox();
			this.updwXVar1 = new System.Windows.Forms.NumericUpDown();
			this.txtState1ON = new RalroVio.Controls.ExTextBox();
			this.txtState2ON = new RalroVio.Controls.ExTextBox();
			this.cmbS2 = new System.Windows.Forms.ComboBox();
			this.chkModifyState2 = new System.Windows.Forms.CheckBox();
			this.updwYState2 = new System.Windows.Forms.NumericUpDown();
			this.updwXState2 = new System.Windows.Forms.NumericUpDown();
			this.chkReverse = new System.Windows.Forms.CheckBox();
			this.updwYTitle = new System.Windows.Forms.NumericUpDown();
			this.updwXTitle = new System.Windows.Forms.NumericUpDown();
			this.label20 = new System.Windows.Forms.Label();
			this.label21 = new System.Windows.Forms.Label();
			this.imgT = new System.Windows.Forms.PictureBox();
			this.imgUR = new System.Windows.Forms.PictureBox();
			this.imgSun = new System.Windows.Forms.PictureBox();
			this.imgMoon = new System.Windows.Forms.PictureBox();
			this.imgIce = new System.Windows.Forms.PictureBox();
			this.imgON = new System.Windows.Forms.PictureBox();
			((System.ComponentModel.ISupportInitialize)(this.picDisplay)).BeginInit();
			this.tableLayoutPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.updwYVar3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYState1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYVar2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXState1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXVar3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXVar2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYVar1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXVar1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYState2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXState2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYTitle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXTitle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imgT)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imgUR)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imgSun)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imgMoon)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imgIce)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.imgON)).BeginInit();
			this.SuspendLayout();
			// 
			// txtName
			// 
			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			resources.ApplyResources(this.txtName, "txtName");
			// 
			// txtRemark
			// 
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			resources.ApplyResources(this.txtRemark, "txtRemark");
			// 
			// btnOK
			// 
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			resources.ApplyResources(this.chkShowRemark, "chkShowRemark");
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			// 
			// lblOperation
			// 
			resources.ApplyResources(this.lblOperation, "lblOperation");
			this.lblOperation.Name = "lblOperation";
			this.help.SetShowHelp(this.lblOperation, ((bool)(resources.GetObject("lblOperation.ShowHelp"))));
			// 
			// picDisplay
			// 
			this.picDisplay.BackColor = System.Drawing.Color.White;
			this.picDisplay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.picDisplay, "picDisplay");
			this.picDisplay.Name = "picDisplay";
			this.picDisplay.TabStop = false;
			// 
			// txtTitle
			// 
			this.txtTitle.AcceptsTab = true;
			this.txtTitle.BackColor = System.Drawing.SystemColors.Window;
			this.txtTitle.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtTitle.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtTitle.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtTitle, "txtTitle");
			this.txtTitle.Name = "txtTitle";
			this.help.SetShowHelp(this.txtTitle, ((bool)(resources.GetObject("txtTitle.ShowHelp"))));
			this.txtTitle.Value = "0123456789ABCDEF";
			// 
			// txtVar1
			// 
			this.txtVar1.AcceptsTab = true;
			resources.ApplyResources(this.txtVar1, "txtVar1");
			this.txtVar1.BackColor = System.Drawing.SystemColors.Window;
			this.txtVar1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtVar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtVar1.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtVar1.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtVar1.Name = "txtVar1";
			this.help.SetShowHelp(this.txtVar1, ((bool)(resources.GetObject("txtVar1.ShowHelp"))));
			this.txtVar1.Value = "012345";
			// 
			// txtVar2
			// 
			this.txtVar2.AcceptsTab = true;
			resources.ApplyResources(this.txtVar2, "txtVar2");
			this.txtVar2.BackColor = System.Drawing.SystemColors.Window;
			this.txtVar2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtVar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtVar2.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtVar2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtVar2.Name = "txtVar2";
			this.help.SetShowHelp(this.txtVar2, ((bool)(resources.GetObject("txtVar2.ShowHelp"))));
			this.txtVar2.Value = "012345";
			// 
			// txtState1OFF
			// 
			this.txtState1OFF.AcceptsTab = true;
			resources.ApplyResources(this.txtState1OFF, "txtState1OFF");
			this.txtState1OFF.BackColor = System.Drawing.SystemColors.Window;
			this.txtState1OFF.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtState1OFF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtState1OFF.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtState1OFF.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtState1OFF.Name = "txtState1OFF";
			this.help.SetShowHelp(this.txtState1OFF, ((bool)(resources.GetObject("txtState1OFF.ShowHelp"))));
			this.txtState1OFF.Value = "OFF";
			// 
			// txtState2OFF
			// 
			this.txtState2OFF.AcceptsTab = true;
			resources.ApplyResources(this.txtState2OFF, "txtState2OFF");
			this.txtState2OFF.BackColor = System.Drawing.SystemColors.Window;
			this.txtState2OFF.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtState2OFF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtState2OFF.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtState2OFF.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtState2OFF.Name = "txtState2OFF";
			this.help.SetShowHelp(this.txtState2OFF, ((bool)(resources.GetObject("txtState2OFF.ShowHelp"))));
			this.txtState2OFF.Value = "OFF";
			// 
			// txtVar3
			// 
			this.txtVar3.BorderColor = System.Drawing.Color.Empty;
			this.txtVar3.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			resources.ApplyResources(this.txtVar3, "txtVar3");
			this.txtVar3.Name = "txtVar3";
			this.txtVar3.Value = "";
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
			// 
			// label8
			// 
			resources.ApplyResources(this.label8, "label8");
			this.label8.Name = "label8";
			this.help.SetShowHelp(this.label8, ((bool)(resources.GetObject("label8.ShowHelp"))));
			// 
			// label9
			// 
			resources.ApplyResources(this.label9, "label9");
			this.label9.Name = "label9";
			this.help.SetShowHelp(this.label9, ((bool)(resources.GetObject("label9.ShowHelp"))));
			// 
			// label10
			// 
			resources.ApplyResources(this.label10, "label10");
			this.label10.Name = "label10";
			this.help.SetShowHelp(this.label10, ((bool)(resources.GetObject("label10.ShowHelp"))));
			// 
			// chkUMV1
			// 
			resources.ApplyResources(this.chkUMV1, "chkUMV1");
			this.chkUMV1.Name = "chkUMV1";
			this.chkUMV1.UseVisualStyleBackColor = true;
			// 
			// chkUMV2
			// 
			resources.ApplyResources(this.chkUMV2, "chkUMV2");
			this.chkUMV2.Name = "chkUMV2";
			this.help.SetShowHelp(this.chkUMV2, ((bool)(resources.GetObject("chkUMV2.ShowHelp"))));
			this.chkUMV2.UseVisualStyleBackColor = true;
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			// 
			// chkModifyV1
			// 
			resources.ApplyResources(this.chkModifyV1, "chkModifyV1");
			this.chkModifyV1.Name = "chkModifyV1";
			this.help.SetShowHelp(this.chkModifyV1, ((bool)(resources.GetObject("chkModifyV1.ShowHelp"))));
			this.chkModifyV1.UseVisualStyleBackColor = true;
			// 
			// chkModifyV2
			// 
			resources.ApplyResources(this.chkModifyV2, "chkModifyV2");
			this.chkModifyV2.Name = "chkModifyV2";
			this.help.SetShowHelp(this.chkModifyV2, ((bool)(resources.GetObject("chkModifyV2.ShowHelp"))));
			this.chkModifyV2.UseVisualStyleBackColor = true;
			// 
			// chkUseV1
			// 
			resources.ApplyResources(this.chkUseV1, "chkUseV1");
			this.chkUseV1.Name = "chkUseV1";
			this.help.SetShowHelp(this.chkUseV1, ((bool)(resources.GetObject("chkUseV1.ShowHelp"))));
			this.chkUseV1.UseVisualStyleBackColor = true;
			// 
			// chkUseV2
			// 
			resources.ApplyResources(this.chkUseV2, "chkUseV2");
			this.chkUseV2.Name = "chkUseV2";
			this.help.SetShowHelp(this.chkUseV2, ((bool)(resources.GetObject("chkUseV2.ShowHelp"))));
			this.chkUseV2.UseVisualStyleBackColor = true;
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.BackColor = System.Drawing.SystemColors.InactiveBorder;
			resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
			this.tableLayoutPanel1.Controls.Add(this.chkUseIconV3, 3, 3);
			this.tableLayoutPanel1.Controls.Add(this.chkUseIconS1, 3, 4);
			this.tableLayoutPanel1.Controls.Add(this.chkUseIconS2, 3, 5);
			this.tableLayoutPanel1.Controls.Add(this.chkModifyState1, 11, 4);
			this.tableLayoutPanel1.Controls.Add(this.updwYVar3, 10, 3);
			this.tableLayoutPanel1.Controls.Add(this.updwYState1, 10, 4);
			this.tableLayoutPanel1.Controls.Add(this.updwYVar2, 10, 2);
			this.tableLayoutPanel1.Controls.Add(this.updwXState1, 9, 4);
			this.tableLayoutPanel1.Controls.Add(this.updwXVar3, 9, 3);
			this.tableLayoutPanel1.Controls.Add(this.updwXVar2, 9, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkModPassword4, 12, 4);
			this.tableLayoutPanel1.Controls.Add(this.chkModPassword3, 12, 3);
			this.tableLayoutPanel1.Controls.Add(this.chkModPassword2, 12, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkModPassword1, 12, 1);
			this.tableLayoutPanel1.Controls.Add(this.chkModPassword5, 12, 5);
			this.tableLayoutPanel1.Controls.Add(this.label19, 12, 0);
			this.tableLayoutPanel1.Controls.Add(this.chkLargeChar2, 6, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkLargeChar1, 6, 1);
			this.tableLayoutPanel1.Controls.Add(this.label18, 6, 0);
			this.tableLayoutPanel1.Controls.Add(this.updwYVar1, 10, 1);
			this.tableLayoutPanel1.Controls.Add(this.label17, 10, 0);
			this.tableLayoutPanel1.Controls.Add(this.label16, 9, 0);
			this.tableLayoutPanel1.Controls.Add(this.cmbV2, 4, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkUseIconV2, 3, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkUseS2, 1, 5);
			this.tableLayoutPanel1.Controls.Add(this.chkUseS1, 1, 4);
			this.tableLayoutPanel1.Controls.Add(this.label14, 8, 0);
			this.tableLayoutPanel1.Controls.Add(this.label13, 7, 0);
			this.tableLayoutPanel1.Controls.Add(this.label12, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.cmbV1, 4, 1);
			this.tableLayoutPanel1.Controls.Add(this.label11, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.chkUMV2, 5, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkUMV1, 5, 1);
			this.tableLayoutPanel1.Controls.Add(this.label5, 0, 5);
			this.tableLayoutPanel1.Controls.Add(this.label10, 5, 0);
			this.tableLayoutPanel1.Controls.Add(this.label4, 0, 4);
			this.tableLayoutPanel1.Controls.Add(this.label9, 4, 0);
			this.tableLayoutPanel1.Controls.Add(this.label6, 0, 3);
			this.tableLayoutPanel1.Controls.Add(this.label3, 0, 2);
			this.tableLayoutPanel1.Controls.Add(this.label7, 2, 0);
			this.tableLayoutPanel1.Controls.Add(this.label2, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.chkUseV2, 1, 2);
			this.tableLayoutPanel1.Controls.Add(this.txtVar2, 2, 2);
			this.tableLayoutPanel1.Controls.Add(this.txtVar1, 2, 1);
			this.tableLayoutPanel1.Controls.Add(this.chkUseV1, 1, 1);
			this.tableLayoutPanel1.Controls.Add(this.txtMinV2, 7, 2);
			this.tableLayoutPanel1.Controls.Add(this.txtMaxV2, 8, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkUseV3, 1, 3);
			this.tableLayoutPanel1.Controls.Add(this.label8, 11, 0);
			this.tableLayoutPanel1.Controls.Add(this.chkModifyV1, 11, 1);
			this.tableLayoutPanel1.Controls.Add(this.chkModifyV2, 11, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkModifyV3, 11, 3);
			this.tableLayoutPanel1.Controls.Add(this.label15, 3, 0);
			this.tableLayoutPanel1.Controls.Add(this.chkUseIconV1, 3, 1);
			this.tableLayoutPanel1.Controls.Add(this.updwXVar1, 9, 1);
			this.tableLayoutPanel1.Controls.Add(this.txtState1OFF, 7, 4);
			this.tableLayoutPanel1.Controls.Add(this.txtState2OFF, 7, 5);
			this.tableLayoutPanel1.Controls.Add(this.txtState1ON, 8, 4);
			this.tableLayoutPanel1.Controls.Add(this.txtState2ON, 8, 5);
			this.tableLayoutPanel1.Controls.Add(this.txtVar3, 7, 3);
			this.tableLayoutPanel1.Controls.Add(this.cmbS2, 4, 5);
			this.tableLayoutPanel1.Controls.Add(this.chkModifyState2, 11, 5);
			this.tableLayoutPanel1.Controls.Add(this.updwYState2, 10, 5);
			this.tableLayoutPanel1.Controls.Add(this.updwXState2, 9, 5);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			// 
			// chkUseIconV3
			// 
			resources.ApplyResources(this.chkUseIconV3, "chkUseIconV3");
			this.chkUseIconV3.Name = "chkUseIconV3";
			this.help.SetShowHelp(this.chkUseIconV3, ((bool)(resources.GetObject("chkUseIconV3.ShowHelp"))));
			this.chkUseIconV3.UseVisualStyleBackColor = true;
			// 
			// chkUseIconS1
			// 
			resources.ApplyResources(this.chkUseIconS1, "chkUseIconS1");
			this.chkUseIconS1.Name = "chkUseIconS1";
			this.help.SetShowHelp(this.chkUseIconS1, ((bool)(resources.GetObject("chkUseIconS1.ShowHelp"))));
			this.chkUseIconS1.UseVisualStyleBackColor = true;
			// 
			// chkUseIconS2
			// 
			resources.ApplyResources(this.chkUseIconS2, "chkUseIconS2");
			this.chkUseIconS2.Name = "chkUseIconS2";
			this.help.SetShowHelp(this.chkUseIconS2, ((bool)(resources.GetObject("chkUseIconS2.ShowHelp"))));
			this.chkUseIconS2.UseVisualStyleBackColor = true;
			// 
			// chkModifyState1
			// 
			resources.ApplyResources(this.chkModifyState1, "chkModifyState1");
			this.chkModifyState1.Name = "chkModifyState1";
			this.help.SetShowHelp(this.chkModifyState1, ((bool)(resources.GetObject("chkModifyState1.ShowHelp"))));
			this.chkModifyState1.UseVisualStyleBackColor = true;
			// 
			// updwYVar3
			// 
			resources.ApplyResources(this.updwYVar3, "updwYVar3");
			this.updwYVar3.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
			this.updwYVar3.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwYVar3.Name = "updwYVar3";
			this.help.SetShowHelp(this.updwYVar3, ((bool)(resources.GetObject("updwYVar3.ShowHelp"))));
			this.updwYVar3.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwYState1
			// 
			resources.ApplyResources(this.updwYState1, "updwYState1");
			this.updwYState1.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
			this.updwYState1.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwYState1.Name = "updwYState1";
			this.help.SetShowHelp(this.updwYState1, ((bool)(resources.GetObject("updwYState1.ShowHelp"))));
			this.updwYState1.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwYVar2
			// 
			resources.ApplyResources(this.updwYVar2, "updwYVar2");
			this.updwYVar2.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
			this.updwYVar2.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwYVar2.Name = "updwYVar2";
			this.help.SetShowHelp(this.updwYVar2, ((bool)(resources.GetObject("updwYVar2.ShowHelp"))));
			this.updwYVar2.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwXState1
			// 
			resources.ApplyResources(this.updwXState1, "updwXState1");
			this.updwXState1.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
			this.updwXState1.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwXState1.Name = "updwXState1";
			this.help.SetShowHelp(this.updwXState1, ((bool)(resources.GetObject("updwXState1.ShowHelp"))));
			this.updwXState1.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwXVar3
			// 
			resources.ApplyResources(this.updwXVar3, "updwXVar3");
			this.updwXVar3.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
			this.updwXVar3.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwXVar3.Name = "updwXVar3";
			this.help.SetShowHelp(this.updwXVar3, ((bool)(resources.GetObject("updwXVar3.ShowHelp"))));
			this.updwXVar3.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwXVar2
			// 
			resources.ApplyResources(this.updwXVar2, "updwXVar2");
			this.updwXVar2.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
			this.updwXVar2.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwXVar2.Name = "updwXVar2";
			this.help.SetShowHelp(this.updwXVar2, ((bool)(resources.GetObject("updwXVar2.ShowHelp"))));
			this.updwXVar2.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// chkModPassword4
			// 
			resources.ApplyResources(this.chkModPassword4, "chkModPassword4");
			this.chkModPassword4.Name = "chkModPassword4";
			this.help.SetShowHelp(this.chkModPassword4, ((bool)(resources.GetObject("chkModPassword4.ShowHelp"))));
			this.chkModPassword4.UseVisualStyleBackColor = true;
			// 
			// chkModPassword3
			// 
			resources.ApplyResources(this.chkModPassword3, "chkModPassword3");
			this.chkModPassword3.Name = "chkModPassword3";
			this.help.SetShowHelp(this.chkModPassword3, ((bool)(resources.GetObject("chkModPassword3.ShowHelp"))));
			this.chkModPassword3.UseVisualStyleBackColor = true;
			// 
			// chkModPassword2
			// 
			resources.ApplyResources(this.chkModPassword2, "chkModPassword2");
			this.chkModPassword2.Name = "chkModPassword2";
			this.help.SetShowHelp(this.chkModPassword2, ((bool)(resources.GetObject("chkModPassword2.ShowHelp"))));
			this.chkModPassword2.UseVisualStyleBackColor = true;
			// 
			// chkModPassword1
			// 
			resources.ApplyResources(this.chkModPassword1, "chkModPassword1");
			this.chkModPassword1.Name = "chkModPassword1";
			this.help.SetShowHelp(this.chkModPassword1, ((bool)(resources.GetObject("chkModPassword1.ShowHelp"))));
			this.chkModPassword1.UseVisualStyleBackColor = true;
			// 
			// chkModPassword5
			// 
			resources.ApplyResources(this.chkModPassword5, "chkModPassword5");
			this.chkModPassword5.Name = "chkModPassword5";
			this.help.SetShowHelp(this.chkModPassword5, ((bool)(resources.GetObject("chkModPassword5.ShowHelp"))));
			this.chkModPassword5.UseVisualStyleBackColor = true;
			// 
			// label19
			// 
			resources.ApplyResources(this.label19, "label19");
			this.label19.Name = "label19";
			this.help.SetShowHelp(this.label19, ((bool)(resources.GetObject("label19.ShowHelp"))));
			// 
			// chkLargeChar2
			// 
			resources.ApplyResources(this.chkLargeChar2, "chkLargeChar2");
			this.chkLargeChar2.Name = "chkLargeChar2";
			this.help.SetShowHelp(this.chkLargeChar2, ((bool)(resources.GetObject("chkLargeChar2.ShowHelp"))));
			this.chkLargeChar2.UseVisualStyleBackColor = true;
			// 
			// chkLargeChar1
			// 
			resources.ApplyResources(this.chkLargeChar1, "chkLargeChar1");
			this.chkLargeChar1.Name = "chkLargeChar1";
			this.help.SetShowHelp(this.chkLargeChar1, ((bool)(resources.GetObject("chkLargeChar1.ShowHelp"))));
			this.chkLargeChar1.UseVisualStyleBackColor = true;
			// 
			// label18
			// 
			resources.ApplyResources(this.label18, "label18");
			this.label18.Name = "label18";
			this.help.SetShowHelp(this.label18, ((bool)(resources.GetObject("label18.ShowHelp"))));
			// 
			// updwYVar1
			// 
			resources.ApplyResources(this.updwYVar1, "updwYVar1");
			this.updwYVar1.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
			this.updwYVar1.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwYVar1.Name = "updwYVar1";
			this.help.SetShowHelp(this.updwYVar1, ((bool)(resources.GetObject("updwYVar1.ShowHelp"))));
			this.updwYVar1.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// label17
			// 
			resources.ApplyResources(this.label17, "label17");
			this.label17.Name = "label17";
			this.help.SetShowHelp(this.label17, ((bool)(resources.GetObject("label17.ShowHelp"))));
			// 
			// label16
			// 
			resources.ApplyResources(this.label16, "label16");
			this.label16.Name = "label16";
			this.help.SetShowHelp(this.label16, ((bool)(resources.GetObject("label16.ShowHelp"))));
			// 
			// cmbV2
			// 
			resources.ApplyResources(this.cmbV2, "cmbV2");
			this.cmbV2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbV2.FormattingEnabled = true;
			this.cmbV2.Name = "cmbV2";
			this.help.SetShowHelp(this.cmbV2, ((bool)(resources.GetObject("cmbV2.ShowHelp"))));
			// 
			// chkUseIconV2
			// 
			resources.ApplyResources(this.chkUseIconV2, "chkUseIconV2");
			this.chkUseIconV2.Name = "chkUseIconV2";
			this.help.SetShowHelp(this.chkUseIconV2, ((bool)(resources.GetObject("chkUseIconV2.ShowHelp"))));
			this.chkUseIconV2.UseVisualStyleBackColor = true;
			// 
			// chkUseS2
			// 
			resources.ApplyResources(this.chkUseS2, "chkUseS2");
			this.chkUseS2.Name = "chkUseS2";
			this.help.SetShowHelp(this.chkUseS2, ((bool)(resources.GetObject("chkUseS2.ShowHelp"))));
			this.chkUseS2.UseVisualStyleBackColor = true;
			// 
			// chkUseS1
			// 
			resources.ApplyResources(this.chkUseS1, "chkUseS1");
			this.chkUseS1.Name = "chkUseS1";
			this.help.SetShowHelp(this.chkUseS1, ((bool)(resources.GetObject("chkUseS1.ShowHelp"))));
			this.chkUseS1.UseVisualStyleBackColor = true;
			// 
			// label14
			// 
			resources.ApplyResources(this.label14, "label14");
			this.label14.Name = "label14";
			this.help.SetShowHelp(this.label14, ((bool)(resources.GetObject("label14.ShowHelp"))));
			// 
			// label13
			// 
			resources.ApplyResources(this.label13, "label13");
			this.label13.Name = "label13";
			this.help.SetShowHelp(this.label13, ((bool)(resources.GetObject("label13.ShowHelp"))));
			// 
			// label12
			// 
			resources.ApplyResources(this.label12, "label12");
			this.label12.Name = "label12";
			this.help.SetShowHelp(this.label12, ((bool)(resources.GetObject("label12.ShowHelp"))));
			// 
			// cmbV1
			// 
			resources.ApplyResources(this.cmbV1, "cmbV1");
			this.cmbV1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbV1.FormattingEnabled = true;
			this.cmbV1.Name = "cmbV1";
			// 
			// label11
			// 
			resources.ApplyResources(this.label11, "label11");
			this.label11.Name = "label11";
			this.help.SetShowHelp(this.label11, ((bool)(resources.GetObject("label11.ShowHelp"))));
			// 
			// txtMinV2
			// 
			this.txtMinV2.AcceptsTab = true;
			resources.ApplyResources(this.txtMinV2, "txtMinV2");
			this.txtMinV2.BackColor = System.Drawing.SystemColors.Window;
			this.txtMinV2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtMinV2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtMinV2.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtMinV2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtMinV2.Name = "txtMinV2";
			this.help.SetShowHelp(this.txtMinV2, ((bool)(resources.GetObject("txtMinV2.ShowHelp"))));
			this.txtMinV2.Value = "-100";
			// 
			// txtMaxV2
			// 
			this.txtMaxV2.AcceptsTab = true;
			resources.ApplyResources(this.txtMaxV2, "txtMaxV2");
			this.txtMaxV2.BackColor = System.Drawing.SystemColors.Window;
			this.txtMaxV2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtMaxV2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtMaxV2.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtMaxV2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtMaxV2.Name = "txtMaxV2";
			this.help.SetShowHelp(this.txtMaxV2, ((bool)(resources.GetObject("txtMaxV2.ShowHelp"))));
			this.txtMaxV2.Value = "1000";
			// 
			// chkUseV3
			// 
			resources.ApplyResources(this.chkUseV3, "chkUseV3");
			this.chkUseV3.Name = "chkUseV3";
			this.help.SetShowHelp(this.chkUseV3, ((bool)(resources.GetObject("chkUseV3.ShowHelp"))));
			this.chkUseV3.UseVisualStyleBackColor = true;
			// 
			// chkModifyV3
			// 
			resources.ApplyResources(this.chkModifyV3, "chkModifyV3");
			this.chkModifyV3.Name = "chkModifyV3";
			this.help.SetShowHelp(this.chkModifyV3, ((bool)(resources.GetObject("chkModifyV3.ShowHelp"))));
			this.chkModifyV3.UseVisualStyleBackColor = true;
			// 
			// label15
			// 
			resources.ApplyResources(this.label15, "label15");
			this.label15.Name = "label15";
			this.help.SetShowHelp(this.label15, ((bool)(resources.GetObject("label15.ShowHelp"))));
			// 
			// chkUseIconV1
			// 
			resources.ApplyResources(this.chkUseIconV1, "chkUseIconV1");
			this.chkUseIconV1.Name = "chkUseIconV1";
			this.help.SetShowHelp(this.chkUseIconV1, ((bool)(resources.GetObject("chkUseIconV1.ShowHelp"))));
			this.chkUseIconV1.UseVisualStyleBackColor = true;
			// 
			// updwXVar1
			// 
			resources.ApplyResources(this.updwXVar1, "updwXVar1");
			this.updwXVar1.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
			this.updwXVar1.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwXVar1.Name = "updwXVar1";
			this.updwXVar1.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// txtState1ON
			// 
			this.txtState1ON.AcceptsTab = true;
			resources.ApplyResources(this.txtState1ON, "txtState1ON");
			this.txtState1ON.BackColor = System.Drawing.SystemColors.Window;
			this.txtState1ON.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtState1ON.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtState1ON.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtState1ON.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtState1ON.Name = "txtState1ON";
			this.help.SetShowHelp(this.txtState1ON, ((bool)(resources.GetObject("txtState1ON.ShowHelp"))));
			this.txtState1ON.Value = "ON";
			// 
			// txtState2ON
			// 
			this.txtState2ON.AcceptsTab = true;
			resources.ApplyResources(this.txtState2ON, "txtState2ON");
			this.txtState2ON.BackColor = System.Drawing.SystemColors.Window;
			this.txtState2ON.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtState2ON.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtState2ON.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtState2ON.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtState2ON.Name = "txtState2ON";
			this.help.SetShowHelp(this.txtState2ON, ((bool)(resources.GetObject("txtState2ON.ShowHelp"))));
			this.txtState2ON.Value = "ON";
			// 
			// cmbS2
			// 
			resources.ApplyResources(this.cmbS2, "cmbS2");
			this.cmbS2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbS2.FormattingEnabled = true;
			this.cmbS2.Name = "cmbS2";
			this.help.SetShowHelp(this.cmbS2, ((bool)(resources.GetObject("cmbS2.ShowHelp"))));
			// 
			// chkModifyState2
			// 
			resources.ApplyResources(this.chkModifyState2, "chkModifyState2");
			this.chkModifyState2.Name = "chkModifyState2";
			this.help.SetShowHelp(this.chkModifyState2, ((bool)(resources.GetObject("chkModifyState2.ShowHelp"))));
			this.chkModifyState2.UseVisualStyleBackColor = true;
			// 
			// updwYState2
			// 
			resources.ApplyResources(this.updwYState2, "updwYState2");
			this.updwYState2.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
			this.updwYState2.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwYState2.Name = "updwYState2";
			this.help.SetShowHelp(this.updwYState2, ((bool)(resources.GetObject("updwYState2.ShowHelp"))));
			this.updwYState2.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwXState2
			// 
			resources.ApplyResources(this.updwXState2, "updwXState2");
			this.updwXState2.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
			this.updwXState2.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwXState2.Name = "updwXState2";
			this.help.SetShowHelp(this.updwXState2, ((bool)(resources.GetObject("updwXState2.ShowHelp"))));
			this.updwXState2.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// chkReverse
			// 
			resources.ApplyResources(this.chkReverse, "chkReverse");
			this.chkReverse.Name = "chkReverse";
			this.help.SetShowHelp(this.chkReverse, ((bool)(resources.GetObject("chkReverse.ShowHelp"))));
			this.chkReverse.UseVisualStyleBackColor = true;
			// 
			// updwYTitle
			// 
			resources.ApplyResources(this.updwYTitle, "updwYTitle");
			this.updwYTitle.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
			this.updwYTitle.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwYTitle.Name = "updwYTitle";
			this.help.SetShowHelp(this.updwYTitle, ((bool)(resources.GetObject("updwYTitle.ShowHelp"))));
			this.updwYTitle.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// updwXTitle
			// 
			resources.ApplyResources(this.updwXTitle, "updwXTitle");
			this.updwXTitle.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
			this.updwXTitle.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.updwXTitle.Name = "updwXTitle";
			this.help.SetShowHelp(this.updwXTitle, ((bool)(resources.GetObject("updwXTitle.ShowHelp"))));
			this.updwXTitle.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// label20
			// 
			resources.ApplyResources(this.label20, "label20");
			this.label20.Name = "label20";
			this.help.SetShowHelp(this.label20, ((bool)(resources.GetObject("label20.ShowHelp"))));
			// 
			// label21
			// 
			resources.ApplyResources(this.label21, "label21");
			this.label21.Name = "label21";
			this.help.SetShowHelp(this.label21, ((bool)(resources.GetObject("label21.ShowHelp"))));
			// 
			// imgT
			// 
			this.imgT.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.imgT.Image = global::PLCSketch.Properties.Resources.IconPanelT1;
			resources.ApplyResources(this.imgT, "imgT");
			this.imgT.Name = "imgT";
			this.imgT.TabStop = false;
			// 
			// imgUR
			// 
			this.imgUR.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.imgUR.Image = global::PLCSketch.Properties.Resources.IconPanelUR;
			resources.ApplyResources(this.imgUR, "imgUR");
			this.imgUR.Name = "imgUR";
			this.help.SetShowHelp(this.imgUR, ((bool)(resources.GetObject("imgUR.ShowHelp"))));
			this.imgUR.TabStop = false;
			// 
			// imgSun
			// 
			this.imgSun.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.imgSun.Image = global::PLCSketch.Properties.Resources.sun;
			resources.ApplyResources(this.imgSun, "imgSun");
			this.imgSun.Name = "imgSun";
			this.help.SetShowHelp(this.imgSun, ((bool)(resources.GetObject("imgSun.ShowHelp"))));
			this.imgSun.TabStop = false;
			// 
			// imgMoon
			// 
			this.imgMoon.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.imgMoon.Image = global::PLCSketch.Properties.Resources.moon_;
			resources.ApplyResources(this.imgMoon, "imgMoon");
			this.imgMoon.Name = "imgMoon";
			this.help.SetShowHelp(this.imgMoon, ((bool)(resources.GetObject("imgMoon.ShowHelp"))));
			this.imgMoon.TabStop = false;
			// 
			// imgIce
			// 
			this.imgIce.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.imgIce.Image = global::PLCSketch.Properties.Resources.ice_;
			resources.ApplyResources(this.imgIce, "imgIce");
			this.imgIce.Name = "imgIce";
			this.help.SetShowHelp(this.imgIce, ((bool)(resources.GetObject("imgIce.ShowHelp"))));
			this.imgIce.TabStop = false;
			// 
			// imgON
			// 
			this.imgON.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.imgON.Image = global::PLCSketch.Properties.Resources.on_;
			resources.ApplyResources(this.imgON, "imgON");
			this.imgON.Name = "imgON";
			this.help.SetShowHelp(this.imgON, ((bool)(resources.GetObject("imgON.ShowHelp"))));
			this.imgON.TabStop = false;
			// 
			// UISAScreen1
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.imgON);
			this.Controls.Add(this.imgIce);
			this.Controls.Add(this.imgMoon);
			this.Controls.Add(this.imgSun);
			this.Controls.Add(this.imgUR);
			this.Controls.Add(this.imgT);
			this.Controls.Add(this.label21);
			this.Controls.Add(this.label20);
			this.Controls.Add(this.updwYTitle);
			this.Controls.Add(this.updwXTitle);
			this.Controls.Add(this.chkReverse);
			this.Controls.Add(this.tableLayoutPanel1);
			this.Controls.Add(this.lblOperation);
			this.Controls.Add(this.picDisplay);
			this.Controls.Add(this.txtTitle);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UISAScreen1";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.txtTitle, 0);
			this.Controls.SetChildIndex(this.picDisplay, 0);
			this.Controls.SetChildIndex(this.lblOperation, 0);
			this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.chkReverse, 0);
			this.Controls.SetChildIndex(this.updwXTitle, 0);
			this.Controls.SetChildIndex(this.updwYTitle, 0);
			this.Controls.SetChildIndex(this.label20, 0);
			this.Controls.SetChildIndex(this.label21, 0);
			this.Controls.SetChildIndex(this.imgT, 0);
			this.Controls.SetChildIndex(this.imgUR, 0);
			this.Controls.SetChildIndex(this.imgSun, 0);
			this.Controls.SetChildIndex(this.imgMoon, 0);
			this.Controls.SetChildIndex(this.imgIce, 0);
			this.Controls.SetChildIndex(this.imgON, 0);
			((System.ComponentModel.ISupportInitialize)(this.picDisplay)).EndInit();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.updwYVar3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYState1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYVar2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXState1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXVar3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXVar2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYVar1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXVar1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYState2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXState2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwYTitle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.updwXTitle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imgT)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imgUR)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imgSun)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imgMoon)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imgIce)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.imgON)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		/// <summary>
		/// Commits the dialog to the block. Both V2 limits are parsed before anything is written,
		/// so a bad value leaves the block entirely unchanged; after that every setting is copied,
		/// texts in upper case, and the pins of unused items are hidden.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
        {
            short v2Min, v2Max;
            // Text that is not a 16-bit integer, including an empty value, makes TryParse return
            // false and stops the commit.
            if (!short.TryParse(Convert.ToString(txtMinV2.Value), out v2Min) ||
                !short.TryParse(Convert.ToString(txtMaxV2.Value), out v2Max))
            {
                // The base handler has already set OK; None keeps the dialog open for a correction.
                MessageBox.Show(App.Resources.GetString("MESSAGE_CONFIGURATION_BADVALUES"), App.Resources.GetString("MESSAGE_CAPTION_CODEBLOCK"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                this.DialogResult = DialogResult.None;
                return;
            }

            m_block.UseV1 = chkUseV1.Checked;
            m_block.UseV2 = chkUseV2.Checked;
            m_block.UseV3 = chkUseV3.Checked;
            m_block.UseS1 = chkUseS1.Checked;
            m_block.UseS2 = chkUseS2.Checked;
            m_block.ModifyV1 = chkModifyV1.Checked;
            m_block.ModifyV2 = chkModifyV2.Checked;
            m_block.ModifyV3 = chkModifyV3.Checked;
            m_block.ModifyS1 = chkModifyState1.Checked;
            m_block.ModifyS2 = chkModifyState2.Checked;
            m_block.ShowUMV1 = chkUMV1.Checked;
            m_block.ShowUMV2 = chkUMV2.Checked;

            // Stored in upper case, as the preview also draws every text in upper case.
            m_block.Title = txtTitle.Text.ToUpper();


            m_block.DescriptionV1 = txtVar1.Text.ToUpper();
            m_block.DescriptionV2 = txtVar2.Text.ToUpper();
            m_block.DescriptionV3 = txtVar3.Text.ToUpper();
            m_block.DescriptionState1OFF = txtState1OFF.Text.ToUpper();
            m_block.DescriptionState2OFF = txtState2OFF.Text.ToUpper();

            m_block.DescriptionState1ON = txtState1ON.Text.ToUpper();
            m_block.DescriptionState2ON = txtState2ON.Text.ToUpper();

            // Each combo has a selection here because the constructor selected the stored values
            // and the lists are drop-down only.
            m_block.Var1Type = (cmbV1.SelectedItem as TItem).code;
            m_block.Var2Type = (cmbV2.SelectedItem as TItem).code;
            m_block.IconTypeS2 = (cmbS2.SelectedItem as IconS2Item).value;

            m_block.Var1Large = chkLargeChar1.Checked;
            m_block.Var2Large = chkLargeChar2.Checked;

            m_block.ModifyPasswordV1 = chkModPassword1.Checked;
            m_block.ModifyPasswordV2 = chkModPassword2.Checked;
            m_block.ModifyPasswordV3 = chkModPassword3.Checked;
            m_block.ModifyPasswordState1 = chkModPassword4.Checked;
            m_block.ModifyPasswordState2 = chkModPassword5.Checked;

            m_block.DisplayReverse = chkReverse.Checked;

            // Each unused item's pin is hidden and each used one shown; a pin that was connected
            // and in use when the dialog opened keeps its Use box checked, since that box is
            // disabled, and so stays visible.
            m_block.GetPin("V1").Hide = !m_block.UseV1;

            m_block.GetPin("V2").Hide = !m_block.UseV2;

            m_block.GetPin("V3").Hide = !m_block.UseV3;

            m_block.GetPin("S1").Hide = !m_block.UseS1;

            m_block.GetPin("S2").Hide = !m_block.UseS2;

            // Positions come from the spinners, not the cached fields, so they are saved even for
            // items whose fields updwVar_ValueChanged stopped refreshing while the item was
            // unused.
            m_block.Var1X = (int)updwXVar1.Value;
            m_block.Var1Y = (int)updwYVar1.Value;
            m_block.Var2X = (int)updwXVar2.Value;
            m_block.Var2Y = (int)updwYVar2.Value;
            m_block.Var3X = (int)updwXVar3.Value;
            m_block.Var3Y = (int)updwYVar3.Value;
            m_block.VarState1X = (int)updwXState1.Value;
            m_block.VarState1Y = (int)updwYState1.Value;
            m_block.VarState2X = (int)updwXState2.Value;
            m_block.VarState2Y = (int)updwYState2.Value;
            m_block.DescriptionX = (int)updwXTitle.Value;
            m_block.DescriptionY = (int)updwYTitle.Value;

            m_block.ShowIconV1 = chkUseIconV1.Checked;
            m_block.ShowIconV2 = chkUseIconV2.Checked;
            m_block.ShowIconV3 = chkUseIconV3.Checked;
            m_block.ShowIconS1 = chkUseIconS1.Checked;
            m_block.ShowIconS2 = chkUseIconS2.Checked;


            // Text that is not a number or lies outside -32768 to 32767, for example "40000",
            // is rejected at the start, before any field is written.
            m_block.V2Min = v2Min;
            m_block.V2Max = v2Max;

        }

        /// <summary>
        /// Draws the preview in the order title, V1, V2, V3, S1, S2, so later items cover earlier
        /// ones where they overlap. Positions come from the cached fields and texts and options
        /// straight from the controls; positions are shifted to 0-based before the text helpers get
        /// them.
        /// </summary>
        private void picDisplay_Paint(object sender, PaintEventArgs e)
        {
            Graphics gc = e.Graphics;

            Brush penWhiteBrush, penBlackBrush;

            // The reverse box turns the background black; the text helpers pick white text under
            // the same test so the text stays readable.
            if (chkReverse.Checked)
            {
                picDisplay.BackColor = System.Drawing.Color.Black;

                penWhiteBrush = new System.Drawing.SolidBrush(System.Drawing.Color.White);

            }
            else
            {
                picDisplay.BackColor = System.Drawing.Color.FromArgb(255, 255, 255);

                penBlackBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Black);
            }

            Font fontVarnames = new System.Drawing.Font("System", 16, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);
            Font fontVarValues = new Font("System", 16, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);



            // The title is drawn even when empty; DrawLittleString then draws no characters.
            DrawLittleString(gc, m_TitleX - 1, m_TitleY - 1, txtTitle.Text.ToUpper());

            if (chkUseV1.Checked)
            {
                string var1Text = txtVar1.Text.ToUpper();
                SizeF size = gc.MeasureString(var1Text, fontVarValues);
                if (!chkUseIconV1.Checked)
                {
                    // Label first, then the sample value right after it: each small character is 8
                    // column units wide, so a 5-character label at column 1 puts the value at
                    // offset 0 + 5 * 8 = 40 units, which is 80 pixels.
                    DrawLittleString(gc, m_var1X - 1, m_var1Y - 1, txtVar1.Text.ToUpper());
                    if (!chkLargeChar1.Checked)
                    {
                        DrawLittleString(gc, m_var1X - 1 + txtVar1.Text.Length * 8, m_var1Y - 1, m_test1);
                    }
                    else
                    {
                        // The large value starts at the same column but uses the 48-pixel font,
                        // lifted by 24 more pixels and advancing 32 pixels per character.
                        DrawLargeString(gc, m_var1X - 1 + txtVar1.Text.Length * 8, m_var1Y - 1, m_test1);
                    }
                }
                else
                {
                    // Code 0 picks imgT and code 1 picks imgUR; any other code keeps imgT, and
                    // Recalc clears the icon box for codes 2 and 3.
                    System.Drawing.Image myImage = imgT.Image;
                    if ((cmbV1.SelectedItem as TItem).code == 0)
                    {
                         myImage = imgT.Image;
                    }
                    else if ((cmbV1.SelectedItem as TItem).code == 1)
                    {
                         myImage = imgUR.Image;
                    }
	                System.Drawing.SizeF bitmapSize = (System.Drawing.SizeF)myImage.Size;
                    // Icons are placed in pixels: x = (X - 1) * 2 + 1 matches the left edge of
                    // text, and y = Y * 16 - height + 1 sets the icon's bottom on the row's lower
                    // line. Example: X = 1, Y = 2 and a 14-pixel-tall image give (1, 32 - 14 + 1)
                    // = (1, 19).
                    gc.DrawImage(myImage, new System.Drawing.Point((m_var1X - 1)* 2 + 1, m_var1Y * 2 * 8 - myImage.Height + 1));


                    if (!chkLargeChar1.Checked)
                    {
                        // Width / 2 turns the icon's pixel width into column units, since the
                        // helper doubles x; a 16-pixel icon shifts the value by 8 units, 16
                        // pixels, to just past the icon.
                        DrawLittleString(gc, m_var1X - 1 + myImage.Width /2, m_var1Y - 1, m_test1);
                    }
                    else
                    {
                        DrawLargeString(gc, m_var1X - 1 + myImage.Width / 2, m_var1Y - 1, m_test1);
                    }

                }
			}


            if (chkUseV2.Checked)
            {
                string var2Text = txtVar2.Text.ToUpper();
                SizeF size = gc.MeasureString(var2Text, fontVarValues);
                if (!chkUseIconV2.Checked)
                {
                    DrawLittleString(gc, m_var2X - 1, m_var2Y - 1, txtVar2.Text.ToUpper());
                                        
                    if (!chkLargeChar2.Checked)
                    {
                        DrawLittleString(gc, m_var2X - 1 + txtVar2.Text.Length * 8, m_var2Y - 1, m_test2);
                    }
                    else
                    {
                        DrawLargeString(gc, m_var2X - 1 + txtVar2.Text.Length * 8, m_var2Y - 1, m_test2);
                    }
                }
                else
                {
                    // Same icon choice and layout as V1, driven by cmbV2 and the V2 position
                    // fields.
                    System.Drawing.Image myImage = imgT.Image;
                    if ((cmbV2.SelectedItem as TItem).code == 0)
                    {
                        myImage = imgT.Image;
                    }
                    else if ((cmbV2.SelectedItem as TItem).code == 1)
                    {
                        myImage = imgUR.Image;
                    }
                    System.Drawing.SizeF bitmapSize = (System.Drawing.SizeF)myImage.Size;
                    gc.DrawImage(myImage, new System.Drawing.Point((m_var2X - 1) * 2 + 1, m_var2Y * 2 * 8 - myImage.Height + 1));
                    if (!chkLargeChar2.Checked) 
                    {
                        DrawLittleString(gc, m_var2X - 1 + myImage.Width / 2, m_var2Y - 1, m_test2);
                    }
                    else
                    {
                        DrawLargeString(gc, m_var2X - 1 + myImage.Width / 2, m_var2Y - 1, m_test2);
                    }
                }
            }

            if (chkUseV3.Checked)
            {
                // The text is split on ';' and ','; only the first piece is drawn, so "AUTO;MAN"
                // shows AUTO.
                string[] sValues = txtVar3.Text.ToUpper().Split(new char[] { ';', ',' });
                if (sValues.Length > 0)
                {
                    DrawLittleString(gc, m_var3X - 1, m_var3Y - 1, sValues[0]);
                }
			}


			if (chkUseS1.Checked)
            {
                // Without an icon only the OFF text is drawn; the ON text is edited and saved but
                // not previewed.
                if (!chkUseIconS1.Checked)
                {
                    DrawLittleString(gc, m_State1X - 1, m_State1Y - 1, txtState1OFF.Text.ToUpper());
                }
                else
                {
                    System.Drawing.Image myImage = imgON.Image;
                    gc.DrawImage(myImage, new System.Drawing.Point((m_State1X - 1) * 2 + 1, m_State1Y * 2 * 8 - myImage.Height + 1));
                }
            }

            if (chkUseS2.Checked)
            {
                if (!chkUseIconS2.Checked)
                {
                    DrawLittleString(gc, m_State2X - 1, m_State2Y - 1, txtState2OFF.Text.ToUpper());
                }
                else
                {
                    System.Drawing.Image myImage = imgSun.Image;
                    // True picks the ice image and false the moon image, matching the cmbS2
                    // entries.
                    if ((cmbS2.SelectedItem as IconS2Item).value)
                    {
                        myImage = imgIce.Image;
                    }
                    else
                    {
                        myImage = imgMoon.Image;
                    }              
                    gc.DrawImage(myImage, new System.Drawing.Point((m_State2X - 1) * 2 + 1, m_State2Y * 2 * 8 - myImage.Height + 1));
                }
            }


            gc = null;

        }

        /// <summary>
        /// Draws s one character at a time with the 20-pixel font, so every character takes a fixed
        /// 16-pixel cell whatever its own width. x is a 0-based column in 2-pixel units and y a
        /// 0-based row of 16 pixels; for x = 0, y = 1, lPY = 16 - 5 = 11 and the first character
        /// lands at (1, 12).
        /// </summary>
        private void DrawLittleString(Graphics gc, int x, int y, string s)
        {

            System.Drawing.Brush penBlackBrush;
            // White text on the reversed black background, black otherwise, matching
            // picDisplay_Paint.
            if (chkReverse.Checked)
            {
                penBlackBrush = new System.Drawing.SolidBrush(System.Drawing.Color.White);
            }
            else
            {
                penBlackBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Black);
            }



            Font fontVarValues = new Font("System", 20, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);
            SizeF size;
            int lPX;
            int lPY;
            lPX = x * 2;
            lPY = y * 8 * 2 - 5;
            string ts = s.ToUpper();

            for (int i = 0; i < ts.Length; i++)
            {
                gc.DrawString(ts[i].ToString(), fontVarValues, penBlackBrush, lPX + 1, lPY + 1);
                lPX += 16;
            }
        }

        /// <summary>
        /// Same cell layout as DrawLittleString with a 48-pixel font, 32-pixel character cells and
        /// 24 more pixels of lift; for x = 0, y = 2, lPY = 32 - 24 - 5 = 3 and the first character
        /// is drawn at (1, 4).
        /// </summary>
        private void DrawLargeString(Graphics gc, int x, int y, string s)
        {

            System.Drawing.Brush penBlackBrush;
            if (chkReverse.Checked)
            {
                penBlackBrush = new System.Drawing.SolidBrush(System.Drawing.Color.White);
            }
            else
            {
                penBlackBrush = new System.Drawing.SolidBrush(System.Drawing.Color.Black);
            }

            Font fontVarValues = new Font("System", 48, System.Drawing.FontStyle.Regular, GraphicsUnit.Pixel);
            SizeF size; 
            int lPX;
            int lPY;

            lPX = x * 2;
            lPY = y * 8 * 2 - 24 -5;

            string ts = s.ToUpper();

            for (int i = 0; i < ts.Length; i++)
            {
                gc.DrawString(ts[i].ToString(), fontVarValues, penBlackBrush, lPX + 1, lPY + 1);
                lPX += 32;
            }
        }


        /// <summary>
        /// Combo entry for a variable type: code is what Recalc, the preview and the block use, and
        /// ToString gives the text the combo shows.
        /// </summary>
        private class TItem
        {
            public TItem()
            {
                this.Description = "";
            }

            public int code { get; set; }
            public string Description { get; set; }

            public override string ToString()
            {
                return this.Description;
            }
        }
        /// <summary>
        /// Combo entry for the S2 icon pair; value is saved as the block's IconTypeS2 and picks the
        /// preview image.
        /// </summary>
        private class IconS2Item
        {
            public IconS2Item()
            {
                this.Description = "";
            }

            public bool value { get; set; }
            public string Description { get; set; }

            public override string ToString()
            {
                return this.Description;
            }
        }

        /// <summary>
        /// Refreshes the cached positions from the spinners for used items only, then the title
        /// unconditionally, and repaints. An unused item's fields keep their last value, which
        /// affects only the preview, since btnOK_Click reads the spinners.
        /// </summary>
        private void updwVar_ValueChanged(object sender, EventArgs e)
        {
            if (chkUseV1.Checked)
            {
            m_var1X = (int)updwXVar1.Value;
            m_var1Y = (int)updwYVar1.Value;
            }
                        
            if (chkUseV2.Checked)
            {
            m_var2X = (int)updwXVar2.Value;
            m_var2Y = (int)updwYVar2.Value;
            }
                        
            if (chkUseV3.Checked)
            {
                m_var3X = (int)updwXVar3.Value;
                m_var3Y = (int)updwYVar3.Value;
            }
                        
            if (chkUseS1.Checked)
            {
                m_State1X = (int)updwXState1.Value;
                m_State1Y = (int)updwYState1.Value;
            }
            if (chkUseS2.Checked)
            {
                m_State2X = (int)updwXState2.Value;
                m_State2Y = (int)updwYState2.Value;
            }

            m_TitleX = (int)updwXTitle.Value;
            m_TitleY = (int)updwYTitle.Value;

            this.picDisplay.Invalidate();  
        }
	}
}
