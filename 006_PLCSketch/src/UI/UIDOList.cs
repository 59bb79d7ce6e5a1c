namespace PLCSketch.UI
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// The digital outputs of a controller (used by MainForm.DebugLists, as UIDIList lists
    /// the inputs): name, board and remark; Modify (or a double click) edits one in UIDO and carries
    /// its remark into the output's variable.
    /// </summary>
    public class UIDOList : Form
    {
        private PLC m_plc;
        private ListView lswDOs;

        public UIDOList(PLC plc)
        {
            m_plc = plc;
            lswDOs = new ListView();
            lswDOs.View = View.Details;
            lswDOs.FullRowSelect = true;
            lswDOs.Columns.Add("Nome", 100);
            lswDOs.Columns.Add("Scheda", 180);
            lswDOs.Columns.Add("Descrizione", 220);
            lswDOs.SetBounds(0, 0, 520, 320);
            lswDOs.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            foreach (DO dO in plc.Boards.DOs)
            {
                string board = "Internal";
                // A stand-alone PLC lists every output as internal, as UIDIList does its inputs.
                if (dO.Board is ExternalBoard && !(plc is StandAlonePLC))
                    board = dO.Board.Remote ? String.Format("{0:X2}", dO.Board.RemoteSlot) + "R:" + dO.Board.ToString()
                        : String.Format("{0:X2}", dO.Board.Slot) + ":" + dO.Board.ToString();
                ListViewItem item = new ListViewItem(new string[] { dO.Name, board, dO.Remark });
                item.Tag = dO;
                lswDOs.Items.Add(item);
            }
            lswDOs.DoubleClick += new EventHandler(btnModify_Click);
            Button modify = new Button();
            modify.Text = "Modifica";
            modify.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            modify.SetBounds(352, 330, 75, 25);
            modify.Click += new EventHandler(btnModify_Click);
            Button close = new Button();
            close.Text = "Chiudi";
            close.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            close.DialogResult = DialogResult.OK;
            close.SetBounds(433, 330, 75, 25);
            ClientSize = new Size(520, 365);
            Controls.AddRange(new Control[] { lswDOs, modify, close });
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = close;
            StartPosition = FormStartPosition.CenterParent;
            Text = plc.Name;
        }

        private void btnModify_Click(object sender, EventArgs e)
        {
            if (lswDOs.SelectedItems.Count == 0) return;
            DO dO = (DO)lswDOs.SelectedItems[0].Tag;
            new UIDO(dO, m_plc).ShowDialog(this);
            lswDOs.SelectedItems[0].SubItems[2].Text = dO.Remark;
            m_plc.Boards.AdjustName();
            Variable modified = null;
            foreach (Variable var in m_plc.Variables)
                if (var.Address == dO.Address)
                {
                    var.Type = 0;
                    var.Remark = dO.Remark;
                    modified = var;
                    break;
                }
            m_plc.AdjustChanges(modified, true);
        }
    }
}
