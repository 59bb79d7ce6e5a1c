/*
 * Encodes a 16-bit counter block's settings into a 17-byte configuration buffer held by
 * PrimitiveModule, and every property here reads or writes that buffer. Byte 0 packs three flags:
 * backup, internal setpoint and down counting. The other properties write two-byte addresses and
 * one-hot bit masks at fixed offsets. CreateForLibrary builds the pin list first and only then
 * sets CounterType, because that setter looks up the UP and DW pins. AnalyzePinAndFillCfgBuffer
 * later walks the pins and drives the setters, using the dummy-true address for hidden inputs and
 * the stored Setpoint for a hidden PR pin.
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
    public class Counter16BlockC : CodeBlockc
    {
// Constants
        private const int CONFIG_BUFFER = 17;                 
        public enum CounterTypes {UPDOWN, DOWN, UP};

// Serializable variables
        [BinSerializable(300)] public UInt16 Setpoint;
        
/* ------------------------------------------------------------- 
// Busy buffer for statement list simulator  
/* ------------------------------------------------------------- */
        public override bool VariableWorkBuffer() { return true; }
        public override bool VariableBackupWorkBuffer() { return true; }
        /// <summary>
        /// Exactly one of the two lengths is 1, chosen by bit 0x01 of byte 0: not backuped gives
        /// work 1 and backup 0, backuped gives work 0 and backup 1.
        /// </summary>
        public override int LenVariableWorkBuffer() {
            if(!CounterBackuped) return 1; 
            return 0;
        }
        public override int LenVariableBackupWorkBuffer() {
            if(!CounterBackuped) return 0; 
            return 1;
        }
        
/* ------------------------------------------------------------- 
// Simulator state 
/* ------------------------------------------------------------- */  
        public bool CounterBackuped  // serializable
        {
            get {
                // Stored in bit 0x01 of byte 0; the setter clears it with 0xFE, leaving the other
                // flag bits intact.
                if((PrimitiveModule.ConfigurationBuffer[0] & 0x01) != 0) 
                    return true;
                return false;
            }
            set {
                if(value)  { PrimitiveModule.ConfigurationBuffer[0] |= 0x01; }
                else  PrimitiveModule.ConfigurationBuffer[0] &= 0xFE;
            }
        }

/* ------------------------------------------------------------- 
// use internal Setpoint  (stored into Address Setpoint)
/* ------------------------------------------------------------- */ 
 		public bool SPinternal // serializable
        {
            get 
            {
                // Stored in bit 0x08; AnalyzePinAndFillCfgBuffer rewrites it from the PR pin's
                // visibility on every run, so a value set by hand lasts only until the next
                // analysis.
                if((PrimitiveModule.ConfigurationBuffer[0] & 0x08) != 0) 
                    return true;
                return false;
            }
            set 
            {
                if(value)  { PrimitiveModule.ConfigurationBuffer[0] |= 0x08; }
                else  PrimitiveModule.ConfigurationBuffer[0] &= 0xF7;            }
        }


/* ------------------------------------------------------------- 
// CounterType 
/* ------------------------------------------------------------- */        
        public CounterTypes CounterType // serializable
        {
            get { 
                // Only DOWN has a flag bit (0x04); UP versus UPDOWN is read from whether the DW
                // pin is hidden, so this getter needs the pins to exist.
                if((PrimitiveModule.ConfigurationBuffer[0] & 0x04) != 0) 
                    return CounterTypes.DOWN;
                if(GetPin("DW").Hide ) // Down
                    return CounterTypes.UP;
                return CounterTypes.UPDOWN;
            }
            set
            { if (value == CounterTypes.DOWN)
                {   GetPin("UP").Hide = true;
                    GetPin("DW").Hide = false;
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x04;
                    ImageResource = "IMG_COUNTER_DOWN";
                    return;
                }
                else if(value == CounterTypes.UP)
                {   ImageResource = "IMG_COUNTER_UP";
                    GetPin("DW").Hide = true;
                }
                else 
                { ImageResource = "IMG_COUNTER_UPDOWN";
                  GetPin("DW").Hide = false;
                }
                GetPin("UP").Hide = false;
                PrimitiveModule.ConfigurationBuffer[0] &= 0xFB;
            }
        }

/* ------------------------------------------------------------- */
// Properties remaining 
/* ------------------------------------------------------------- */
        public int AddressDOWN { set
            { 
        // Keeps only the first two bytes from BitConverter, which follow machine byte order; on a
        // little-endian machine 0x0234 gives byte 9 = 0x34 and byte 10 = 0x02, and any higher
        // bytes are dropped.
        int c = 9; byte[] addrArray; // Up/Down
		addrArray = BitConverter.GetBytes(value);
        PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
        PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];   
            }
        }
        /// <summary>
        /// Turns a bit number into a one-hot mask, e.g. bit 3 gives 0x08; the byte cast keeps only
        /// bits 0–7.
        /// </summary>
        public byte MaskDOWN { set
            {  PrimitiveModule.ConfigurationBuffer[11]= (byte)(1 << value);
            } 
        }


        public int AddressUP { set
            { 
        int c = 6; byte[] addrArray; // Up/Down
		addrArray = BitConverter.GetBytes(value);
        PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
        PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];   
            }
        }     
        public byte MaskUP { set
            {  PrimitiveModule.ConfigurationBuffer[8]= (byte)(1 << value);
            }
        }       


        /// <summary>
        /// Bytes 1–2 hold either the PR pin's address or the Setpoint value, depending on
        /// SPinternal.
        /// </summary>
        public int AddressSP { set
            { 
		int c = 1; byte[] addrArray; // Setpoint address
		addrArray = BitConverter.GetBytes(value);
       	PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
        PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            }
        }
        public int AddressReset { set
            { 
		int c = 3; byte[] addrArray;
		addrArray = BitConverter.GetBytes(value);
        PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
        PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            }
        }
        public byte MaskReset { set
            {  PrimitiveModule.ConfigurationBuffer[5]= (byte)(1 << value);
            }
        }
        public int AddressS { set
            { 
		// With d fixed at 0 this writes bytes 12–13 exactly as the other address setters do.
		int c = 12, d=0; byte[] addrArray;
		addrArray = BitConverter.GetBytes(value);
        PrimitiveModule.ConfigurationBuffer[c] = addrArray[d];
        PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[d+1];
            }
        }
        public byte MaskS { set
            {  PrimitiveModule.ConfigurationBuffer[14]= (byte)(1 << value);
            }
        }
        /// <summary>
        /// Fills the final two bytes; OUT is an INT pin, so it has an address but no mask.
        /// </summary>
        public int AddressOut { set
            { 
		int c = 15; byte[] addrArray;
		addrArray = BitConverter.GetBytes(value);
       	PrimitiveModule.ConfigurationBuffer[c] = addrArray[0];
        PrimitiveModule.ConfigurationBuffer[c+1] = addrArray[1];
            }
        }

/* ------------------------------------------------------------- */
// Constructor
/* ------------------------------------------------------------- */        
        public Counter16BlockC() 
        {
            // Must come first because every property indexes this buffer; the new array is all
            // zero, so the block starts not backuped, with an external setpoint and not DOWN.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.ISC = 11;
                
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
        public static Counter16BlockC CreateForLibrary(CounterTypes type)
        {        
            Counter16BlockC cn = new Counter16BlockC();           
            // Replaces any inherited pin list; all six pins must be present before CounterType is
            // set.
            cn.Pins = new ArrayList();
            cn.Pins.Clear();
            cn.Pins.Add(new Pin("UP", Pin.Types.BIT, false, 0, 0, Pin.PinType.NEG_LOGIC));
            cn.Pins.Add(new Pin("DW", Pin.Types.BIT, false, 1, 0, Pin.PinType.NEG_LOGIC));
            cn.Pins.Add(new Pin("RESET", Pin.Types.BIT, false, 4, 0, Pin.PinType.LINE_NOT));                                          
            cn.Pins.Add(new Pin("PR", Pin.Types.INT, false, 3, 0, Pin.PinType.LINE));        
            cn.Pins.Add(new Pin("S", Pin.Types.BIT, true, 4, 4, Pin.PinType.LINE));
            cn.Pins.Add(new Pin("OUT", Pin.Types.INT, true, 1, 4, Pin.PinType.LINE));
            // Sets the image and hides UP or DW according to the requested type.
            cn.CounterType = type;            
            cn.BlockShape=Drawable.BlockShapes.RECTANGLEH;
            cn.Name="Counter?"; 
            return cn;
        }            
 
/* ------------------------------------------------------------- */
// analyze datablock and fill configuration buffer
/* ------------------------------------------------------------- */
        public override void AnalyzePinAndFillCfgBuffer()
        {
                // Each UP, DW and RESET slot gets either its pin's address and bit or, when that
                // pin is hidden, the dummy-true address and bit, so every input slot points at
                // some bit.
                Pin pn;
                // Counter Direction UP/(Down)
                    pn = GetPin("UP");   
                    // In DOWN mode UP is hidden and takes the dummy-true source; in UP mode the
                    // same happens to DW.
                    if(!pn.Hide)    {AddressUP = pn.AbsoluteAddress; MaskUP = pn.Bit;}
                    else            {AddressUP = DummyTrueAddress; MaskUP = DummyTrueBit;}
                
                    pn = GetPin("DW");   
                    if(!pn.Hide)    {AddressDOWN = pn.AbsoluteAddress; MaskDOWN = pn.Bit;}
                    else            {AddressDOWN = DummyTrueAddress; MaskDOWN = DummyTrueBit;}

                // Output (OUT)
                    pn = GetPin("OUT"); 
                    AddressOut = pn.AbsoluteAddress;
    
                // Set (S)
                    pn = GetPin("S");    
                    AddressS = pn.AbsoluteAddress;
                    MaskS = pn.Bit;
                    
                // (PR)
                    pn = GetPin("PR");
                    // A hidden PR pin means an internal setpoint, e.g. PR hidden with Setpoint 500
                    // sets bit 0x08 and writes 500 into bytes 1–2.
                    SPinternal = pn.Hide;
                    
                    if (SPinternal) AddressSP = Setpoint;
                    else AddressSP = pn.AbsoluteAddress;       
                    
                // (Reset) 
                    pn = GetPin("RESET");      
                    // A hidden RESET gets the same dummy-true substitution as the direction
                    // inputs.
                    if(!pn.Hide)            
                    {       AddressReset  = pn.AbsoluteAddress;
                            MaskReset = pn.Bit;
                    }
                    else // hidden use a true dummy address
                    {   AddressReset = DummyTrueAddress;
                        MaskReset = DummyTrueBit;
                    }
        } // end function 
    } // class
} // namespace
