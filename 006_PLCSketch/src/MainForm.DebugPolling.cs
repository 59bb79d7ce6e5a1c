/*
 * Runs the debug polling loop that repeatedly reads memory areas of the current PLC and writes the
 * decoded values into watches, sketch block pins, I/O objects, diagnostics, clock, power records
 * and alarm records. Each pass has three phases. First, under DebugSemaphore, it clears the
 * Debugger's request list and queues (code, address, length) reads chosen by a schedule indexed by
 * the pass counter k. Next, outside that lock but inside m_UpdateSyncro, it runs debugger.Update.
 * Last, under DebugSemaphore again, it fetches each result with GetData using the same tuple and
 * the same schedule test. Cursors such as m_samplen, m_alarmsample and m_powersample live on the
 * form and carry over from pass to pass, and passes that reach the end post DebugUpdate to the UI
 * thread.
 */
using System;
using System.Drawing.Printing;
using System.Data;
using System.Windows.Forms;
using System.Management;
using System.Runtime.InteropServices;
using System.Collections;
using System.Reflection;
using RalroVio.Controls;
using System.Threading;
using SelriVo;
using System.Runtime.Remoting.Messaging;
using System.ServiceModel;
using SelriVo.Runtime;
using System.Diagnostics;
using System.Diagnostics.Contracts;
using System.Drawing.Imaging;
using RalroVio;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO.Ports;
using System.Management.Instrumentation;
using LorleLor.Math;
using System.Collections.Generic;

namespace PLCSketch
{
    public partial class MainForm: System.Windows.Forms.Form
    {
        /// <summary>
        /// Runs as a long-lived loop that blocks with Thread.Sleep between phases. It hands UI
        /// refresh to DebugUpdate through BeginInvoke, which queues the call on the form's thread
        /// and returns at once. The stop flag is copied into toend near the top of each pass, so a
        /// stop request takes effect at the while check after the pass that read it has run to its
        /// end.
        /// </summary>
        void tmrDebugPolling()
        {
            // Each schedule has eleven entries indexed by the pass counter k, and a true entry
            // means its data group is requested and decoded on that pass. Every schedule is true
            // at index 0, so the first pass after a PLC appears reads every group. These presets
            // apply while no sketch block is being debugged.
            bool[] toDoAlways = new bool[] {true, true, true, true, true, true, true, true, true, true, true}; 
            bool[] toDoRare   = new bool[] {true, false, true, false, true, false, true, false, false, false, false}; 
            bool[] toDoVRare  = new bool[] { true, true, false, false, false, false, false, false, true, false, false };
            bool[] toDoVVRare = new bool[] { true, false,false,false,true,false,false,false,false,true,true };
            bool[] toDoVVVRare  = new bool[] { true, false, true, false, false, false, false, false, false, true,false };
            bool[] toDoSpecial = new bool[] { true, true, false,true,false,true,false,true,false,true,false };
            bool[] toDoSpecial2= new bool[] { true, false, true,false,true,false,true,false,true,false,true };

            // The analog input and analog output presets repeat the digital input and digital
            // output patterns. With no debug blocks, AI shares the odd passes with DI, and AO
            // shares the even passes with DO.
            bool[] toDoSpecial3 = new bool[] { true, true, false, true, false, true, false, true, false, true, false };
            bool[] toDoSpecial4= new bool[] { true, false, true,false,true,false,true,false,true,false,true };


            // These are the working schedules read by both phases of a pass, and they are
            // reassigned every pass from the presets or from the debug-block schedules. The
            // request and decode phases index the same arrays with the same k, which keeps each
            // GetData paired with a read queued earlier in the pass.
            bool[] toDoNow = toDoAlways;
            bool[] toDoSampleNow = toDoRare;
            bool[] toDoSampleVeryVeryVeryRare = toDoVVVRare;
            bool[] toDoSampleVeryVeryRare = toDoVVRare;
            bool[] toDoSampleVeryRare = toDoVRare;
            bool[] toDoSampleSpecial = toDoSpecial;
            bool[] toDoSampleSpecial2 = toDoSpecial2;
            bool[] toDoSampleSpecial3 = toDoSpecial3;
            bool[] toDoSampleSpecial4 = toDoSpecial4;

            // These edge flags are true only on the pass where m_watchesupdate or
            // m_diagnosticupdate differs from the value seen on the previous pass. That forces the
            // group to be read at once instead of waiting for its scheduled k.
            bool currentwatchesupdate = false;
            bool currentdiagnosticupdate = false;
            // Collects (code, address, length) read requests through AddUpdateData, performs them
            // in Update, and hands back each result through GetData called with the same tuple.
            PLCSketch.Debugger debugger = new PLCSketch.Debugger();
            byte activecode;
            bool toend;
            bool toupdate;
            // Holds the watches queued in the request phase, so the decode phase walks exactly
            // that list. It is rebuilt only on passes where watches or properties are enabled.
            ArrayList listwatches = new ArrayList();
            byte[] buffer = new byte[256];
            byte[] buffer1 = new byte[256];

            byte cocode;
            // allblocks holds a copy of m_debugblocks taken under the lock. The decode phase walks
            // the same blocks whose pins were queued, even if m_debugblocks changes while the
            // reads are in flight.
            ArrayList curWt = new ArrayList();
            ArrayList allblocks = new ArrayList();
            // Clears any earlier stop request before the loop starts. The flags are read under
            // DebugSemaphore, the lock shared with the code that sets them.
            Monitor.Enter(DebugSemaphore);
            m_endDebugThread = false;
            toend = m_endDebugThread;
            toupdate = m_DebugUpdate;
            Monitor.Exit(DebugSemaphore);
            PLC plc;
            // Evaluates engineering-unit formulas. Me is set to the raw value before each
            // Evaluate, so a formula refers to the reading as Me.
            DoubleParser parser = new DoubleParser();
            parser.AddVariable("Me", 0.0);
            // Per-pass copies of the shared enable flags. The watches and diagnostic copies also
            // keep the previous pass's value for edge detection.
            bool alarmupdatecurrentlocaldebug = false;
            bool powerupdatecurrentlocaldebug = false;
            bool propertiesupdatecurrentlocaldebug = false;
            bool watchesupdatecurrentlocaldebug = false;
            bool diagnosticupdatecurrentlocaldebug = false;
    
            int i;
            bool resultIDA,resultODA,resultIDA_DDCCompact;
            // Starts at -1 so the first k++ gives 0, the pass that reads every group.
            int k = -1;
            while (!toend)
            {
                // start marks the beginning of the pass for the elapsed-time console lines.
                // -start.Subtract(Now) is the number of milliseconds elapsed so far.
                DateTime start = DateTime.Now;
      
                // k runs 0, 1, ..., 9 on the first cycle and then 1..9 repeatedly, because
                // reaching 10 wraps it to 1. For example, k = 9 is followed by 1. Index 0 comes
                // back only after k is reset to -1 when the PLC disappears.
                k++;
                if (k == 10) {
                    k = 1;
                }
                // Empties the request list, so Update performs only the reads queued during this
                // pass.
                debugger.ClearUpdatingData();
                // Takes snapshots of the stop flag, the update flag, the current PLC and the
                // enable flags under DebugSemaphore. The lock is held until every snapshot is
                // taken.
                Monitor.Enter(DebugSemaphore);
                toend = m_endDebugThread;
                toupdate = m_DebugUpdate;
                plc = m_currentplc;
                // With no PLC, the pass releases the lock, waits 100 ms and sets k to -1, so the
                // next pass with a PLC starts at the all-groups index 0. DebugUpdate is not posted
                // on these passes.
                if (plc == null)
                {
                    Monitor.Exit(DebugSemaphore);
                    System.Threading.Thread.Sleep(100);
                    k = -1;
                    continue;
                }
                // Code of the PLC at the start of the pass. The decode phase runs only if the
                // current PLC still has this code, so results are not written into the objects of
                // a PLC swapped in during Update.
                activecode = plc.Code;
                if (plc != null)
                {
                    // i is the analog input count. resultIDA is true when DACs exist,
                    // resultIDA_DDCCompact when DIs exist, and resultODA when DOs exist. The AO,
                    // DI and DO blocks of both phases are skipped when their flag is false, and
                    // the generic analog input blocks test i.
                    i  = plc.Boards.ADCs.Count;
                    resultIDA = plc.Boards.DACs.Count == 0 ? false : true;
                    resultIDA_DDCCompact = plc.Boards.DIs.Count == 0 ? false : true;
                    resultODA = plc.Boards.DOs.Count == 0 ? false : true;
                }
                else
                {
                    i = 0;
                    resultIDA = false;
                    resultIDA_DDCCompact = false;
                    resultODA = false;
                }
                // Without sketch blocks, the preset arrays are used. With blocks, each I/O group
                // is requested on only one or two steps of the cycle instead of every other step.
                if (m_debugblocks.Count == 0)
                {
                    toDoNow = toDoAlways;
                    toDoSampleNow = toDoRare;
                    toDoSampleVeryRare = toDoVRare;
                    toDoSampleVeryVeryRare = toDoVVRare;
                    toDoSampleVeryVeryVeryRare = toDoVVVRare;
                    toDoSampleSpecial = toDoSpecial;
                    toDoSampleSpecial2 = toDoSpecial2;
                    toDoSampleSpecial3 = toDoSpecial3;
                    toDoSampleSpecial4 = toDoSpecial4;
                    
                }
                else
                {
                    // With k in 0..9, the debug-block schedules fire at: alarms 2, diagnostics 3,
                    // ReadAndFillDiagnostics 4, power 5, DI 6 and 8, DO 7 and 9, AI 8, AO 9, and
                    // every group at 0. Watches stay on every pass.
                    toDoNow = new bool[] {true, true, true, true, true, true, true,true,true,true,true };
                    toDoSampleNow = new bool[] { true, false, true, false, false, false, false, false, false, false, false };
                    toDoSampleVeryRare = new bool[] { true, false, false, true, false, false, false, false, false, false, false };
                    toDoSampleVeryVeryRare = new bool[] { true, false, false, false, true, false, false, false, false, false, false };
                    toDoSampleVeryVeryVeryRare = new bool[] { true, false, false, false, false, true, false, false, false, false, false };

                    toDoSampleSpecial = new bool[] { true, false, false, false, false, false, true, false, true, false, false };
                    toDoSampleSpecial2 = new bool[] { true, false, false, false, false, false, false, true, false, true, false };

                    toDoSampleSpecial3 = new bool[] { true, false, false, false, false, false, false, false, true, false, true };
                    toDoSampleSpecial4 = new bool[] { true, false, false, false, false, false, false, false, false, true, false };

                }
                
                alarmupdatecurrentlocaldebug = m_alarmupdate;
                powerupdatecurrentlocaldebug = m_powerupdate;
                propertiesupdatecurrentlocaldebug = m_propertiesupdate;
                // Compares the previous pass's copy with the current shared flag before
                // overwriting the copy. For example, switching watches on sets
                // currentwatchesupdate for this pass only, and it is false again on the next pass.
                if (watchesupdatecurrentlocaldebug != m_watchesupdate)
                    currentwatchesupdate = true;
                else
                    currentwatchesupdate = false;
                watchesupdatecurrentlocaldebug = m_watchesupdate;

                if (diagnosticupdatecurrentlocaldebug != m_diagnosticupdate)
                    currentdiagnosticupdate = true;
                else
                    currentdiagnosticupdate = false;
                diagnosticupdatecurrentlocaldebug = m_diagnosticupdate;
                Monitor.Exit(DebugSemaphore);
                // Request, transfer and decode all run only while m_DebugUpdate is set. When it is
                // clear, the pass goes straight to posting DebugUpdate and the closing sleeps.
                if (plc != null  &&  toupdate)
                {
                    Monitor.Enter(DebugSemaphore);
                    // The lock was released since the snapshot, so plc is read again here. cocode
                    // is the code that tags every controller-area read of this pass.
                    plc = m_currentplc;
                    cocode = plc.Code;
                    curWt = GetCurrentWatches();
                   
                    // A null watch list sets m_endDebugThread and skips the rest of the pass. The
                    // loop ends at the while check after the next pass, which is the pass that
                    // reads the flag.
                    if (curWt == null)
                    {
                        Monitor.Exit(DebugSemaphore);
                        m_endDebugThread = true;
                        continue;
                    }

                    if ((watchesupdatecurrentlocaldebug || propertiesupdatecurrentlocaldebug) && (toDoNow[k] || currentwatchesupdate))
                    {
                        listwatches.Clear();
                        foreach (Watch watch in curWt)
                        {
                            listwatches.Add(watch);
                            debugger.AddUpdateData(cocode, watch.AbsoluteAddress, watch.Len);
                        }
                        foreach (Watch propertywatch in PropertyWatches)
                        {
                            listwatches.Add(propertywatch);
                            debugger.AddUpdateData(cocode, propertywatch.AbsoluteAddress, propertywatch.Len);
                        }

                        
                        foreach (Watch curwatch in ChartWatches)
                        {
                            listwatches.Add(curwatch);
                            debugger.AddUpdateData(cocode, curwatch.AbsoluteAddress, curwatch.Len);
                        }

                    }
                    


                    allblocks.Clear();
                    foreach (SketchBlock debugblock in m_debugblocks)
                    {
                        allblocks.Add(debugblock);
                    }
                    foreach (SketchBlock block in allblocks)
                    {
                        foreach (Pin pin in block.Pins)
                        {
                            if (!pin.Hide)
                            {
                                // When bit 64 of the pin type is set, the pin is handled as an
                                // array, and only the window StartIndexArray..EndIndexArray is
                                // read, not the whole array.
                                if (((int)pin.Type & 64) != 0)
                                {
                                    int totalelementlen = 0;
                                    int totalelement = 0;

                                    // A low nibble of 15 marks structure elements. The element
                                    // size is the structure's Len() from the project, and pin.Len
                                    // is the element count.
                                    if (((int)pin.Type & 15) == 15)
                                    {
                                        totalelementlen = Project.GetStructure(pin.StructureName).Len();
                                        totalelement = pin.Len;
                                        pin.ElementLenArray = totalelementlen;
                                    }
                                    else
                                    {
                                        // Otherwise the element size comes from Pin.TypeLen for
                                        // the low nibble, and pin.Len is the element count.
                                        totalelementlen = pin.Len;
                                        totalelement = pin.Len;
                                        pin.ElementLenArray = Pin.TypeLen[(int)pin.Type & 0xf];
                                    }
                                    // The window is reset to the first ten elements, or fewer,
                                    // when it is empty or reversed or when either end lies past
                                    // the last element. For example, with 20 elements a window of
                                    // 5..30 becomes 0..9, and with 4 elements it becomes 0..3. The
                                    // New* copies are reset too, so the decode phase does not
                                    // restore the old window.
                                    if (    pin.EndIndexArray <= pin.StartIndexArray || pin.StartIndexArray >= totalelement ||  pin.EndIndexArray >= totalelement)
                                    {
                                        pin.StartIndexArray = 0;
                                        pin.EndIndexArray = Math.Min(9, totalelement - 1);
                                        pin.NewStartIndexArray = pin.StartIndexArray;
                                        pin.NewEndIndexArray = pin.EndIndexArray;
                                    }
                                    // Reads only the window: it starts at AbsoluteAddress +
                                    // StartIndexArray * element size and spans (End - Start + 1)
                                    // elements. For example, window 2..5 of 4-byte elements reads
                                    // 16 bytes starting 8 bytes in. Block pins are tagged with
                                    // block.intTag instead of cocode.
                                    debugger.AddUpdateData(block.intTag, pin.AbsoluteAddress + pin.StartIndexArray * pin.ElementLenArray, (pin.EndIndexArray - pin.StartIndexArray + 1) * pin.ElementLenArray);
                                }
                                else
                                {
                                    // Scalar pins read the byte count that the block reports for
                                    // that pin.
                                    debugger.AddUpdateData(block.intTag, pin.AbsoluteAddress, block.GetByteLenForDebug(pin));
                                }
                            }

                        }
                    }

                    // Digital inputs: DDCWce reads MaxDI/8 bytes, DDCCompact reads 2 bytes of its
                    // internal area plus 5 bytes of its expansion area, and the remaining models
                    // read 6 bytes.
                    if (resultIDA_DDCCompact && toDoSampleSpecial[k])
                    {
                        if (plc is DDCWce)
                        {
                            debugger.AddUpdateData(cocode, plc.DIAREA_ADDRESS, plc.MaxDI / 8);
                        }
                        else if (plc is DDCCompact)
                        {
                            debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_DIAREA_ADDRESS, 2);
                            debugger.AddUpdateData(cocode, plc.DIAREA_ADDRESS, 5);
                        }
                        else
                        {
                            debugger.AddUpdateData(cocode, plc.DIAREA_ADDRESS, 6);
                        }
                    }
                    // Digital outputs: each model queues its output image (DOAREA) and a second
                    // area (DOBAREA, or the switch areas on DDCCompact) with model-specific
                    // lengths. The decode block further down interprets the buffers per model.
                    if (resultODA && toDoSampleSpecial2[k])
                    {
                        if (plc is StandAlonePLC)
                        {
                            // Byte count for this model is DOs.Count % 8 + 1. The manual area is read
                            // with the switch bits that follow its MaxDO/8 bytes.
                            debugger.AddUpdateData(cocode, plc.DOAREA_ADDRESS, plc.Boards.DOs.Count % 8 + 1);
                            debugger.AddUpdateData(cocode, plc.DOBAREA_ADDRESS, plc.MaxDO / 8 + plc.Boards.DOs.Count % 8 + 1);
                        }
                        else if (plc is DDCWce)
                        {
                            debugger.AddUpdateData(cocode, plc.DOAREA_ADDRESS, 16);
                            debugger.AddUpdateData(cocode, plc.DOBAREA_ADDRESS, 32);
                        }
                        else if (plc is DDCCompact)
                        {
                            debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_DOAREA_ADDRESS, 1);
                            debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_DOSWAREA_ADDRESS, 2);
                            debugger.AddUpdateData(cocode, plc.DOAREA_ADDRESS, 4);
                            debugger.AddUpdateData(cocode, plc.DOSWAREA_ADDRESS, 8);
                        }

                        else
                        {
                            debugger.AddUpdateData(cocode, plc.DOAREA_ADDRESS, 6);
                            debugger.AddUpdateData(cocode, plc.DOBAREA_ADDRESS, 12);
                        }
                    }
                    // Analog inputs take two bytes per channel. DDCCompact splits its channels
                    // between the first board's ADCs and the rest. Other models read i channels
                    // from both the binary area and the engineering-unit area.
                    if (toDoSampleSpecial3[k])
                    {
                        if (plc is DDCCompact)
                        {
                            // The first board's ADCs go in the internal area and the remainder in
                            // the expansion area. For example, 4 on the first board out of 10
                            // reads 8 internal bytes and 12 expansion bytes. Each part is skipped
                            // when its count is zero.
                            int total_leds = ((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).ADCs.Count;
                            int total_ingressi = ((plc as DDCCompact).Boards.ADCs).Count;

                            if (total_leds > 0)
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_AIEUAREA_ADDRESS, total_leds * 2);

                            if ((total_ingressi - total_leds) != 0)
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).AIEUAREA_ADDRESS, (total_ingressi - total_leds) * 2);

                        }
                        else
                        {
                            if (i != 0)
                                debugger.AddUpdateData(cocode, plc.AIBINAREA_ADDRESS, i * 2);
                            if (i != 0)
                                debugger.AddUpdateData(cocode, plc.AIEUAREA_ADDRESS, i * 2);
                        }

                    }

                    // Analog outputs: each model queues the area decoded as AutoValue, the area
                    // decoded as ManualValue, and switch bits.
                    if (resultIDA && toDoSampleSpecial4[k])
                    {
                        if (plc is StandAlonePLC)
                        {
                            debugger.AddUpdateData(cocode, plc.AOAREA_ADDRESS, plc.Boards.DACs.Count * 2);
                            debugger.AddUpdateData(cocode, plc.AOBAREA_ADDRESS, plc.Boards.DACs.Count * 2);
                            // StandAlonePLC reads a single switch byte, which holds eight switch
                            // bits.
                            debugger.AddUpdateData(cocode, plc.AOSWAREA_ADDRESS, 1);
                        }
                        else if (plc is DDCWce)
                        {
                            debugger.AddUpdateData(cocode, plc.AOAREA_ADDRESS, plc.Boards.DACs.Count * 2);
                            debugger.AddUpdateData(cocode, plc.AOBAREA_ADDRESS, plc.Boards.DACs.Count * 2);
                            debugger.AddUpdateData(cocode, plc.AOSWAREA_ADDRESS, 8);
                        }
                        else if (plc is DDCCompact)
                        {
                            int total_dacs = ((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).DACs.Count;
                            int total = (plc as DDCCompact).Boards.DACs.Count;

                            if (total_dacs != 0)
                            {
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_AOAREA_ADDRESS, total_dacs * 2);
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_AOBAREA_ADDRESS, total_dacs * 2);
                                // One switch bit per DAC, rounded up to whole bytes. For example,
                                // 3 DACs give reads of 6, 6 and 1 bytes, and 9 DACs give 18, 18
                                // and 2 bytes.
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).INTERNAL_AOSWAREA_ADDRESS, (total_dacs+7)/8);
                            }

                            if((total -total_dacs) >0)
                            {
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).AOAREA_ADDRESS, (total - total_dacs)*2);
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).AOBAREA_ADDRESS, (total - total_dacs)*2);
                                debugger.AddUpdateData(cocode, (plc as DDCCompact).AOSWAREA_ADDRESS, (total - total_dacs +7)/8);
                            }
                        }
                        else
                        {
                            // Models not matched above read fixed lengths of 51 and 54 bytes.
                            debugger.AddUpdateData(cocode, plc.AOAREA_ADDRESS, 51);
                            debugger.AddUpdateData(cocode, plc.AOBAREA_ADDRESS, 54);
                        }
                    }
                    // Diagnostics run on their scheduled steps, or at once on the pass where the
                    // diagnostic flag changed. The addresses and lengths per model are paired with
                    // GetData calls in the diagnostic decode block.
                    if (diagnosticupdatecurrentlocaldebug && (toDoSampleVeryRare[k] || currentdiagnosticupdate))
                    {
                        if (plc is StandAlonePLC)
                        {
                            debugger.AddUpdateData(cocode, 0x8000E0, 7);
                            debugger.AddUpdateData(cocode, plc.DIAGNOSTIC_ADDRESS, 3);
                        }
                        else if (plc is DDCWce)
                        {
                            debugger.AddUpdateData(cocode, (plc as DDCWce).ADDRESS_CLOCK, 16);
                            debugger.AddUpdateData(cocode, plc.DIAGNOSTIC_ADDRESS, 8);
                            debugger.AddUpdateData(cocode, plc.BKDIAGNOSTICSTART_ADDRESS, 6);
                            debugger.AddUpdateData(cocode, (plc as DDCWce).ADDRESS_TASKSTATE, 94);
                        }
                        else if (plc is DDCCompact)
                        {
                            // The DDCCompact diagnostic length depends on whether IsStandAlone or
                            // IsSlave returns true, with a third length when neither does.
                            if ((plc as DDCCompact).IsStandAlone())
                                debugger.AddUpdateData(cocode, 0xFF000E, 14);
                            else if ((plc as DDCCompact).IsSlave())
                                debugger.AddUpdateData(cocode, 0xFF000E, 12);
                            else
                                debugger.AddUpdateData(cocode, 0xFF000E, 17);

                            debugger.AddUpdateData(cocode, 792, 8);
                        }
                        
                        else
                        {
                            debugger.AddUpdateData(cocode, 0x8000E0, 8);
                            debugger.AddUpdateData(cocode, plc.DIAGNOSTIC_ADDRESS, 3);
                            debugger.AddUpdateData(cocode, plc.BKDIAGNOSTICSTART_ADDRESS, 6);
                            debugger.AddUpdateData(cocode, 0x02F532, 14);
                            debugger.AddUpdateData(cocode, 0x02F40C, 3);
                            debugger.AddUpdateData(cocode, plc.PROGRAM_START_ADDRESS, 1);
                            debugger.AddUpdateData(cocode, 0x0B015C, 12);
                            
                        }

                    }
                    // The program-start byte is queued when k is 0 or 5, and the decode phase
                    // turns it into plc.Run.
                    if (k%5 == 0)
                        debugger.AddUpdateData(cocode, plc.PROGRAM_START_ADDRESS, 1);

                    // Power records are read one 13-byte record per qualifying pass. m_samplen % 1
                    // is 0 for every integer, so that term never blocks the read.
                    if ((powerupdatecurrentlocaldebug && toDoSampleVeryVeryVeryRare[k]) && (m_samplen % 1) == 0)
                    {
                        // The record address is base + 13 * m_powersample. For example,
                        // m_powersample 2 reads bytes 26..38 past the base.
                        debugger.AddUpdateData(cocode, 0xC0380 + 13 * m_powersample, 13);
                    }

                    // DebugAlarm is read once here and reused by the decode phase, so both phases
                    // test the same value.
                    bool debugalarm = plc.DebugAlarm;

                    // Alarms: queues the 8-byte status area plus one 14-byte trace record per
                    // qualifying pass.
                    if ((alarmupdatecurrentlocaldebug && debugalarm) && toDoSampleNow[k])
                    {
                        if (plc is StandAlonePLC)
                        {
                            if ((m_samplen % 1) == 0)
                            {
                                debugger.AddUpdateData(cocode, plc.ALARMSAREA_ADDRESS, 8);
                            }
                            if ((m_samplen % 1) == 0)
                            {
                                // Advances m_alarmsample past entries whose ToDebug is false, so
                                // only flagged alarms have their trace records read. On
                                // StandAlonePLC the index wraps from 9 to 0, and
                                // m_endfirsttracealarmloop records that a wrap has happened.
                                while (!(plc.DebugAlarms[m_alarmsample] as AllEvent).ToDebug)
                                {
                                    m_alarmsample++;
                                    if (m_alarmsample == 9)
                                    {
                                        m_alarmsample = 0;
                                        m_endfirsttracealarmloop = true;

                                    }
                                }
                                // Trace records are 14 bytes apart, so for example m_alarmsample 3
                                // reads at offset 42.
                                debugger.AddUpdateData(cocode, plc.ALARMSTRACEAREA_ADDRESS + 14 * m_alarmsample, 14);
                            }
                        }
                        else
                        {
                            if ((m_samplen % 1) == 0)
                            {
                                debugger.AddUpdateData(cocode, plc.ALARMSAREA_ADDRESS, 8);
                            }
                            if ((m_samplen % 1) == 0)
                            {
                                while (!(plc.DebugAlarms[m_alarmsample] as AllEvent).ToDebug)
                                {
                                    m_alarmsample++;
                                    // The same skip walk is used for the other models, wrapping at
                                    // 64.
                                    if (m_alarmsample == 64)
                                    {
                                        m_alarmsample = 0;
                                        m_endfirsttracealarmloop = true;

                                    }
                                }
                                debugger.AddUpdateData(cocode, plc.ALARMSTRACEAREA_ADDRESS + 14 * m_alarmsample, 14);
                            }
                        }
                    }
                    // The lock is released before the transfer, so UI code can change the shared
                    // flags and lists while the reads are in flight.
                    Monitor.Exit(DebugSemaphore);
                    // When m_writingpossible is set, the wait before the transfer is 1000 ms
                    // instead of 10 ms.
                    if (m_writingpossible)
                    {
                        System.Threading.Thread.Sleep(1000);
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(10);
                    }
                     // Logs k, the milliseconds elapsed since the pass started, and the number of
                     // queued reads.
                     System.Console.WriteLine(string.Format("{1:0} - Start Agg: {0:0} ms -letture {2} ", -start.Subtract(System.DateTime.Now).TotalMilliseconds,k,debugger.UpdatingData.Count));

                     // Update and the occasional ReadAndFillDiagnostics run under m_UpdateSyncro,
                     // so they do not interleave with other code that takes that lock.
                     lock (m_UpdateSyncro)
                    {
                        // m_currentplc is read here without DebugSemaphore, so it is tested for
                        // null again.
                        if (m_currentplc != null && toDoSampleVeryVeryRare[k])
                        {
                            m_currentplc.ReadAndFillDiagnostics();
                        }
                        // Performs every read queued since ClearUpdatingData. GetData returns
                        // these results afterwards.
                        debugger.Update();
                    }
                    System.Console.WriteLine(string.Format("{1:0} - End Agg: {0:0} ms ", -start.Subtract(System.DateTime.Now).TotalMilliseconds,k));
                    System.Threading.Thread.Sleep(20);
                    bool result = false;
                    // Decode phase. It runs under DebugSemaphore with a finally that releases the
                    // lock even if a decode throws.
                    Monitor.Enter(DebugSemaphore);
                    try
                    {
                    // Results are applied only if the PLC present now has the code captured at the
                    // start of the pass. Otherwise the pass sleeps 10 ms and the results are
                    // dropped.
                    if ((m_currentplc != null) && (activecode == m_currentplc.Code))
                    {
                        if ((watchesupdatecurrentlocaldebug || propertiesupdatecurrentlocaldebug) && toDoNow[k]) {
                            foreach (Watch listelem in listwatches)
                            {
                                // A watch flagged Modifyng skips one decode: the flag is cleared,
                                // and the value read on this pass is not written into the watch.
                                if (listelem.Modifyng)
                                {
                                    listelem.Modifyng = false;
                                    continue;
                                }
                                // GetData is called with the tuple queued for this watch in the
                                // request phase. An empty buffer leaves the watch untouched.
                                buffer = debugger.GetData(cocode, listelem.AbsoluteAddress, listelem.Len, out result);
                                if (buffer.Length == 0)
                                    continue;
                                
                                // result is stored on the watch before the success test, so a
                                // failed read also updates it, and waitinititialvalue is cleared
                                // either way.
                                listelem.result = result;
                                listelem.waitinititialvalue = false;

                                if (result)
                                {
                                    object obj = null;
                                    if (listelem.Type != Pin.Types.Set)
                                    {
                                        // Structure watches, with a low nibble of 15, get no value
                                        // here.
                                        if (((int)listelem.Type & 15) != 15)
                                        {
                                            obj = GetValue(listelem.Type, buffer);
                                            listelem.Value = obj.ToString();
                                            listelem.hexValue = "";
                                            // The hex text lists bytes from last to first, so for
                                            // example {0x34, 0x12} becomes 0x1234.
                                            for (int j = buffer.Length - 1; j >= 0; j--)
                                                listelem.hexValue += (string.Format("{0:X2}", buffer[j]));
                                            if (listelem.hexValue != "")
                                                listelem.hexValue = "0x" + listelem.hexValue;

                                            // Non-string values with a formula get an engineering
                                            // value. Me is set to the numeric value, for example
                                            // 250, and the formula's result goes to eudblValue.
                                            // euValue is that result formatted with Format,
                                            // followed by a space and EU.
                                            if (!(obj is string) && listelem.Formula != "")
                                            {
                                                parser.SetVariableValue("Me", System.Convert.ToDouble(obj));
                                                listelem.eudblValue = parser.Evaluate(listelem.Formula);
                                                listelem.euValue = string.Format(listelem.Format, listelem.eudblValue) + " " + listelem.EU;
                                            }
                                            else
                                            {
                                                // Without a formula, euValue mirrors Value.
                                                // eudblValue changes only if Value parses as a
                                                // double, and otherwise keeps its previous number.
                                                double parsedValue;
                                                if (Double.TryParse(listelem.Value, out parsedValue))
                                                    listelem.eudblValue = parsedValue;
                                                listelem.euValue = listelem.Value;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // A Set watch is one bit of the first byte, bit number
                                        // Bit. For example, Bit 3 tests mask 0x08.
                                        listelem.Value = ((buffer[0] & (1 << listelem.Bit)) != 0) ? "1" : "0";
                                        listelem.euValue = ((buffer[0] & (1 << listelem.Bit)) != 0) ? listelem.OneText : listelem.ZeroText;
                                        listelem.eudblValue = ((buffer[0] & (1 << listelem.Bit)) != 0) ? 1 : 0;
                                    }
                                }
                               
                            }

                            }
                        // Pins are decoded with the same address and length formulas that were
                        // used when they were queued.
                        foreach (SketchBlock blockelem in allblocks)
                        {
                            foreach (Pin pin in blockelem.Pins)
                            {
                                if (!pin.Hide)
                                {
                                    if (((int)pin.Type & 64) != 0)
                                    {
                                        // The array window uses the Start and End indices that
                                        // were current when the request was built. They change
                                        // only after this read.
                                        buffer = debugger.GetData(blockelem.intTag, pin.AbsoluteAddress + pin.StartIndexArray * pin.ElementLenArray, (pin.EndIndexArray - pin.StartIndexArray + 1) * pin.ElementLenArray, out result);
                                    }
                                    else
                                    {
                                        buffer = debugger.GetData(blockelem.intTag, pin.AbsoluteAddress, blockelem.GetByteLenForDebug(pin), out result);
                                    }
                                    if (result)
                                    {
                                        // After a successful read, the window moves to the New*
                                        // indices, so a window set in NewStartIndexArray and
                                        // NewEndIndexArray is requested from the next pass on.
                                        pin.StartIndexArray = pin.NewStartIndexArray;
                                        pin.EndIndexArray = pin.NewEndIndexArray;
                                        if (buffer != null)
                                        {
                                            if (pin.Type == Pin.Types.Set)
                                            {
                                                // Bits show as 1 or 0 when units display is off or
                                                // both texts are empty, and otherwise as OneText or
                                                // ZeroText.
                                                if (!m_EUShow || (pin.OneText == "" && pin.ZeroText == ""))
                                                {
                                                    pin.ValueToShow = String.Format("{0}", ((buffer[0] & (1 << pin.Bit)) != 0) ? "1" : "0");
                                                }
                                                else
                                                {
                                                    pin.ValueToShow = String.Format("{0}", ((buffer[0] & (1 << pin.Bit)) != 0) ? pin.OneText : pin.ZeroText);
                                                }
                                            }
                                            else if (((int)pin.Type & 15) == 15)
                                            {
                                                // Structures are formatted through the project's
                                                // StructType, and array windows also pass
                                                // StartIndexArray. An unknown structure name leaves
                                                // ValueToShow unchanged.
                                                StructType st = m_project.GetStructure(pin.StructureName);
                                                if (st != null)
                                                {
                                                    if (((int)pin.Type & 64) == 64)
                                                    {
                                                        pin.ValueToShow = GetArrayStructureValue(st, buffer, pin.StartIndexArray);
                                                    }
                                                    else
                                                    {
                                                        pin.ValueToShow = GetStructureValue2(st, buffer);
                                                    }
                                                }
                                            }
                                            else if (pin.Type == Pin.Types.MuxLastHigh)
                                            {
                                                // MuxLastHigh shows all bytes in hex from last to
                                                // first, so for example {0x01, 0x02, 0x03} gives
                                                // 0x030201.
                                                string tmp = "0x";
                                                for (int j = buffer.Length - 1; j >= 0; j--)
                                                    tmp += string.Format("{0:X2}", buffer[j]);
                                                pin.ValueToShow = tmp;
                                            }
                                            else if (pin.Type == Pin.Types.MuxLast)
                                            {
                                                // MuxLast shows all but the last byte from last to
                                                // first, then the last byte on its own after a
                                                // space. For example, {0x01, 0x02, 0x03} gives
                                                // 0x0201 03.
                                                string tmp = "0x";
                                                for (int j = buffer.Length - 2; j >= 0; j--)
                                                    tmp += string.Format("{0:X2}", buffer[j]);
                                                tmp += " " + string.Format("{0:X2}", buffer[buffer.Length - 1]);
                                                pin.ValueToShow = tmp;
                                            }
                                            else if (!m_EUShow || pin.Formula == "")
                                            {
                                                // The raw value is shown when units display is off
                                                // or there is no formula. Arrays format the window
                                                // starting at StartIndexArray.
                                                if (((int)pin.Type & 64) == 0)
                                                    pin.ValueToShow = String.Format("{0}", GetValue(pin.Type, buffer));
                                                else
                                                    pin.ValueToShow = String.Format("{0}", GetArrayValue(pin.Type, buffer, pin.StartIndexArray));
                                            }
                                            else
                                            {
                                                // With units display on and a formula, Me is the raw
                                                // value. The result is formatted with
                                                // FormatNET(Digits) and followed by EU.
                                                parser.SetVariableValue("Me", Convert.ToDouble(GetValue(pin.Type, buffer)));
                                                pin.ValueToShow = String.Format("{0} {1}", String.Format(FormatNET(pin.Digits), parser.Evaluate(pin.Formula)), pin.EU);
                                                
                                            }
                                        }

                                        else
                                            System.Console.WriteLine("Null Buffer");

                                    }
                                    else
                                    {
                                        // A failed read shows ? and keeps the window indices
                                        // unchanged.
                                        pin.ValueToShow = "?";
                                    }
                                }
                            }
                        }
                        // Analog input decode, on the same schedule step as its request.
                        if (toDoSampleSpecial3[k])
                        {
                            // DDCCompact takes this branch only with at least one input. Other
                            // models use the generic branch when i is non-zero.
                            if (plc is DDCCompact && i > 0)
                            {
                                int total_leds = ((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).ADCs.Count;
                                int total_ingressi = ((plc as DDCCompact).Boards.ADCs).Count;

                                // Both results start true, so a part with no channels, which is
                                // never read, does not fail the whole group.
                                bool ret_value_led = true;
                                bool ret_value_ai = true;

                                byte[] buff_led = null;
                               
                                byte[] buff_ai = null;

                                if(total_leds>0)
                                    buff_led = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_AIEUAREA_ADDRESS, total_leds*2  , out ret_value_led);
                                

                                if ((total_ingressi-total_leds) > 0)
                                    buff_ai = debugger.GetData(cocode, (plc as DDCCompact).AIEUAREA_ADDRESS, (total_ingressi - total_leds) * 2, out ret_value_ai);

                                // buffer1 receives the internal part, or the expansion part when
                                // there is no internal one. With both parts, they are joined
                                // internal first. For example, 4 internal and 6 expansion channels
                                // give a 20-byte buffer, and channel 6 is bytes 10..11, the second
                                // expansion channel.
                                if (buff_led != null)
                                    buffer1 = buff_led;

                                if (buff_led == null && buff_ai!=null)
                                    buffer1 = buff_ai;

                                //metti assieme i dati sse buff_led!=null && buff_total!=null
                                if (buff_led != null && buff_ai != null)
                                {
                                    buffer1 = new byte[buff_led.Length + buff_ai.Length];
                                    Array.Copy(buff_led, buffer1, buff_led.Length);
                                    Array.Copy(buff_ai, 0, buffer1, buff_led.Length, buff_ai.Length);

                                }

                                if (ret_value_led && ret_value_ai)
                                {
                                    int k1 = 0;

                                    foreach (ADC adc in m_ADCs)
                                    {
                                        // k1 counts the decoded ADCs and ends the walk once it
                                        // exceeds i.
                                        if (k1 > i)
                                            break;
                                        // The channel number is the text after the first three
                                        // characters of the address, minus one. For example, a
                                        // suffix of 7 gives n1 = 6 and reads bytes 12..13. A
                                        // non-numeric suffix makes Convert.ToInt32 throw.
                                        int n1 = Convert.ToInt32(adc.Address.Substring("AI".Length + 1, adc.Address.Length - "AI".Length - 1)) - 1;
                                    // Only the engineering-unit area is read on DDCCompact, so
                                    // BinValue is set to 0.
                                    adc.EUValue = BitConverter.ToInt16(buffer1, n1 * 2);
                                    adc.BinValue =0;
                                    adc.Result = true;
                                        k1++;
                                    }
                                }
                                else
                                {
                                    foreach (ADC adc in m_ADCs)
                                        adc.Result = false;
                                }


                            }


                            else if (i != 0)
                            {
                                // Other models read binary and engineering-unit values from
                                // parallel areas, two bytes per channel. result holds the outcome
                                // of the second read, and that is the one tested.
                                buffer = debugger.GetData(cocode, plc.AIBINAREA_ADDRESS, i * 2, out result);
                                buffer1 = debugger.GetData(cocode, plc.AIEUAREA_ADDRESS, i * 2, out result);
                                if (result)
                                {
                                    int k1 = 0;

                                    foreach (ADC adc in m_ADCs)
                                    {
                                        if (k1 > i)
                                            break;
                                        int n1 = Convert.ToInt32(adc.Address.Substring("AI".Length + 1, adc.Address.Length - "AI".Length - 1)) - 1;
                                        // EU values are signed 16-bit and binary values unsigned
                                        // 16-bit, both at offset n1 * 2.
                                        adc.EUValue = BitConverter.ToInt16(buffer1, n1 * 2);
                                        adc.BinValue = BitConverter.ToUInt16(buffer, n1 * 2);

                                        adc.Result = true;
                                        k1++;
                                    }
                                }
                                else
                                {
                                    foreach (ADC adc in m_ADCs)
                                        adc.Result = false;
                                }
                            }
                        }


                        // Analog output decode. On DDCCompact the position in m_DACs counts: the
                        // first board's DACs come first and the expansion DACs after.
                        if (resultIDA && toDoSampleSpecial4[k])
                        {
                            if (((plc is DDCCompact)))
                            {
                                // These one-byte arrays are placeholders, replaced by GetData when
                                // their part has channels.
                                byte[] bufferSW = new byte[1];
                                byte[] bufferAO = new byte[1];
                                byte[] bufferAOB = new byte[1];
                                byte[] bufferAOSW = new byte[1];

                                int total_dacs = (((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).DACs.Count);
                                int total = ((plc as DDCCompact).Boards.DACs.Count);

                                if(total_dacs >0)
                                {
                                    buffer = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_AOAREA_ADDRESS, total_dacs * 2, out result);
                                    buffer1 = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_AOBAREA_ADDRESS, total_dacs *2, out result);
                                    bufferSW = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_AOSWAREA_ADDRESS, (total_dacs +7)/ 8, out result);
                                }

                                if ((total - total_dacs) > 0)
                                {
                                    bufferAO = debugger.GetData(cocode, (plc as DDCCompact).AOAREA_ADDRESS, (total- total_dacs) * 2, out result);
                                    bufferAOB = debugger.GetData(cocode, (plc as DDCCompact).AOBAREA_ADDRESS, (total - total_dacs) * 2, out result);
                                    bufferAOSW = debugger.GetData(cocode, (plc as DDCCompact).AOSWAREA_ADDRESS, (total - total_dacs + 7) / 8, out result);
                                }

                                // Each GetData overwrites result, so this test sees the last read
                                // issued, which is the expansion switch read when expansion DACs
                                // exist.
                                if (result)
                                {
                                    int k1 = 0;
                                    for (int n = 0; n< total_dacs; n++)
                                    {
                                        DAC dac = m_DACs[n] as DAC;
                                        
                                        // Values are 16-bit little-endian, with the low byte at k1
                                        // and the high byte at k1+1. For example, bytes 0x10 and
                                        // 0x27 give 10000.
                                        dac.AutoValue = Convert.ToUInt16(buffer[k1] + (buffer[k1 + 1] << 8));
                                        dac.ManualValue = Convert.ToUInt16(buffer1[k1] + (buffer1[k1 + 1] << 8));
                                        // k1/2 is the DAC index, and its switch bit is that index
                                        // mod 8 in switch byte 0. A clear bit means automatic.
                                        int j = (k1>>1) % 8;
                                        dac.Auto = (bufferSW[0] & (1 << j)) == 0;
                                        dac.Result = true;
                                        k1 += 2;
                                    }

                                    //ora quelle collegate alle schede di espansione
                                    k1 = 0;
                                    // Expansion DACs restart k1 at 0 because their areas begin
                                    // with their first channel.
                                    for (int n = total_dacs; n < total; n++)
                                        {
                                            DAC dac = m_DACs[n] as DAC;

                                            dac.AutoValue = Convert.ToUInt16(bufferAO[k1] + (bufferAO[k1 + 1] << 8));
                                            dac.ManualValue = Convert.ToUInt16(bufferAOB[k1] + (bufferAOB[k1 + 1] << 8));
                                            int j = (k1 >> 1) % 8;
                                            dac.Auto = (bufferAOSW[0] & (1 << j)) == 0;
                                            dac.Result = true;
                                            k1 += 2;
                                        }
                                    }
                                else
                                {
                                    foreach (DAC dac in m_DACs)
                                        dac.Result = false;
                                }

                               
                            }





                            else   if (plc is StandAlonePLC)
                        {
                            // StandAlonePLC walks m_DACs in order, two bytes per DAC, and takes
                            // switch bits from the single switch byte.
                            buffer = new byte[1];
                            buffer1 = new byte[1];
                            byte[] buffer2 = new byte[1];

                            buffer = debugger.GetData(cocode, plc.AOAREA_ADDRESS, plc.Boards.DACs.Count * 2, out result);
                            buffer1 = debugger.GetData(cocode, plc.AOBAREA_ADDRESS, plc.Boards.DACs.Count * 2, out result);
                            buffer2 = debugger.GetData(cocode, plc.AOSWAREA_ADDRESS, 1, out result);
                            if (result)
                            {
                                int k1 = 0;
                                foreach (DAC dac in m_DACs)
                                {
                                    dac.AutoValue = Convert.ToUInt16(buffer[k1] + (buffer[k1 + 1] << 8));
                                    dac.ManualValue = Convert.ToUInt16(buffer1[k1] + (buffer1[k1 + 1] << 8));
                                    int j = (k1 >> 1) % 8;
                                    int o = (k1 >> 1) / 8;
                                    dac.Auto = (buffer2[0] & (1 << j)) == 0;
                                    dac.Result = true;
                                    k1 += 2;
                                }
                            }
                            else
                            {
                                foreach (DAC dac in m_DACs)
                                    dac.Result = false;
                            }
                        }
                        else if (plc is DDCWce)
                        {
                            // DDCWce walks m_DACs in order, with eight switch bytes: byte o =
                            // index / 8, bit j = index % 8.
                            buffer = new byte[1];
                            buffer1 = new byte[1];
                            byte[] buffer2 = new Byte[8];

                            buffer = debugger.GetData(cocode, plc.AOAREA_ADDRESS, plc.Boards.DACs.Count * 2, out result);
                            buffer1 = debugger.GetData(cocode, plc.AOBAREA_ADDRESS, plc.Boards.DACs.Count * 2, out result);
                            buffer2 = debugger.GetData(cocode, plc.AOSWAREA_ADDRESS, 8, out result);
                            if (result)
                            {
                                int k1 = 0;
                                foreach (DAC dac in m_DACs)
                                {
                                    dac.AutoValue = Convert.ToUInt16(buffer[k1] + (buffer[k1 + 1] << 8));
                                    dac.ManualValue = Convert.ToUInt16(buffer1[k1] + (buffer1[k1 + 1] << 8));
                                    int j = (k1 >> 1) % 8;
                                    int o = (k1 >> 1) / 8;
                                    // For example, DAC index 9 (k1 = 18) uses bit 1 of switch byte
                                    // 1, and a clear bit means automatic.
                                    dac.Auto = (buffer2[o] & (1 << j)) == 0;
                                    dac.Result = true;
                                    k1 += 2;
                                }
                            }
                            else
                            {
                                foreach (DAC dac in m_DACs)
                                    dac.Result = false;
                            }
                        }
                        else
                        {
                            // Other models place analog values first, two bytes per output for
                            // MaxAO outputs, and then digital bits. AOAREA carries 3 extra bytes
                            // of automatic digital values. AOBAREA carries 3 bytes of manual
                            // digital values followed by 3 bytes of switch bits.
                            buffer = new byte[1];
                            buffer1 = new byte[1];
                            buffer = debugger.GetData(cocode, plc.AOAREA_ADDRESS, plc.MaxAO * 2 + 3, out result);
                            buffer1 = debugger.GetData(cocode, plc.AOBAREA_ADDRESS, plc.MaxAO * 2 + 6, out result);
                            if (result)
                            {
                                foreach (DAC dac in m_DACs)
                                {
                                    int k1;
                                    if (!dac.Digital)
                                    {
                                        // The byte offset comes from the address number: analog
                                        // outputs skip three characters, digital ones four, and k1
                                        // = 2 * number - 2. For example, number 5 gives offset 8
                                        // and bit 4 of byte 0 in each digital block.
                                        k1 = 2 * Convert.ToInt32(dac.Address.Substring("AO".Length + 1, dac.Address.Length - "AO".Length - 1)) - 2;
                                    }
                                    else
                                    {
                                        k1 = 2 * Convert.ToInt32(dac.Address.Substring("AOD".Length + 1, dac.Address.Length - "AOD".Length - 1)) - 2;
                                    }
                                    dac.AutoValue = Convert.ToUInt16(buffer[k1] + (buffer[k1 + 1] << 8));
                                    dac.ManualValue = Convert.ToUInt16(buffer1[k1] + (buffer1[k1 + 1] << 8));
                                    int j = (k1 >> 1) % 8;
                                    int o = (k1 >> 1) / 8;
                                    // The digital and switch bits use the same index as the analog
                                    // slot, so each output gets both its analog values and its
                                    // digital bits decoded. Auto is true when its switch bit is
                                    // clear.
                                    dac.AutoDigitalValue = (buffer[plc.MaxAO * 2 + o] & (1 << j)) != 0;
                                    dac.ManualDigitalValue = (buffer1[plc.MaxAO * 2 + o] & (1 << j)) != 0;
                                    dac.Auto = (buffer1[plc.MaxAO * 2 + 3 + o] & (1 << j)) == 0;
                                    dac.Result = true;
                                }
                            }
                            else
                            {
                                foreach (DAC dac in m_DACs)
                                    dac.Result = false;
                            }
                        }
                    }

                    // Digital output decode, on the same schedule step as its request.
                    if (resultODA && toDoSampleSpecial2[k])
                    {
                        if ((plc is DDCCompact))
                        {


                            // The internal board's outputs are the first total_dos entries of
                            // m_DOs, and the rest belong to expansion boards.
                            int total_dos = (plc as DDCCompact).GetInternalBoard().DOs.Count;
                            buffer = new byte[1];
                            buffer1 = new byte[1]; 
                            buffer = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_DOAREA_ADDRESS, 1, out result);
                            buffer1 = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_DOSWAREA_ADDRESS, 2, out result);
                            if (result)
                            {

                                for (int j = 0; j < total_dos; j++)
                                {
                                    string Address;

                                    Address = (m_DOs[j] as DO).Address;
                                    string s1 = Address.Substring("DO".Length + 1, Address.Length - "DO".Length - 1);
                                    int n = Convert.ToInt32(s1)-1;
                                    // Output number n, taken from the text after the first three
                                    // address characters minus one, is bit n%8 of byte n/8 of the
                                    // output image. The switch area holds two bytes per group of
                                    // eight: the even one with the switch bit (clear means
                                    // automatic) and the odd one with the manual value. For
                                    // example, number 10 gives n = 9, bit 1 of image byte 1,
                                    // switch byte 2 and manual byte 3.
                                    int k1 = n % 8;
                                    int o = n / 8;
                                    (m_DOs[j] as DO).AutoValue = ((buffer[o] & (1 << k1)) != 0);
                                    (m_DOs[j] as DO).ManualValue = ((buffer1[o*2+1] & (1 << k1)) != 0);
                                    (m_DOs[j] as DO).Auto = (buffer1[o*2] & (1 << k1)) == 0;
                                    (m_DOs[j] as DO).Result = true;
                                }
                            }

                            // Expansion outputs use the 4-byte image and 8-byte switch area queued
                            // earlier. A failed read here marks every output failed, internal ones
                            // included.
                            buffer = debugger.GetData(cocode, (plc as DDCCompact).DOAREA_ADDRESS, 4, out result);
                            buffer1 = debugger.GetData(cocode, (plc as DDCCompact).DOSWAREA_ADDRESS, 8, out result);
                            if (result)
                            {

                                for (int j = total_dos; j< m_DOs.Count; j++)
                                {
                                    string Address;

                                    Address = (m_DOs[j] as DO).Address;
                                    string s1 = Address.Substring("DO".Length + 1, Address.Length - "DO".Length - 1);
                                    // Expansion numbering continues after the internal outputs, so
                                    // total_dos is subtracted. For example, with 8 internal
                                    // outputs, number 11 gives n = 2, bit 2 of byte 0.
                                    int n = Convert.ToInt32(s1) - 1-total_dos;

                                    int k1 = n % 8;
                                    int o = n / 8;
                                    (m_DOs[j] as DO).AutoValue = ((buffer[o] & (1 << k1)) != 0);
                                    (m_DOs[j] as DO).ManualValue = ((buffer1[o * 2 + 1] & (1 << k1)) != 0);
                                    (m_DOs[j] as DO).Auto = (buffer1[o * 2] & (1 << k1)) == 0;
                                    (m_DOs[j] as DO).Result = true;
                                }
                            }
                            else
                            {
                                foreach (DO doel in m_DOs)
                                    doel.Result = false;
                            }
                        }

                        else if (plc is StandAlonePLC)
                        {
                            buffer = new byte[1];
                            buffer1 = new byte[1];

                            // StandAlonePLC outputs are decoded by their position in m_DOs, not by
                            // address.
                            buffer = debugger.GetData(cocode, plc.DOAREA_ADDRESS, plc.Boards.DOs.Count % 8 + 1, out result);
                            buffer1 = debugger.GetData(cocode, plc.DOBAREA_ADDRESS, plc.MaxDO / 8 + plc.Boards.DOs.Count % 8 + 1, out result);
                            if (result)
                            {
                                int k1 = 0;
                                foreach (DO doel in m_DOs)
                                {
                                    // Position k1 maps to bit k1%8 of byte k1/8. The manual value
                                    // is in that byte of DOBAREA, and the switch bit is MaxDO/8
                                    // bytes further on, clear meaning automatic. For example, with
                                    // MaxDO 16, position 10 is bit 2 of byte 1, and its switch is
                                    // bit 2 of byte 3.
                                    int j = k1 % 8;
                                    int i1 = k1 / 8;

                                    doel.AutoValue = ((buffer[i1] & (1 << j)) != 0);
                                    doel.ManualValue = ((buffer1[i1] & (1 << j)) != 0);
                                    doel.Auto = (buffer1[plc.MaxDO / 8 + i1] & (1 << j)) == 0;
                                    doel.Result = true;
                                    k1++;
                                }
                            }
                            else
                            {
                                foreach (DO doel in m_DOs)
                                    doel.Result = false;
                            }
                        }

                        else
                        {
                            buffer = new byte[1];
                            buffer1 = new byte[1];

                            // Other models read MaxDO/8 bytes of output image and twice that of
                            // the second area: manual values in the first half and switch bits in
                            // the second, placed by address number.
                            buffer = debugger.GetData(cocode, plc.DOAREA_ADDRESS, plc.MaxDO / 8, out result);
                            buffer1 = debugger.GetData(cocode, plc.DOBAREA_ADDRESS, 2 * plc.MaxDO / 8, out result);
                            if (result)
                            {
                                foreach (DO doel in m_DOs)
                                {
                                    string Address;

                                    Address = doel.Address;
                                    string s1 = Address.Substring("DO".Length + 1, Address.Length - "DO".Length - 1);
                                    int n = Convert.ToInt32(s1) - 1;
                                    int k1 = n % 8;
                                    int o = n / 8;


                                    doel.AutoValue = ((buffer[o] & (1 << k1)) != 0);
                                    doel.ManualValue = ((buffer1[o] & (1 << k1)) != 0);
                                    doel.Auto = (buffer1[plc.MaxDO / 8 + o] & (1 << k1)) == 0;
                                    doel.Result = true;
                                }
                            }
                            else
                            {
                                foreach (DO doel in m_DOs)
                                    doel.Result = false;
                            }
                        }

                    }
  
                    // Digital input decode, on the same schedule step as its request.
                    if (resultIDA_DDCCompact && toDoSampleSpecial[k])
                    {
                     
                        if (plc is DDCCompact)
                        {
                            int total_dis = (plc as DDCCompact).GetInternalBoard().DIs.Count;
                            // Internal inputs come first in m_DIs and are numbered from the
                            // address text after three characters. For example, number 12 is bit 3
                            // of byte 1.
                            buffer = debugger.GetData(cocode, (plc as DDCCompact).INTERNAL_DIAREA_ADDRESS, 2, out result);
                            if (result)
                            {

                                for (int j = 0; j < total_dis; j++)
                                {
                                    DI doel = m_DIs[j] as DI;

                                    string Address;

                                    Address = (m_DIs[j] as DI).Address;
                                    string s1 = Address.Substring("DI".Length + 1, Address.Length - "DI".Length - 1);
                                    int n = Convert.ToInt32(s1) - 1 ;

                                    int k1 = n % 8;
                                    int o = n / 8;
                                    doel.Value = ((buffer[o] & (1 << k1)) != 0);
                                    doel.Result = true;
                                }
                            }

                            // Expansion inputs use the 5-byte area, and their numbers continue
                            // after the internal inputs. For example, with 16 internal inputs,
                            // number 18 gives bit 1 of byte 0. A failure here marks every input
                            // failed.
                            buffer = debugger.GetData(cocode, (plc as DDCCompact).DIAREA_ADDRESS, 5, out result);
                            if (result)
                            {

                                for (int j = total_dis; j < m_DIs.Count; j++)
                                {
                                    DI doel = m_DIs[j] as DI;
                                    string Address = (m_DIs[j] as DI).Address;
                                    string s1 = Address.Substring("DI".Length + 1, Address.Length - "DI".Length - 1);
                                    int n = Convert.ToInt32(s1) - 1  - total_dis;

                                    int k1 = n % 8;
                                    int o = n / 8;
                                    doel.Value = ((buffer[o] & (1 << k1)) != 0);
                                    doel.Result = true;
                                }
                            }
                            else
                            {
                                foreach (DI doel in m_DIs)
                                    doel.Result = false;
                            }
                        }
                        else
                        {
                            buffer = new byte[1];
                            // Other models map each input by its address number into MaxDI/8
                            // bytes.
                            buffer = debugger.GetData(cocode, plc.DIAREA_ADDRESS, plc.MaxDI / 8, out result);
                            if (result)
                            {
                                foreach (DI doel in m_DIs)
                                {
                                    int n;

                                    string Address;

                                    Address = doel.Address;
                                    string s1 = Address.Substring("DI".Length + 1, Address.Length - "DI".Length - 1);
                                    n = Convert.ToInt32(s1) -1 ;

                                    int k1 = n % 8;
                                    int o = n / 8;
                                    doel.Value = ((buffer[o] & (1 << k1)) != 0);
                                    doel.Result = true;
                                }
                            }
                            else
                            {
                                foreach (DI doel in m_DIs)
                                    doel.Result = false;
                            }
                        }
                    }
                    // Run state comes from the program-start byte read when k is 0 or 5.
                    // DDCCompact gets it from GetRunState, and other models test bit
                    // PROGRAM_START_BIT. Debugging is set once the read succeeds.
                    if (k%5 ==0)
                    {
                        buffer1 = debugger.GetData(cocode, plc.PROGRAM_START_ADDRESS, 1, out result);

                        if (result)
                        {
                            plc.Debugging = true;
                            if (plc is DDCCompact)
                                plc.Run = plc.GetRunState();
                            else if ((buffer1[0] & (1 << plc.PROGRAM_START_BIT)) != 0)
                                plc.Run = true;
                            else
                                plc.Run = false;

                        }
                               
                    }
                    // Diagnostic decode under the same condition as its request, so the edge flag
                    // triggers both on the same pass.
                    if (diagnosticupdatecurrentlocaldebug && (toDoSampleVeryRare[k] || currentdiagnosticupdate))
                    {
                        if (plc is StandAlonePLC)
                        {
                            byte[] buffer2;
                            buffer = new byte[1];
                            buffer1 = new byte[1];
                            buffer2 = new byte[1];

                            // StandAlonePLC clock: 7 bytes decoded through GetClock, or MinValue
                            // on failure.
                            byte[] bufferclock = debugger.GetData(cocode, 0x8000E0, 7, out result);
                            if (result)
                            {
                                m_currentdate = plc.GetClock(bufferclock);
                            }
                            else
                            {
                                m_currentdate = DateTime.MinValue;
                            }

                            // The message list is cleared only when the diagnostic read succeeds,
                            // so after a failure the previous messages remain.
                            buffer2 = debugger.GetData(cocode, plc.DIAGNOSTIC_ADDRESS, 3, out result);
                            if (result)
                            {
                                plc.DiagnosticCorrectUpdate = result;
                                m_diagnostics.Clear();

                                // Each set bit adds an alarm tagged with its byte and bit. For
                                // example, bit 0x08 of byte 1 is tagged [D2.3]. Bit 0x10 of byte 0
                                // has no message.
                                if ((buffer2[0] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Scheda Corrotta [D1.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[0] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Schedulatore Corrotta [D1.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[0] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Elenco Programmi Corrotta [D1.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[0] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Programmi Corrotta [D1.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[0] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Primo elemento Buffer di lavoro di backup non caricato in Memoria [D1.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[0] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Protocollo di Comunicazione Corrotta [D1.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[0] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Porta Comunicazione Corrotta [D1.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Timeout Ciclo PLC [D2.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Ingressi Digitali Corrotta [D2.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Uscite Digitali Corrotta [D2.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Ingressi Analogici Corrotta [D2.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione Uscite Analogiche Corrotta [D2.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Tabella Correzioni Ingressi Analogici Corrotta [D2.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Tabella Ingegnerizzatori Ingressi Analogici Corrotta [D2.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[1] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Tabella Correzioni Uscite Analogiche Corrotta [D2.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[2] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Modulo di Programma ON/OFF ha dei dati corrotti [D3.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[2] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Tempi di corsa di un convertitore a 3 punti corrotto [D3.1]", DiagnosticMessage.Categories.ALARM));
                                // This bit is reported when it is clear, and only if the first
                                // board reports an RTC chip.
                                if ((buffer2[2] & 0x04) == 0 && (plc.Boards.boardslist[0] as BoardBase).RTCChipExists == true)
                                    m_diagnostics.Add(new DiagnosticMessage("Problemi sul chip RTC [D3.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[2] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Modulo di Mux Demux variabili minori di 2 [D3.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[2] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore lettura buffer setpoints [D3.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer2[2] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore funzione CallIO dati non integri [D3.5]", DiagnosticMessage.Categories.ALARM));
                            }
                        }
                        else if ((plc is DDCCompact))
                        {
                            // Read length by role: 10 bytes standalone, 12 slave, 17 otherwise.
                            // The raw bytes are kept in DiagnoticBuffer, and
                            // DDCCompact.GetDiagnosticMessages builds the message list.
                            buffer = new byte[1];
                            if ((plc as DDCCompact).IsStandAlone())
                                buffer = debugger.GetData(cocode, 0xFF000E, 10, out result);
                            else if ((plc as DDCCompact).IsSlave())
                                buffer = debugger.GetData(cocode, 0xFF000E, 12, out result);
                            else
                                buffer = debugger.GetData(cocode, 0xFF000E, 17, out result);

                            if (result)
                            {
                                plc.DiagnosticCorrectUpdate = result;
                                (plc as DDCCompact).DiagnoticBuffer = buffer;
                                m_diagnostics.Clear();
                                List<DiagnosticMessage> msg = DDCCompact.GetDiagnosticMessages(plc as DDCCompact,null, buffer);
                                foreach (DiagnosticMessage message in msg)
                                {
                                    m_diagnostics.Add(message);

                                }

                            }

                            // DDCCompact clock: 8 bytes decoded through GetClock, or MinValue on
                            // failure.
                            byte[] buffer2 = debugger.GetData(cocode, 792, 8, out result);
                            if (result)
                            {
                                m_currentdate = plc.GetClock(buffer2);
                            }
                            else
                            {
                                m_currentdate = DateTime.MinValue;

                            }



                        }
                        else if ((plc is DDCWce))
                        {
                            // DDCWce: a 16-byte clock through GetClock16, then 8 diagnostic bytes
                            // whose set bits each add a message. Bits in byte 4 are warnings and
                            // the rest are alarms.
                            buffer = new byte[16];
                            buffer1 = new byte[8];


                            buffer = debugger.GetData(cocode, (plc as DDCWce).ADDRESS_CLOCK, 16, out result);
                            if (result)
                            {
                                m_currentdate = plc.GetClock16(buffer);
                            }
                            else
                            {
                                m_currentdate = DateTime.MinValue;
                            }
                            buffer = debugger.GetData(cocode, plc.DIAGNOSTIC_ADDRESS, 8, out result);
                            if (result)
                            {
                                plc.DiagnosticCorrectUpdate = result;
                                m_diagnostics.Clear();
                                if ((buffer[0] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("E' stato impossibile caricare all'avvio il file della ROM.[D1.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("E' stato impossibile caricare all'avvio il file di backup della ROM.[D1.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("E' stato impossibile caricare all'avvio il file della RAM non volatile.[D1.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("E' stato impossibile caricare all'avvio il file di backup della RAM non volatile.[D1.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Non è stato impossibile salvare la RAM non volatile.[D1.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Non è stato impossibile salvare la ROM.[D1.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Ciclo PLC oltre soglia.[D1.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Programi oltre il ciclo PLC.[D1.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Tabella di lancio dei programmi dello Scheduler corrotta.[D2.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione ingressi analogici corrotta.[D2.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione runtime corrotta caricata quella di default.[D2.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Almeno un programma con configurazione non corretta.[D2.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione messaggi bus I/O errata.[D2.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Almeno un programma con un errore generico a runtime.[D2.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Configurazione messaggi seriali di IO corrotta.[D2.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nel trasferimento degli outputs.[D3.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nel trasferimento degli inputs.[D3.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nell'inizializazione del gestore di IO.[D3.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nel trasferimento degli outputs Remoti.[D3.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nel trasferimento degli inputs Remoti.[D3.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nell'inizializazione del gestore di IO Remoti.[D3.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore nell'inizializazione del gestore ADS Beckhoff.[D3.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Errore l'orologio calendario è fermo.[D3.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[3] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Scheda di espansione mancante.[D3.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[3] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Almeno una scheda di espansione ha un errore nella configurazione.[D3.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[3] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Scheda di espansione con problema di diagnostica interno.[D3.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[4] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Attenzione aggiornamento I/O fuori ciclo PLC, allungare ciclo PLC o modificare aggiornamento I/O.[W1.0]", DiagnosticMessage.Categories.WARNING));
                                if ((buffer[4] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Scheda di espansione con problema di diagnostica interno.[W1.1]", DiagnosticMessage.Categories.WARNING));
                                if ((buffer[4] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("Almeno un programma con dati di ingresso non validi.[W1.2]", DiagnosticMessage.Categories.WARNING));
                            }

                            // Backup diagnostics are appended with a (BK) prefix without clearing.
                            // They join the list built above, or the previous list if the main
                            // read failed.
                            buffer = debugger.GetData(cocode, plc.BKDIAGNOSTICSTART_ADDRESS, 6, out result);
                            if (result)
                            {
                                plc.DiagnosticCorrectUpdate = result;
                                if ((buffer[0] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) E' stato impossibile caricare all'avvio il file della ROM.[D1.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) E' stato impossibile caricare all'avvio il file di backup della ROM.[D1.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) E' stato impossibile caricare all'avvio il file della RAM non volatile.[D1.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) E' stato impossibile caricare all'avvio il file di backup della RAM non volatile.[D1.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Non è stato impossibile salvare la RAM non volatile.[D1.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Non è stato impossibile salvare la ROM.[D1.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Ciclo PLC oltre soglia.[D1.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[0] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Programi oltre il ciclo PLC.[D1.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Tabella di lancio dei programmi dello Scheduler corrotta.[D2.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Configurazione ingressi analogici corrotta.[D2.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Configurazione runtime corrotta caricata quella di default.[D2.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Almeno un programma con configurazione non corretta.[D2.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Almeno un programma con dati di ingresso non validi.[D2.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[1] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Configurazione messaggi bus I/O errata.[D2.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nel trasferimento degli outputs.[D3.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nel trasferimento degli inputs.[D3.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x04) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nell'inizializazione del gestore di IO.[D3.2]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x08) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nel trasferimento degli outputs Remoti.[D3.3]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x10) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nel trasferimento degli inputs Remoti.[D3.4]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x20) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nell'inizializazione del gestore di IO Remoti.[D3.5]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x40) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore nell'inizializazione del gestore ADS Beckhoff.[D3.6]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[2] & 0x80) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Errore l'orologio calendario è fermo.[D3.7]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[3] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Scheda di espansione mancante.[D3.0]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[3] & 0x02) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Almeno una scheda di espansione ha un errore nella configurazione.[D3.1]", DiagnosticMessage.Categories.ALARM));
                                if ((buffer[4] & 0x01) != 0)
                                    m_diagnostics.Add(new DiagnosticMessage("(BK) Attenzione aggiornamento I/O fuori ciclo PLC, allungare ciclo PLC o modificare aggiornamento I/O.[W1.0]", DiagnosticMessage.Categories.WARNING));
                            }
                            // The raw task-state bytes are stored on the PLC, or null when the
                            // read fails.
                            buffer = debugger.GetData(cocode, (plc as DDCWce).ADDRESS_TASKSTATE, 94, out result);
                            if (result)
                            {
                                (plc as DDCWce).DebugTaskState = buffer;

                            }
                            else
                            {
                                (plc as DDCWce).DebugTaskState = null;
                            }


                        }
                        else
                        {
                            // Other models read the slot status block, then diagnostics, run
                            // state, clock, run and stop times, and a quality value, each read
                            // handled on its own.
                            buffer = new byte[7];
                            buffer1 = new byte[4];
                            byte[] buffer2 = new byte[8];
                            byte[] buffer3 = new byte[3];
                            byte[] buffer4 = new byte[6];
                            byte[] buffer5 = new byte[12];



                            // 14 bytes: bytes 0..5 hold one bit per I2C message and bytes 7..12
                            // one bit per RS485 message.
                            buffer = debugger.GetData(cocode, 0x02F532, 14, out result);
                            if (result)
                            {
                                // All slot flags are cleared first, so a slot ends up flagged only
                                // if one of its messages has a clear bit in this read.
                                for (int slot = 0; slot < SlotStatus.Length; slot++)
                                {
                                    SlotStatus[slot] = false;
                                    RemoteSlotStatus[slot] = false;
                                }
                                // j walks bits 0x01..0x80 of byte i1 while k1 counts messages, so
                                // for example message 10 is bit 2 (j = 4) of byte 1. The walk
                                // stops after plc.I2CMessages messages or after six bytes, 48
                                // messages.
                                int j = 1;
                                int i1 = 0;
                                int k1 = 0;
                                while (i1 < 6)
                                {
                                    if (k1 >= plc.I2CMessages)
                                        break;
                                    // A clear bit flags the slot of every bus board whose
                                    // I2CMessages list contains that message number.
                                    if ((buffer[i1] & j) != j)
                                    {
                                        foreach (Board board in plc.Boards)
                                        {
                                            if (board.BusBoard && board.I2CMessages.Contains(k1))
                                                SlotStatus[board.Slot] = true;
                                        }
                                    }
                                    k1++;
                                    j <<= 1;
                                    if (j == 0x100)
                                    {
                                        j = 1;
                                        i1++;
                                    }
                                }
                                // The same walk runs over bytes 7..12 for RS485 messages, flagging
                                // RemoteSlotStatus at each remote board's RemoteSlot.
                                j = 1;
                                i1 = 0;
                                k1 = 0;
                                while (i1 < 6)
                                {
                                    if (k1 >= plc.RS485CMessages)
                                        break;
                                    if ((buffer[7 + i1] & j) != j)
                                    {
                                        foreach (Board board in plc.Boards)
                                        {
                                            if (board.BusRemoteBoard && board.RS485Messages.Contains(k1))
                                                RemoteSlotStatus[board.RemoteSlot] = true;
                                        }
                                    }
                                    k1++;
                                    j <<= 1;
                                    if (j == 0x100)
                                    {
                                        j = 1;
                                        i1++;
                                    }
                                }
                            }


                            // Current diagnostics are 3 bytes. The backup block is 6 bytes: bytes
                            // 0..2 go to Resets, WDTResets and WDTResetProgramCode, and bytes 3..5
                            // hold stored diagnostics. result comes from the backup read, the
                            // second of the two.
                            buffer2 = debugger.GetData(cocode, plc.DIAGNOSTIC_ADDRESS, 3, out result);
                            buffer3 = debugger.GetData(cocode, plc.BKDIAGNOSTICSTART_ADDRESS, 6, out result);
                            plc.DiagnosticCorrectUpdate = result;
                            if (result)
                            {
                                // Bit 4 of byte 0 is cleared in both blocks. The current block is
                                // then reversed whole, so that bit becomes group 3 bit 4, and
                                // DIAGNOSTIC03_04 never shows as current.
                                buffer2[0] &= 0xEF;
                                buffer3[0] &= 0xEF;
                                m_diagnostics.Clear();
                                // Reversal puts the last byte first: current bytes [a, b, c]
                                // become [c, b, a]. Only bytes 3..5 of the backup block are
                                // reversed, which leaves the counters in place.
                                Array.Reverse(buffer2);
                                Array.Reverse(buffer3, 3, 3);

                                // Every group and bit is categorised as ALARM.
                                DiagnosticMessage.Categories[,] categories = new DiagnosticMessage.Categories[3, 8];
                                for (int group = 0; group < 3; group++)
                                {
                                    for (int j = 0; j < 8; j++)
                                    {
                                        categories[group, j] = DiagnosticMessage.Categories.ALARM;
                                    }
                                }
                                // Groups 1..3 and bits 0..7 pair each current bit with its stored
                                // bit. Both set adds a (MEM & BK) message, current only adds the
                                // plain text, and stored only adds a (BK) message.
                                for (int group = 1; group <= 3; group++)
                                {
                                    for (int j = 0; j < 8; j++)
                                    {
                                        //gruppo di diagnostica corrente attivo
                                        if ((buffer2[group - 1] & (1 << j)) != 0)
                                        {
                                            // The resource key is built from group and bit, two
                                            // hex digits each. For example, group 2 bit 5 gives
                                            // DIAGNOSTIC02_05.
                                            string text = String.Format("DIAGNOSTIC{0:X2}_{1:X2}", group, j);
                                            //pin di diagnostica corrente attivo
                                            if ((buffer3[group - 1 + 3] & (1 << j)) != 0)
                                            {
                                                //aggiunta diagnostica corrente e memorizzata
                                                m_diagnostics.Add(new DiagnosticMessage("(MEM & BK) " + App.Resources.GetString(text), categories[group - 1, j]));
                                            }
                                            else
                                            {
                                                //aggiunta diagnostica corrente
                                                m_diagnostics.Add(new DiagnosticMessage(App.Resources.GetString(text), categories[group - 1, j]));
                                            }
                                        }
                                        else
                                        {
                                            //pin di diagnostica corrente attivo(diagnostica memorizzata)
                                            if ((buffer3[group - 1 + 3] & (1 << j)) != 0)
                                            {
                                                string text = String.Format("DIAGNOSTIC{0:X2}_{1:X2}", group, j);
                                                //aggiunta diagnostica memorizzata
                                                m_diagnostics.Add(new DiagnosticMessage("(BK) " + App.Resources.GetString(text), categories[group - 1, j]));
                                            }
                                        }
                                    }
                                }

                                // The reversed bytes are packed into a 32-bit value with a zero
                                // top byte. With little-endian BitConverter, reversed current
                                // bytes [0x01, 0x00, 0x80] give a Diagnostic of 0x00800001.
                                byte[] diagnosticbuffer = new byte[4];
                                diagnosticbuffer[0] = buffer2[0];
                                diagnosticbuffer[1] = buffer2[1];
                                diagnosticbuffer[2] = buffer2[2];
                                diagnosticbuffer[3] = 0;
                                plc.Diagnostic = BitConverter.ToUInt32(diagnosticbuffer, 0);
                                diagnosticbuffer[0] = buffer3[3];
                                diagnosticbuffer[1] = buffer3[4];
                                diagnosticbuffer[2] = buffer3[5];
                                diagnosticbuffer[3] = 0;
                                plc.BackupDiagnostic = BitConverter.ToUInt32(diagnosticbuffer, 0);
                                // On the first diagnostic read, the watchdog counter and the
                                // program code become the baseline.
                                if (plc.FirstDebugTime)
                                {
                                    plc.FirstDebugTime = false;
                                    plc.WDTResets = buffer3[1];
                                    plc.WDTResetProgramCode = buffer3[2];
                                }

                                plc.Resets = buffer3[0];
                                // A watchdog counter that differs from the baseline adds an alarm
                                // with the new count and moves the baseline, so each change is
                                // reported once.
                                if (buffer3[1] != plc.WDTResets)
                                {
                                    m_diagnostics.Add(new DiagnosticMessage(String.Format(App.Resources.GetString("DIAGNOSTIC_PLCRESET"), (int)buffer3[1]), DiagnosticMessage.Categories.ALARM));
                                    plc.WDTResets = buffer3[1];
                                }
                                if (buffer3[1] != plc.WDTResets)
                                    m_diagnostics.Add(new DiagnosticMessage(String.Format(App.Resources.GetString("DIAGNOSTIC_PLCWDTRESET"), (int)buffer3[1]), DiagnosticMessage.Categories.ALARM));
                            }
                            // An empty list gets a None entry, whether or not the reads succeeded.
                            if (m_diagnostics.Count == 0)
                            {
                                m_diagnostics.Add(new DiagnosticMessage("None", DiagnosticMessage.Categories.NONE));
                            }

                            // Run state is also read here on diagnostic passes, and a failed read
                            // sets Run false.
                            buffer3 = debugger.GetData(cocode, plc.PROGRAM_START_ADDRESS, 1, out result);
                            if (result)
                            {
                                if ((buffer3[0] & (1 << plc.PROGRAM_START_BIT)) != 0)
                                    plc.Run = true;
                                else
                                    plc.Run = false;
                            }
                            else
                            {
                                plc.Run = false;
                            }
                            // Clock: 8 bytes decoded through GetClock, or MinValue on failure.
                            buffer4 = debugger.GetData(cocode, 0x8000E0, 8, out result);
                            if (result)
                            {
                                m_currentdate = plc.GetClock(buffer4);
                            }
                            else
                            {
                                m_currentdate = DateTime.MinValue;
                            }
                            // Run and stop times are six bytes each, byte 0 first: seconds,
                            // minutes, hours, day, month, and years since 2000. Out-of-range
                            // values make the DateTime constructor throw, which is caught and
                            // stored as MinValue.
                            buffer4 = debugger.GetData(cocode, 721244, 6, out result);
                            if (result)
                            {
                                try
                                {
                                    m_rundatetime = new DateTime(2000 + buffer4[5], buffer4[4], buffer4[3], buffer4[2], buffer4[1], buffer4[0]);
                                }
                                catch
                                {
                                    m_rundatetime = DateTime.MinValue;
                                }
                            }
                            else
                            {
                                m_rundatetime = DateTime.MinValue;
                            }

                            buffer4 = debugger.GetData(cocode, 721250, 6, out result);
                            if (result)
                            {
                                try
                                {
                                    m_stopdatetime = new DateTime(2000 + buffer4[5], buffer4[4], buffer4[3], buffer4[2], buffer4[1], buffer4[0]);
                                }
                                catch
                                {
                                    m_stopdatetime = DateTime.MinValue;
                                }
                            }
                            else
                            {
                                m_stopdatetime = DateTime.MinValue;
                            }

                            // Three bytes decoded as type A_2 through GetValue, or 0 on failure.
                            buffer5 = debugger.GetData(cocode, 0x02F40C, 3, out result);
                            if (result)
                            {
                                m_rtosquality1 = Convert.ToDouble(GetValue(RalroVio.Controls.Pin.Types.A_2, buffer5));
                            }
                            else
                            {
                                m_rtosquality1 = 0.0;
                            }

                        }
                    }
                        
                        // Power decode, under the same condition as its request.
                        if ((powerupdatecurrentlocaldebug && toDoSampleVeryVeryVeryRare[k]) && (m_samplen % 1) == 0)
                        {
                            // Record layout: bytes 0..5 are the power-on time, byte 6 the event
                            // type, and bytes 7..12 the power-down time. Each time is stored
                            // seconds first, with years since 2000 in its last byte.
                            buffer1 = debugger.GetData(cocode, 0xC0380 + 13 * m_powersample, 13, out result);
                            if (result)
                            {
                                try
                                {
                                    ((PowerEvent)plc.Power[m_powersample]).PowerON = new DateTime(2000 + buffer1[5], buffer1[4], buffer1[3], buffer1[2], buffer1[1], buffer1[0]);
                                }
                                catch
                                {
                                    ((PowerEvent)plc.Power[m_powersample]).PowerON = DateTime.MinValue;
                                }
                                try
                                {
                                    ((PowerEvent)plc.Power[m_powersample]).PowerDOWN = new DateTime(2000 + buffer1[12], buffer1[11], buffer1[10], buffer1[9], buffer1[8], buffer1[7]);
                                }
                                catch
                                {
                                    ((PowerEvent)plc.Power[m_powersample]).PowerDOWN = DateTime.MinValue;
                                }
                                ((PowerEvent)plc.Power[m_powersample]).Type = (PowerEvent.EventType)buffer1[6];
                                // One successful record read marks every power entry valid.
                                foreach (PowerEvent pe in plc.Power)
                                    pe.Result = true;

                                // m_powersample moves to the next record only after a successful
                                // read, cycling 0..4. A failed read marks every entry invalid, and
                                // the same record is retried next time.
                                m_powersample++;
                                if (m_powersample == 5)
                                    m_powersample = 0;

                            }
                            else
                            {
                                foreach (PowerEvent pe in plc.Power)
                                    pe.Result = false;

                            }


                        }
                        // Alarm decode, with the same StandAlonePLC-or-other split and the same
                        // debugalarm snapshot as its request.
                        if ((alarmupdatecurrentlocaldebug  &&  debugalarm)  &&  toDoSampleNow[k])
                        {
                            if (plc is StandAlonePLC)
                            {
                                if ((m_samplen % 1) == 0)
                                {
                                    buffer1 = debugger.GetData(cocode, plc.ALARMSAREA_ADDRESS, 8, out result);
                                    if (result)
                                    {
                                        // The 8 status bytes split into two 32-bit words: bytes
                                        // 0..3 go to AlarmsStatus1 and bytes 4..7 to
                                        // AlarmsStatus2.
                                        plc.AlarmsStatus1 = BitConverter.ToUInt32(buffer1, 0);
                                        plc.AlarmsStatus2 = BitConverter.ToUInt32(buffer1, 4);
                                        m_endfirstalarmloop = true;
                                        // Marks all MaxAlarms entries valid, with the last one set
                                        // separately. m_endfirstalarmloop records that a status
                                        // read has succeeded.
                                        for (int j = 0; j < plc.MaxAlarms - 1; j++)
                                            (plc.DebugAlarms[j] as AllEvent).Result = true;
                                        (plc.DebugAlarms[plc.MaxAlarms - 1] as AllEvent).Result = true;
                                    }
                                    else
                                    {
                                        for (int j = 0; j < plc.MaxAlarms - 1; j++)
                                            (plc.DebugAlarms[j] as AllEvent).Result = false;
                                        (plc.DebugAlarms[plc.MaxAlarms - 1] as AllEvent).Result = false;
                                    }

                                }
                                if ((m_samplen % 1) == 0)
                                {
                                    // Reads the trace record at 14 * m_alarmsample. The index is
                                    // changed only here and in the request's skip loop, so it
                                    // matches the offset queued on this pass.
                                    buffer = debugger.GetData(cocode, plc.ALARMSTRACEAREA_ADDRESS + 14 * m_alarmsample, 14, out result);
                                    int alarmindex = m_alarmsample;
                                    AllEvent alel = plc.DebugAlarms[alarmindex] as AllEvent;
                                    
                                    if(result)
                                    {
                                        int j = 0;
                                                  
                                        try
                                        {
                                           
                                            // Record layout: byte 0 is state 1, bytes 1..6 time 1,
                                            // byte 7 state 2, and bytes 8..13 time 2. Times run
                                            // from seconds to years since 2000, so bytes 6 and 13
                                            // hold the years. Invalid times become MinValue.
                                            alel.TimeStamp1 = new DateTime(2000 + buffer[j + 6], buffer[j + 5], buffer[j + 4], buffer[j + 3], buffer[j + 2], buffer[j + 1]);
                                        }
                                        catch
                                        {
                                            alel.TimeStamp1 = DateTime.MinValue;
                                        }
                                        try
                                        {
                                            alel.TimeStamp2 = new DateTime(2000 + buffer[j + 6+7], buffer[j + 5+7], buffer[j + 4+7], buffer[j + 3+7], buffer[j + 2+7], buffer[j + 1+7]);
                                        }
                                        catch
                                        {
                                            alel.TimeStamp2 = DateTime.MinValue;
                                        }
                                        // Any non-zero state byte counts as true.
                                        if (buffer[j] != 0)
                                            alel.State1 = true;
                                        else
                                            alel.State1 = false;
                                        if (buffer[j + 7] != 0)
                                            alel.State2 = true;
                                        else
                                            alel.State2 = false;



                                        // The index advances only after a successful read and
                                        // wraps at MaxAlarms. The request phase then skips entries
                                        // that are not marked ToDebug.
                                        m_alarmsample++;
                                        if (m_alarmsample == plc.MaxAlarms)
                                            m_alarmsample = 0;


                                    }
                                }
                            }

                            else
                            {
                                if ((m_samplen % 1) == 0)
                                {
                                    // Other models use the same decode, with the valid flag set on
                                    // 64 entries.
                                    buffer1 = debugger.GetData(cocode, plc.ALARMSAREA_ADDRESS, 8, out result);
                                    if (result)
                                    {
                                        plc.AlarmsStatus1 = BitConverter.ToUInt32(buffer1, 0);
                                        plc.AlarmsStatus2 = BitConverter.ToUInt32(buffer1, 4);
                                        m_endfirstalarmloop = true;
                                        for (int j = 0; j < 64; j++)
                                            (plc.DebugAlarms[j] as AllEvent).Result = true;
                                    }
                                    else
                                    {
                                        for (int j = 0; j < 64; j++)
                                            (plc.DebugAlarms[j] as AllEvent).Result = false;
                                    }
                                }
                                if ((m_samplen % 1) == 0)
                                {
                                    buffer = debugger.GetData(cocode, plc.ALARMSTRACEAREA_ADDRESS + 14 * m_alarmsample, 14, out result);
                                    int alarmindex = m_alarmsample;
                                    AllEvent alel = plc.DebugAlarms[alarmindex] as AllEvent;
                                
                                    if (result)
                                    {
                                        int j = 0;
                                        try
                                        {
                                            alel.TimeStamp1 = new DateTime(2000 + buffer[j + 6], buffer[j + 5], buffer[j + 4], buffer[j + 3], buffer[j + 2], buffer[j + 1]);
                                        }
                                        catch
                                        {
                                            alel.TimeStamp1 = DateTime.MinValue;
                                        }
                                        try
                                        {
                                            alel.TimeStamp2 = new DateTime(2000 + buffer[j + 6 + 7], buffer[j + 5 + 7], buffer[j + 4 + 7], buffer[j + 3 + 7], buffer[j + 2 + 7], buffer[j + 1 + 7]);
                                        }
                                        catch
                                        {
                                            alel.TimeStamp2 = DateTime.MinValue;
                                        }
                                        if (buffer[j] != 0)
                                            alel.State1 = true;
                                        else
                                            alel.State1 = false;
                                        if (buffer[j + 7] != 0)
                                            alel.State2 = true;
                                        else
                                            alel.State2 = false;


                                        m_alarmsample++;
                                        if (m_alarmsample == plc.MaxAlarms)
                                            m_alarmsample = 0;


                                    }

                                }
                            }
                        }
                    }
                    else
                    {
                        // Results are dropped when the PLC's code changed during the pass.
                        System.Threading.Thread.Sleep(10);
                    }
                    }
                    finally
                    {
                    // Released in finally, so a decode exception does not leave DebugSemaphore
                    // held.
                    Monitor.Exit(DebugSemaphore);
                    }
                }
                // Queues DebugUpdate on the form's thread without waiting, so the UI refresh runs
                // after this thread has released DebugSemaphore and moved on.
                BeginInvoke(new MethodInvoker(DebugUpdate));

                System.Console.WriteLine(string.Format("{1:0} - Tot Agg: {0:0} ms ", -start.Subtract(System.DateTime.Now).TotalMilliseconds, k));
                System.Console.WriteLine("========================");
                // m_samplen cycles 0..998.
                m_samplen++;
                if (m_samplen >= 999)
                {
                    m_samplen = 0;
                }
                System.Threading.Thread.Sleep(10);
                // Adds a 100 ms pause per pass while m_writingpossible is set.
                if (m_writingpossible)
                {
                    System.Threading.Thread.Sleep(100);
                }
            }
        }
    }
}
