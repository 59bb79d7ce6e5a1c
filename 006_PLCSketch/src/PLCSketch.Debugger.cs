using System;
using System.Collections;
using System.Diagnostics;

namespace PLCSketch
{
    /// <summary>
    /// This collects memory read requests per CPU code and merges nearby or overlapping ones into
    /// fewer blocks. Update reads each block, and GetData slices the requested range out of it.
    /// </summary>
    public class Debugger
    {
        // Maximum distance between reads
        const int MAX_DISTANCE = 10; // bajt
        public ArrayList UpdatingData;
        
        public Debugger()
        {
            UpdatingData = new ArrayList();
        }
        
        public void ClearUpdatingData()
        {
            UpdatingData.Clear();
        }

        public bool Update()
        {
            ArrayList ErrorCPUs = new ArrayList();
            bool Result = true;

            // Fresh buffers are allocated so that a block whose read fails does not keep stale
            // data.
            foreach (UpdateData update in UpdatingData)
                update.Buffer = new byte[update.Len];
       
            foreach (UpdateData update in UpdatingData)
            {  
                int errcount = 0;
                foreach (int i in ErrorCPUs)
                {
                    if (i == update.Code) errcount++;
                }
                // After two failed reads on the same CPU code, later blocks for that CPU are not
                // read and are marked failed without contacting it.
                if (errcount < 2 && App.Channel.ReadMemory((byte)update.Code, update.StartAddress, update.Len, ref update.Buffer))
                    update.Result = true;
                else
                {
                    ErrorCPUs.Add(update.Code);
                    update.Result = false;
                    Result = false;
                }
                // The pause between reads is 500 ms while writing is possible, and otherwise
                // MAX_DISTANCE (10) ms.
                if (App.MainForm.m_writingpossible) System.Threading.Thread.Sleep(500);
                else
                {
                    System.Threading.Thread.Sleep(MAX_DISTANCE);
                }
            }
            return Result;
        }

        public byte[] GetData(int code, int startAddress, int len, out bool Result)
        {
            byte[] data = null;
            Result = false;
            foreach (UpdateData update in UpdatingData)
            {
                // The request must lie fully inside one block. A range that straddles two blocks
                // returns null with Result false.
                if (update.Code == code && startAddress >= update.StartAddress && (startAddress + len - 1) <= update.EndAddress)
                {
                    data = new byte[len];
                    // The data is returned even when the read failed, so callers must check Result
                    // before using it.
                    Result = update.Result; // Pokud je zaporny result,  je komunikace s cpu nefunkcni, presno to je Result

                    Array.Copy(update.Buffer, startAddress - update.StartAddress, data, 0, len);
                    return data;
                }
            }
            return null;
        }

        /// <summary>
        /// The new range is merged into the first block of the same code that it overlaps, touches
        /// or comes within MAX_DISTANCE bytes of. Otherwise it becomes a new block. Blocks are
        /// never merged with each other.
        /// </summary>
        public void AddUpdateData(int code, int startAddress, int len)
        {
            bool Result = false;
            // We optimize the number of updated data according to the disposed data, we classify the new requirement
            foreach (UpdateData update in UpdatingData)
            {
                if (update.Code == code)
                {   // if the content of the new dataset is already found in the already requested island, nothing is done - dataset
                    // will be filled with data from an already requested, larger dataset
                    if (startAddress >= update.StartAddress && (startAddress + len - 1) <= update.EndAddress)
                    {   // already
                        Result = true;
                        break;
                    }
                    else if (startAddress >= update.StartAddress && startAddress <= update.EndAddress && (startAddress + len - 1) > update.EndAddress)
                    {   // applied data set (single word) is past the end of the already requested island but its beginning is still inside, we only adjust the end and the block will be longer:
                        //   -iiiii------ old island
                        //   ----ppp----- new read
                        //   -iiiippp---- result
                        Result = true;
                        update.EndAddress = startAddress + len - 1;
                        break;
                    }
                    else if (startAddress < update.StartAddress && (startAddress + len - 1) >= update.StartAddress && (startAddress + len - 1) <= update.EndAddress)
                    {   // applied dataset (single value) is prior to the beginning of the already requested island,
                        // but its end is still in, we only adjust the beginning and the island will be bigger:
                        //   ----iiiii--  old island
                        //   --ppp-----   new read
                        //   --pppiiiii-  result 
                        Result = true;
                        int uel = update.EndAddress;
                        // Because EndAddress is derived from Len, it is saved and reassigned after
                        // moving StartAddress. Without that, the end would shift along with the
                        // start.
                        update.StartAddress = startAddress;
                        update.EndAddress = uel;
                        break;
                    }
                    else if (startAddress < update.StartAddress && (startAddress + len - 1) > update.EndAddress) // nove cteni je "o hodne" vetsi a pokryje predchozi read
                    {   // applied dataset (single value) is prior to the beginning of the already requested island, 
                        // and the end of it is behind it (it covers the island), we need therefore adjust the beginning and end of it:
                        //   --iiii---   old island
                        //   ---ppp--    new read
                        //   -pppppp-    result
                        Result = true;
                        update.StartAddress = startAddress;
                        update.EndAddress = startAddress + len - 1;
                        break;
                    }
                    else if (startAddress >= update.EndAddress && (startAddress - update.EndAddress) < MAX_DISTANCE)
                    {   //   the area if close to main area, so we can miser sending, we can cover it by one dataset
                        Result = true;
                        update.EndAddress = startAddress + len - 1;
                        break;
                    }
                    else if (startAddress+len-1 <= update.StartAddress && (update.StartAddress-(startAddress + len - 1)) < MAX_DISTANCE)
                    {   // the area if close to main area, so we can miser sending, we can cover it by one dataset
                        Result = true;
                        int uel=update.EndAddress;
                        update.StartAddress =startAddress ;
                        update.EndAddress = uel;
                        break;
                    }
                }
            }
            // New white spot - once NEW memory! 
            if (!Result)
            {
                UpdateData newdata = new UpdateData();
                newdata.StartAddress = startAddress;
                newdata.Len = len;
                newdata.Code = code;
                UpdatingData.Add(newdata);
            }
        }
    }

    public class UpdateData
    {
        public int StartAddress;
        public int EndAddress
        {
            get { return StartAddress + Len - 1; }
            // Setting the end recomputes Len from the current StartAddress, so StartAddress must
            // be set first.
            set { Len = value-StartAddress+1; }
        }     
        public int Len;
        public int Code;
        public bool Result;
        public byte[] Buffer;

        public UpdateData()
        {
            Buffer = null;
            StartAddress = 0;
            Len = 0;
        }
    }
}
