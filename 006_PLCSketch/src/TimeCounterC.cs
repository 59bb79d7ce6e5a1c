/*
 * Encodes a time-counter block into a 14-byte configuration buffer held by PrimitiveModule. Byte 0
 * carries the time-base flag in bit 0x01 and the negation flags for IN (0x02) and RESET (0x04).
 * The other properties write two-byte addresses and one-hot masks at fixed offsets.
 * CreateForLibrary builds the five pins and selects the DEC base. AnalyzePinAndFillCfgBuffer
 * clears the negation flags and rebuilds them from the pin shapes, while leaving the time-base bit
 * alone, and fills every address from the current pin list.
 */
using System; 
using System.Text; 
using System.Collections;
using System.Windows.Forms; 
using System.Drawing.Design;

using System.Xml.Serialization;
using System.ServiceModel;

using LorleLor.Serialization;

using RalroVio.Controls;


namespace PLCSketch
{	
    [FileVersion("CFG_V01")]
    public class TimeCounterC : CodeBlockc
    {
// Constants
        private const int CONFIG_BUFFER = 14;                 
        public enum BaseTType {CENT, DEC};

// Serializable variables
        [BinSerializable(300)] public UInt16 Setpoint;
        
/* ------------------------------------------------------------- 
// Properties 
/* ------------------------------------------------------------- */        
        public BaseTType BaseT // serializable
        {
            get { 
                // A set bit 0x01 means DEC and a clear bit means CENT; the setter changes only
                // that bit.
                if((PrimitiveModule.ConfigurationBuffer[0] & 0x01) != 0x01 ) 
                    return BaseTType.CENT; 
                return BaseTType.DEC;
            }
            set
            { if (value == BaseTType.DEC) PrimitiveModule.ConfigurationBuffer[0] |= 0x01;
              else  PrimitiveModule.ConfigurationBuffer[0] &= 0xFE;
            }
        }
        

/* ------------------------------------------------------------- 
// Busy buffer for statement list simulator  
/* ------------------------------------------------------------- */
        public override bool VariableWorkBuffer() { return true; }
        public override bool VariableBackupWorkBuffer() { return true; }
        /// <summary>
        /// Unlike the counter block, these lengths are fixed and do not depend on any flag.
        /// </summary>
        public override int LenVariableWorkBuffer() { return 1; }
        public override int LenVariableBackupWorkBuffer() { return 0; }

        /// <summary>
        /// Keeps the first two bytes of BitConverter's machine-order output; on a little-endian
        /// machine the low byte goes to index 7.
        /// </summary>
        public int AddressINS { set
            { 
             byte[] addrArray; int c = 7; // Address INS
             addrArray = BitConverter.GetBytes(value);
             PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
             PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            } 
        }      
            
        public int AddressIN  { set
            { 
             byte[] addrArray; int c = 1; // Address IN
             addrArray = BitConverter.GetBytes(value);
             PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
             PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            } 
        }    
        /// <summary>
        /// One-hot mask from a bit number, e.g. bit 5 gives 0x20; only bits 0–7 fit in the byte.
        /// </summary>
        public byte MaskIN  { set
            { 
             PrimitiveModule.ConfigurationBuffer[3]= (byte)(1 << value); 
            } 
        }
        public int AddressReset { set
            { 
             byte[] addrArray; int c = 4; // Address RESET
             addrArray = BitConverter.GetBytes(value);
             PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
             PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            } 
        }
        public byte MaskReset { set
            { 
             PrimitiveModule.ConfigurationBuffer[6]= (byte)(1 << value); 
            }   
        }
        /// <summary>
        /// S is the only output with a mask; OUT (bytes 9–10) and INS are TIME pins written as an
        /// address alone.
        /// </summary>
        public int AddressS { set
            { 
             byte[] addrArray; int c = 11; // Address S
             addrArray = BitConverter.GetBytes(value);
             PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
             PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            } 
        }    
        public byte MaskS  { set
            { 
             PrimitiveModule.ConfigurationBuffer[13]= (byte)(1 << value); 
            } 
        }
        public int AddressOut { set
            { 
             byte[] addrArray; int c = 9; // Address OUT
             addrArray = BitConverter.GetBytes(value);
             PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
             PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            } 
        }

/* ------------------------------------------------------------- */
// Constructor
/* ------------------------------------------------------------- */        
        public TimeCounterC() 
        {
            // The zeroed array makes BaseT read CENT until it is set.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.ISC = 19;
            
            ImageResource = "IMG_TIMER_CNT";
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;  
            StackSegment = 0;
            
            Help1= "intro_counters.htm";
            Help2 = "configuration_counters.htm";
            Help3 = "";  
        }
/* -------------------------------------------------------------------------*/
// Creates a copy of block for library catalog
/* -------------------------------------------------------------------------*/
        public static TimeCounterC CreateForLibrary()
        {        
            TimeCounterC td = new TimeCounterC();           
            td.Pins = new ArrayList();
            td.Pins.Clear();
            td.Pins.Add(new Pin("IN", Pin.Types.BIT, false, 1, 0, Pin.PinType.LINE));
            td.Pins.Add(new Pin("INS", Pin.Types.TIME, false, 3, 0, Pin.PinType.LINE));
            td.Pins.Add(new Pin("RESET", Pin.Types.BIT, false, 4, 0, Pin.PinType.LINE_NOT));
            td.Pins.Add(new Pin("S", Pin.Types.BIT, true, 4, 4, Pin.PinType.LINE));
            td.Pins.Add(new Pin("OUT", Pin.Types.TIME, true, 1, 4, Pin.PinType.LINE));
                
            td.BlockShape=Drawable.BlockShapes.RECTANGLEH;
            td.Name="CTime?";   
            td.ImageResource="IMG_TIMER_CNT";
            // Sets bit 0x01 of byte 0.
            td.BaseT=BaseTType.DEC;
            return td;
        }            
/* ------------------------------------------------------------- */
// analyze datablock and fill configuration buffer
/* ------------------------------------------------------------- */
        public override void AnalyzePinAndFillCfgBuffer()
        {
// Clear the negation flags of IN and RESET
                PrimitiveModule.ConfigurationBuffer[0] &= 0xF9;
                 
                Pin pn;

// Inputs and outputs
    // (INS) 
                pn = GetPin("INS");
                // INS is a TIME input, so only its address is stored.
                AddressINS = pn.AbsoluteAddress;

   // (OUT)
                pn = GetPin("OUT");  
                AddressOut = pn.AbsoluteAddress;

   // (S)
                pn = GetPin("S");    
                AddressS = pn.AbsoluteAddress;
                MaskS = pn.Bit;

   // (IN) 
                pn = GetPin("IN");         
                AddressIN = pn.AbsoluteAddress;
                MaskIN = pn.Bit;
                // This method only ever sets 0x02 and 0x04; the 0xF9 mask at the top is what
                // removes a flag left from an earlier run after a pin stops being negated.
                if(pn.Shape == Pin.PinType.LINE_NOT) 
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x02;
   // (Reset) 
                pn = GetPin("RESET");  
                if(!pn.Hide)           
                {   AddressReset  = pn.AbsoluteAddress;
                    MaskReset = pn.Bit;
                }
                else // hidden use a true dummy address
                {   AddressReset = DummyTrueAddress;
                    MaskReset = DummyTrueBit;
                    // A hidden RESET is forced to the negated shape, which changes the pin itself,
                    // so the check below always sets 0x04 for a hidden RESET.
                    pn.Shape = Pin.PinType.LINE_NOT;
                }
                if(pn.Shape == Pin.PinType.LINE_NOT) 
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x04;

        } // end function analyze()  
    } // class
} // namespace
