/*
 * Programmable expansion board that holds two lists of exchange variables. The constructors create
 * both lists empty and mark the board generic through FillBuffersSpecialized. SynchroExchange
 * refills the lists with clones taken from a DDCCompact.
 */
using System.Collections;

using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardGeneric : SmartBoard
    {
		/// <summary>
		/// SynchroExchange fills these lists with XExchangeAdvancedIOVariable clones; both
		/// constructors start them empty.
		/// </summary>
		[BinSerializable(5100)]
		public ArrayList		            TXVariables;
		[BinSerializable(5101)]
		public ArrayList					RXVariables;

        //----------------------------------------------------------------------
        public MLSmartBoardGeneric()
        {
            TXVariables = new ArrayList();
            RXVariables = new ArrayList();
            Image = "IMG_PLC_CPU_GEN";
            // 0x88 is 136.
            BoardID = 0x88;
            // Calls the override below, which only sets two flags to true. Calling it again from a
            // subclass constructor leaves the same state.
            FillBuffersSpecialized();
        }

        //----------------------------------------------------------------------
        public MLSmartBoardGeneric(PLC plc, bool slaveboard)
            : base(plc, slaveboard)
        {
            TXVariables = new ArrayList();
            RXVariables = new ArrayList();
            Name = "MLP-GEN";
            Remark = "Scheda di espansione Programmabile";
            Remote = false;
			Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true; 
            BusCurrentmA = 80;
            BoardID = 0x88;
            Image = "IMG_PLC_CPU_GEN";
            FillBuffersSpecialized();
        }
        //----------------------------------------------------------------------
        public override void FillBuffersSpecialized()
        {
            IsGeneric = true;
            ActivateScheduler = true;
        }

		//----------------------------------------------------------------------
		internal void SynchroExchange(DDCCompact tmpplc)
		{
            // Both lists are cleared first, so repeated calls copy the source rather than pile up
            // entries. If tmpplc is null, the NullReferenceException comes after the lists are
            // already empty.
            RXVariables.Clear();
            TXVariables.Clear();
            // The typed foreach casts each element. One that is not an XExchangeAdvancedIOVariable
            // throws InvalidCastException, leaving RXVariables partly filled and TXVariables
            // empty.
            foreach (XExchangeAdvancedIOVariable rxVariable in tmpplc.RXVariables)
			{
				RXVariables.Add(rxVariable.Clone());
			}
            foreach (XExchangeAdvancedIOVariable txVariable in tmpplc.TXVariables)
			{
				TXVariables.Add(txVariable.Clone());
			}
		}
        //----------------------------------------------------------------------
    }
}
