namespace PLCSketch.UI
{
    /// <summary>
    /// Property dialogs of particular boards (written from their callers, the boards' ShowDialog):
    /// UIBoardProperties' general page for each of them; their own board page stays empty.
    /// </summary>
    public class UIDIBoardProperties : UIBoardProperties
    {
        public UIDIBoardProperties(PLC plc, Board board) : base(plc, board) { }
    }

    public class UIMBBoardProperties : UIBoardProperties
    {
        public UIMBBoardProperties(PLC plc, Board board) : base(plc, board) { }
    }

    public class UICOMBoardProperties : UIBoardProperties
    {
        public UICOMBoardProperties(PLC plc, Board board) : base(plc, board) { }
    }

    public class UIDDCModuloWceBoardProperties : UIBoardProperties
    {
        public UIDDCModuloWceBoardProperties(DDCModuloWce plc, Board board) : base(plc, board) { }
    }

    public class UIModbusBoard : UIBoardProperties
    {
        public UIModbusBoard(ModbusBoard board, PLC plc, ML_COMBoard comboard) : base(plc, board) { }
    }

    public class UIModbusBoardX : UIBoardProperties
    {
        public UIModbusBoardX(ModbusDeviceCompact board, PLC plc) : base(plc, board) { }
    }

    public class UIModbusDeviceCompact : UIBoardProperties
    {
        public UIModbusDeviceCompact(ModbusDeviceCompact board, PLC plc, Board comboard) : base(plc, board) { }
    }

    public class UIDDCCompactProperties : UIBoardProperties
    {
        public UIDDCCompactProperties(SmartBoard board) : base(board.PLC, board) { }

        public UIDDCCompactProperties(SmartBoard board, DDCCompact plc, SmartBoardCOMEx coupler) : base(plc, board) { }
    }
}
