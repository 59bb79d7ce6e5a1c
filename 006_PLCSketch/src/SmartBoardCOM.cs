using System;
using System.Collections;
using LorleLor.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// DDC-Compact serial coupler: the remote boards and Modbus devices wired to it stand in
    /// Boards, and its own channels mirror their I/O (the DDC-Compact counterpart of ML_COMBoard).
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SmartBoardCOM : SmartBoard
    {
        [BinSerializable(1001)]
        public Boards Boards;

        // The 4 call bytes the compiler copies after this board's slot into the master's
        // CallSlavesCom; nothing here sets them, so they stay 0.
        [BinSerializable(1002)]
        public byte[] CallsBuffer = new byte[4];

        public SmartBoardCOM()
        {
            Init();
        }

        public SmartBoardCOM(PLC plc, bool slaveboard) : base(plc, slaveboard)
        {
            Init();
        }

        void Init()
        {
            Name = "SB-COM";
            Remark = "Accoppiatore per I/O";
            Image = "IMG_PLC_COM";
            Boards = new Boards();
        }

        /// <summary>
        /// Matches this board's channels to the sum of the connected devices; new AIs take the
        /// hardware type of the given ADCs (of the board just added), else INPUT_ALL.
        /// </summary>
        internal void AdjustIO(int nadc, int ndac, int ndi, int ndo, ArrayList adcs = null)
        {
            int k = 0;
            while (ADCs.Count < nadc)
            {
                if (adcs != null && k < adcs.Count)
                    AddADC(((ADC)adcs[k++]).CompatibleHardwareType);
                else
                    AddADC(ADCSetting.ADCChannelType.INPUT_ALL);
            }
            while (ADCs.Count > nadc) RemoveLastADC();
            while (DACs.Count < ndac) AddDAC();
            while (DACs.Count > ndac) RemoveLastDAC();
            while (DIs.Count < ndi) AddDI();
            while (DIs.Count > ndi) RemoveLastDI();
            while (DOs.Count < ndo) AddDO();
            while (DOs.Count > ndo) RemoveLastDO();
            PLC.Boards.AdjustName();
        }

        /// <summary>
        /// Bus current drawn by the remote boards wired to this coupler.
        /// </summary>
        internal int GetBoardsCurrent()
        {
            int n = 0;
            foreach (Board board in Boards)
                if (board.Remote) n += board.BusCurrentmA;
            return n;
        }

        internal int GetSubADCn()
        {
            int n = 0;
            foreach (Board board in Boards) n += board.ADCs.Count;
            return n;
        }

        internal int GetSubDACn()
        {
            int n = 0;
            foreach (Board board in Boards) n += board.DACs.Count;
            return n;
        }

        internal int GetSubDIn()
        {
            int n = 0;
            foreach (Board board in Boards) n += board.DIs.Count;
            return n;
        }

        internal int GetSubDOn()
        {
            int n = 0;
            foreach (Board board in Boards) n += board.DOs.Count;
            return n;
        }
    }

    /// <summary>
    /// DDC-Compact data-exchange coupler: holds the remote DDC-Compact slaves (MRSmartBoardGeneric)
    /// whose exchange areas MainForm synchronises.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class SmartBoardCOMEx : SmartBoardCOM
    {
        public SmartBoardCOMEx()
        {
            Remark = "Accoppiatore di scambio dati";
        }

        public SmartBoardCOMEx(PLC plc, bool slaveboard) : base(plc, slaveboard)
        {
            Remark = "Accoppiatore di scambio dati";
        }
    }
}
