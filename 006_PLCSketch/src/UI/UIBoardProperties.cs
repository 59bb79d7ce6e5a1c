namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Properties of a board in a PLC layout: a general page (name, slot, remark) and an empty
    /// board page that the dialogs of particular boards (UIDAC3PBoardProperties) fill. OK runs
    /// Save, which writes the remark back; derived dialogs add their own values.
    /// </summary>
    public class UIBoardProperties : Form
    {
        protected PLC m_plc;
        protected Board m_board;
        protected HelpProvider help;
        protected TabControl tabControl1;
        protected TabPage tabPage1;
        protected TabPage tabBoard;
        private TextBox txtName;
        private TextBox txtSlot;
        private TextBox txtRemark;
        private Button btnOK;
        private Button btnCancel;

        public UIBoardProperties()
        {
            InitializeComponent();
        }

        public UIBoardProperties(PLC plc, Board board)
        {
            InitializeComponent();
            Init(plc, board);
        }

        protected void Init(PLC plc, Board board)
        {
            m_plc = plc;
            m_board = board;
            Text = board.Name;
            txtName.Text = board.Name;
            txtSlot.Text = board.Remote ? board.RemoteSlot.ToString() : board.Slot.ToString();
            txtRemark.Text = board.Remark;
        }

        protected virtual void Save()
        {
            m_board.Remark = txtRemark.Text;
            DialogResult = DialogResult.OK;
        }

        private void InitializeComponent()
        {
            help = new HelpProvider();
            tabControl1 = new TabControl();
            tabPage1 = new TabPage("Generale");
            tabBoard = new TabPage("Scheda");
            txtName = new TextBox();
            txtSlot = new TextBox();
            txtRemark = new TextBox();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();

            AddField(tabPage1, "Nome", txtName, 12, true);
            AddField(tabPage1, "Slot", txtSlot, 40, true);
            AddField(tabPage1, "Descrizione", txtRemark, 68, false);
            tabControl1.Controls.Add(tabPage1);
            tabControl1.Controls.Add(tabBoard);
            tabControl1.Location = new Point(0, 0);
            tabControl1.Size = new Size(458, 340);
            tabControl1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            btnOK.Text = "OK";
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.SetBounds(290, 350, 75, 25);
            btnOK.Click += delegate { Save(); };
            btnCancel.Text = "Annulla";
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.SetBounds(372, 350, 75, 25);

            ClientSize = new Size(458, 385);
            Controls.Add(tabControl1);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            ResumeLayout(false);
        }

        private static void AddField(TabPage page, string caption, TextBox box, int top, bool readOnly)
        {
            Label label = new Label();
            label.Text = caption;
            label.SetBounds(12, top + 3, 90, 20);
            box.SetBounds(110, top, 320, 20);
            box.ReadOnly = readOnly;
            page.Controls.Add(label);
            page.Controls.Add(box);
        }
    }
}
