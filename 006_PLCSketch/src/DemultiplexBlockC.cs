/*
 * Configures a demultiplexer that reuses the multiplexer base block. The Outputs setter stores the
 * output count in the low three bits of configuration byte 0. It then re-hides every Y and S pin
 * and shows only those the count and the PosDecoder and DecoderByte flags call for. Finally it
 * resizes the configuration buffer to match, keeping the existing leading bytes.
 * GetConfigurationBuffer returns only the leading part that the current count needs.
 * CreateForLibrary must add the pins and set both flags before assigning Outputs, because that
 * setter reads all three.
 */
using System; 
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
    public class DemultiplexBlockC : MultiplexerBlockC
    {
/* ------------------------------------------------------------- */
// Property GetConfigurationBuffer
/* ------------------------------------------------------------- */
        public override byte[] GetConfigurationBuffer()
        {
            // For 8 outputs this copies 37 bytes out of the 45 that the Outputs setter allocates
            // (21 + 3 × 8).
            int lenBuffer = 13 + 3 * Outputs;
            byte[] buffer = new byte[lenBuffer];
            Array.Copy(PrimitiveModule.ConfigurationBuffer,
                       buffer, lenBuffer);
            return buffer;
        }

/* ------------------------------------------------------------- */
// Property Outputs
/* ------------------------------------------------------------- */       
         public int Outputs
        {
            // The count is stored minus one in three bits, so the values 0–7 read back as 1–8.
            get { return ((PrimitiveModule.ConfigurationBuffer[0] & 7)+1);}
            set { 
                            // calculate number of pins 
                int o = Math.Max(2,value);
                // This reduces to byte0 & ~7: the old count is cleared and the upper flag bits are
                // kept before the new count is ORed in, e.g. 8 is stored as 7.
                PrimitiveModule.ConfigurationBuffer[0] &= 
                                (byte)(PrimitiveModule.ConfigurationBuffer[0] 
                                & (~  7));
                PrimitiveModule.ConfigurationBuffer[0] |= (byte)((o-1)& 7);
               
                            // hide all pins first
                Pin p1 = GetPin("Y1"); Pin p2 = GetPin("Y2");
                bool hide = GetPin("Y3").Hide = GetPin("Y4").Hide = true;
                p2.Hide = hide;  p1.Hide = hide;
            
                Pin p5 = GetPin("Y5"); Pin p6 = GetPin("Y6");
                hide = GetPin("Y7").Hide = GetPin("Y8").Hide = true;
                p6.Hide = hide;  p5.Hide = hide;
                
                Pin ps0 = GetPin("S0"); Pin ps1 = GetPin("S1");
                hide = GetPin("S2").Hide = true;
                ps1.Hide = hide;  ps0.Hide = hide;

            // show and select selector pins
                if (o >= 0)  {
                    GetPin("Y1").Hide = false;
                    GetPin("Y2").Hide = false;
                    if(PosDecoder && !DecoderByte) 
                        GetPin("S0").Hide = false;
                    else
                        GetPin("S0").Hide = false;
                }
                // Selector visibility by flags: with both false, 3 outputs show S0–S1 and 5 or
                // more add S2. With DecoderByte true only S0 is shown. With PosDecoder true and
                // DecoderByte false, 3 outputs show S0–S1 and 4 or more show S0–S2.
                if (o >= 3) {
                    GetPin("Y3").Hide = false;
                    if(PosDecoder && !DecoderByte) {
                        GetPin("S0").Hide = GetPin("S1").Hide = false;
                    }
                    else if(!DecoderByte) 
                        GetPin("S1").Hide = false;
                }
                if (o >= 4) {
                    GetPin("Y4").Hide = false;
                    if(PosDecoder && !DecoderByte) {
                        GetPin("S0").Hide = false;
                        GetPin("S1").Hide = false;
                        GetPin("S2").Hide = false;
                    }
                }
                if (o >= 5) {
                    GetPin("Y5").Hide = false;
                    if(!DecoderByte) 
                        GetPin("S2").Hide = false;
                }
                if (o >= 6) GetPin("Y6").Hide = false;
                if (o >= 7) GetPin("Y7").Hide = false;
                if (o >= 8) GetPin("Y8").Hide = false;
                
                // Configuration buffer
                int lenBuffer = 21 + 3 * o;
                // Copying from index 0 keeps byte 0 (count and flags) and any addresses already
                // written; growing leaves the new tail zero, and shrinking drops it.
                byte[] oldBuffer = PrimitiveModule.ConfigurationBuffer;
                PrimitiveModule.ConfigurationBuffer = new byte[lenBuffer];
                Array.Copy(oldBuffer, PrimitiveModule.ConfigurationBuffer,
                           Math.Min(PrimitiveModule.ConfigurationBuffer.Length,
                                    oldBuffer.Length));
            }
        }

/* -------------------------------------------------------------------------*/
// Creates a copy of block for library catalog
/* -------------------------------------------------------------------------*/
        public static new DemultiplexBlockC CreateForLibrary()
        {        
            // Pins are added and PosDecoder and DecoderByte are set before Outputs, because its
            // setter calls GetPin on every Y and S pin and reads both flags.
            DemultiplexBlockC db = new DemultiplexBlockC();           
            db.Pins = new ArrayList();
            db.Pins.Clear();
            db.Pins.Add(new Pin("Y1", Pin.Types.TWORD, true, 1, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y2", Pin.Types.TWORD, true, 2, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y3", Pin.Types.TWORD, true, 3, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y4", Pin.Types.TWORD, true, 4, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y5", Pin.Types.TWORD, true, 5, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y6", Pin.Types.TWORD, true, 6, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y7", Pin.Types.TWORD, true, 7, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("Y8", Pin.Types.TWORD, true, 8, 6, Pin.PinType.LINE));
            db.Pins.Add(new Pin("S0", Pin.Types.BIT, false, 9, 5, Pin.PinType.LINE));
            db.Pins.Add(new Pin("S1", Pin.Types.BIT, false, 9, 3, Pin.PinType.LINE));
            db.Pins.Add(new Pin("S2", Pin.Types.BIT, false, 9, 1, Pin.PinType.LINE));
            db.Pins.Add(new Pin("X", Pin.Types.TWORD, false, 1, 0, Pin.PinType.LINE));


            db.Multiplex = false;           
            db.PosDecoder=false;
            db.DecoderByte=false;
            db.BlockShape=Drawable.BlockShapes.RECTANGLEVHALF;
            db.Name="Demultiplex?"; 
            db.ImageResource="IMG_DEMUX";
            db.Identifier=127;
            db.ExtendedType = MultiplexerBlockC.Types.DEMUX_SHORT_SHORT; 
            // With both flags false, this shows Y1–Y8 and S0–S2 and resizes the buffer to 45
            // bytes.
            db.Outputs=8;
            return db;
        }        
               
    } // class
} // namespace
