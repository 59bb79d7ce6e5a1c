namespace PLCSketch.UI
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Windows.Forms;

    /// <summary>
    /// Property dialogs of particular boards (used by the boards' ShowDialog):
    /// UIBoardProperties' general page for each of them; the board page holds the board's own
    /// settings (UIBoardParameters) or its Modbus message table (UIModbusMessages).
    /// </summary>
    public class UIDIBoardProperties : UIBoardProperties
    {
        public UIDIBoardProperties(PLC plc, Board board) : base(plc, board) { }
    }

    /// <summary>
    /// The board page lists the settings the board's own classes add (below BoardBase and
    /// SmartBoard); OK writes the changed ones back.
    /// </summary>
    public class UIBoardParameters : UIBoardProperties
    {
        private ParameterGrid grid;

        public UIBoardParameters(PLC plc, Board board) : base(plc, board)
        {
            grid = new ParameterGrid(board, t => t.IsSubclassOf(typeof(BoardBase)) && t != typeof(SmartBoard));
            grid.Dock = DockStyle.Fill;
            tabBoard.Controls.Add(grid);
        }

        protected override void Save()
        {
            grid.Take(this, Text);
            base.Save();
        }
    }

    public class UIMBBoardProperties : UIBoardParameters
    {
        public UIMBBoardProperties(PLC plc, Board board) : base(plc, board) { }
    }

    public class UICOMBoardProperties : UIBoardParameters
    {
        public UICOMBoardProperties(PLC plc, Board board) : base(plc, board) { }
    }

    public class UIDDCModuloWceBoardProperties : UIBoardParameters
    {
        public UIDDCModuloWceBoardProperties(DDCModuloWce plc, Board board) : base(plc, board) { }
    }

    /// <summary>
    /// The board page is a Modbus message table, one message a row: function code, address,
    /// length, area (typeof MapType or MapTypeX), byte swap, and for a SmartBoard.MBMessageX the
    /// slave code and update time. Cell(row, column) gives the edited values back for StoreData.
    /// </summary>
    public class UIModbusMessages : UIBoardProperties
    {
        protected DataGridView grid = new DataGridView();

        public UIModbusMessages(PLC plc, Board board, Type area, bool slaves) : base(plc, board)
        {
            grid.Columns.Add("fc", "FC");
            grid.Columns.Add("address", "Indirizzo");
            grid.Columns.Add("len", "Lunghezza");
            DataGridViewComboBoxColumn type = new DataGridViewComboBoxColumn();
            type.Name = type.HeaderText = "Tipo";
            type.DataSource = Enum.GetValues(area);
            type.ValueType = area;
            grid.Columns.Add(type);
            grid.Columns.Add(new DataGridViewCheckBoxColumn());
            grid.Columns[4].HeaderText = "Swap";
            if (slaves)
            {
                grid.Columns.Add("slave", "Slave");
                grid.Columns.Add("time", "Aggiornamento");
            }
            grid.Dock = DockStyle.Fill;
            tabBoard.Controls.Add(grid);
        }

        protected IEnumerable<DataGridViewRow> Rows()
        {
            grid.EndEdit();
            foreach (DataGridViewRow row in grid.Rows)
                if (!row.IsNewRow)
                    yield return row;
        }

        protected static int Cell(DataGridViewRow row, int column)
        {
            return Convert.ToInt32(row.Cells[column].Value);
        }

        /// <summary>The rows as SmartBoard.MBMessageX, for a Modbus device of a DDC.</summary>
        protected ArrayList Messages()
        {
            ArrayList messages = new ArrayList();
            foreach (DataGridViewRow row in Rows())
            {
                SmartBoard.MBMessageX m = new SmartBoard.MBMessageX();
                m.fc = (byte)Cell(row, 0);
                m.address = Cell(row, 1);
                m.len = Cell(row, 2);
                m.type = (SmartBoard.MapTypeX)Cell(row, 3);
                m.bswap = Convert.ToBoolean(row.Cells[4].Value);
                m.SlaveCode = Cell(row, 5);
                m.UpdateTime = Cell(row, 6);
                messages.Add(m);
            }
            return messages;
        }

        protected void Fill(ModbusDeviceCompact board, PLC plc)
        {
            foreach (SmartBoard.MBMessageX m in board.GetModbusList(plc))
                grid.Rows.Add(m.fc, m.address, m.len, m.type, m.bswap, m.SlaveCode, m.UpdateTime);
        }
    }

    /// <summary>
    /// A Modbus RTU board behind a Modulo COM board: OK writes the table into the board's
    /// configuration buffer (the caller then rebuilds its I/O).
    /// </summary>
    public class UIModbusBoard : UIModbusMessages
    {
        public UIModbusBoard(ModbusBoard board, PLC plc, ML_COMBoard comboard) : base(plc, board, typeof(ModbusBoard.MapType), false)
        {
            foreach (ModbusBoard.MBMessage m in board.GetModbusList())
                grid.Rows.Add(m.fc, m.address, m.len, m.type, m.bswap);
        }

        protected override void Save()
        {
            List<ModbusBoard.MBMessage> messages = new List<ModbusBoard.MBMessage>();
            foreach (DataGridViewRow row in Rows())
            {
                ModbusBoard.MBMessage m = new ModbusBoard.MBMessage();
                m.fc = (byte)Cell(row, 0);
                m.address = Cell(row, 1);
                m.len = Cell(row, 2);
                m.type = (ModbusBoard.MapType)Cell(row, 3);
                m.bswap = Convert.ToBoolean(row.Cells[4].Value);
                messages.Add(m);
            }
            ((ModbusBoard)m_board).StoreData(messages);
            base.Save();
        }
    }

    /// <summary>
    /// A Modbus device on a DDCX port: OK stores the table as the device's message list.
    /// </summary>
    public class UIModbusBoardX : UIModbusMessages
    {
        public UIModbusBoardX(ModbusDeviceCompact board, PLC plc) : base(plc, board, typeof(SmartBoard.MapTypeX), true)
        {
            Fill(board, plc);
        }

        protected override void Save()
        {
            ((ModbusDeviceCompact)m_board).StoreData(Messages());
            base.Save();
        }
    }

    /// <summary>
    /// A Modbus device behind a DDC Compact coupler: OK writes the table into the device's calls
    /// buffer with the slave code of the first row (a generic device keeps the list as it is).
    /// </summary>
    public class UIModbusDeviceCompact : UIModbusMessages
    {
        public UIModbusDeviceCompact(ModbusDeviceCompact board, PLC plc, Board comboard) : base(plc, board, typeof(SmartBoard.MapTypeX), true)
        {
            Fill(board, plc);
            // A calls buffer keeps the slave code in each record, not in the list GetModbusList reads.
            if (!(board is ModbusDeviceGeneric) && board.CallsBuffer != null)
                foreach (DataGridViewRow row in grid.Rows)
                    if (!row.IsNewRow)
                        row.Cells[5].Value = (int)board.CallsBuffer[ModbusDeviceCompact.MESSAGE_BUFFER_OFFSET];
        }

        protected override void Save()
        {
            ArrayList messages = Messages();
            ((ModbusDeviceCompact)m_board).StoreData(messages.Count > 0 ? (byte)((SmartBoard.MBMessageX)messages[0]).SlaveCode : (byte)0, messages);
            base.Save();
        }
    }

    public class UIDDCCompactProperties : UIBoardProperties
    {
        public UIDDCCompactProperties(SmartBoard board) : base(board.PLC, board) { }

        public UIDDCCompactProperties(SmartBoard board, DDCCompact plc, SmartBoardCOMEx coupler) : base(plc, board) { }
    }
}
