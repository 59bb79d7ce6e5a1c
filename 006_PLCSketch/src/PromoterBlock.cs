/*
 * Holds the shared behaviour of blocks with an X and a Y pin, and the 15-byte configuration buffer
 * they fill. Setting Type records the variant, stores its low byte at buffer index 8, retypes X
 * and Y and sets TimeToRun. AnalyzePinAndFillCfgBuffer later writes the absolute addresses of X
 * and Y into bytes 9-11 and 12-14. The constructor must run first because it allocates the buffer,
 * and subclass factories must add X and Y before assigning Type, because the setter looks both
 * pins up by name. FillPinsbyHMI pushes X's data forward through Y's links for the copy-style
 * subclasses.
 */
using System;
using System.Drawing.Design;
using RalroVio.Controls;
using LorleLor.Serialization;
namespace PLCSketch

{
   [FileVersion("CFG_V01")]
   [FileVersion("CFG_V01")]
   public class PromoterBlock : CodeBlock
   {
      /// <summary>
      /// Variant codes for the block. Only the low byte reaches the configuration buffer, so
      /// MOVE_8u_8u (256), MOVE_8s_8s (512) and MOVE_8_8 (0) all store 0 there. The Type setter's
      /// switches still tell them apart when picking pin types and TimeToRun.
      /// </summary>
      public enum Types 
      {
        MOVE_8u_8u     =  256,
        MOVE_8s_8s     =  512,
        MOVE_16u_16u   =  257,
        MOVE_16s_16s   =  513,
        MOVE_24u_24u   =  258,
        MOVE_24s_24s   =  514,
        MOVE_32u_32u   =  259,
        MOVE_32s_32s   =  515,
        PROMOTE_8u_16u =  16,
        PROMOTE_8s_16s =  17,  
        PROMOTE_16u_24u=  18,  
        PROMOTE_16s_24s=  19,  
        PROMOTE_24u_32u=  20,  
        PROMOTE_24s_32s=  21,
        INVERT_8u_8u   =  288,
        INVERT_8s_8s   =  544,
        INVERT_16u_16u =  289,
        INVERT_16s_16s =  545,
        INVERT_24u_24u =  290,
        INVERT_24s_24s =  546,
        INVERT_32u_32u =  291,
        INVERT_32s_32s =  547,
        CHANGE_8s_8s   =  36,
        CHANGE_16s_16s =  37,
        CHANGE_24s_24s =  38,
        CHANGE_32s_32s =  39,
        ABS_8s_8s      =  44,
        ABS_16s_16s    =  45,
        ABS_24s_24s    =  46,
        ABS_32s_32s    =  47,      
        MOVE_8u_8s     =  1024,
        MOVE_16u_16s   =  1025,
        MOVE_24u_24s   =  1026,
        MOVE_32u_32s   =  1027,
        MOVE_8s_8u     =  768,
        MOVE_16s_16u   =  769,     
        MOVE_24s_24u   =  770,     
        MOVE_32s_32u   =  771,   
        PROMOTE_16u_8u =  278,  
        PROMOTE_24u_16u=  279,  
        PROMOTE_32u_24u=  280,  
        PROMOTE_16s_8s =  534,  
        PROMOTE_24s_16s=  535,  
        PROMOTE_32s_24s=  536,
        /// <summary>
        /// None of these untyped MOVE, INVERT and PROMOTE codes has a case in either switch of the
        /// Type setter. Choosing one only updates ExtendedType and byte 8, and keeps the current
        /// pin types and TimeToRun.
        /// </summary>
        MOVE_8_8       =  0,
        MOVE_16_16     =  1,
        MOVE_24_24     =  2,
        MOVE_32_32     =  3, 
        INVERT_8_8      =  32,
        INVERT_16_16    =  33,
        INVERT_24_24    =  34,
        INVERT_32_32    =  35, 
        PROMOTE_16_8    =  22,
        PROMOTE_24_16   =  23,
        PROMOTE_32_24   =  24,
      }
      /// <summary>
      /// Length of the configuration buffer. Byte 8 holds the type and bytes 9-14 hold two 3-byte
      /// addresses, so 15 bytes cover indices 0 through 14.
      /// </summary>
      private const int CONFIG_BUFFER=15;

      /// <summary>
      /// True while FillPinsbyHMI runs on this block, so a linked loop does not enter it again.
      /// </summary>
      private bool fillingPins;
      
      /// <summary>
      /// Serialized variant code. Writing this field directly bypasses the Type setter, so the pin
      /// types, TimeToRun and configuration byte 8 are left as they were.
      /// </summary>
      [BinSerializable(300)]
      public Types ExtendedType;
      /// <summary>
      /// Assigning Type needs pins X and Y to exist and the configuration buffer to be allocated.
      /// That is why every factory shown sets Type after adding the pins.
      /// </summary>
      public Types Type
      {
         get
         {
            return ExtendedType;
         }
         set
         {
            ExtendedType = value;
            // Keeps only the low 8 bits. PROMOTE_24s_32s (21) stores 21, while MOVE_16s_16s (513 =
            // 0x201) stores 1, the same byte as MOVE_16u_16u (257).
            PrimitiveModule.ConfigurationBuffer[8] = (byte)((int)ExtendedType & 0x00FF);
            switch (ExtendedType)
            {
               // First switch: picks the element types of X and Y. The MOVE cases keep the width
               // but may switch the sign, and unsigned-to-signed moves make only Y signed.
               case Types.MOVE_8u_8s   :   GetPin("X").Type = RalroVio.Controls.Pin.Types.BYTE_8U;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           break;
               // In the chained assignment, Y receives the type first and X then receives the same
               // value.
               case Types.MOVE_8u_8u   :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8U;
                                           break; 
               case Types.MOVE_16u_16s :   GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
               case Types.MOVE_16u_16u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           break;
               case Types.MOVE_24u_24s :   GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_24U; 
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           break;
               case Types.MOVE_24u_24u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                           break;
               case Types.MOVE_32u_32s :   GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_32U; 
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                           break;
               case Types.MOVE_32u_32u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32U;
                                           break;
               case Types.MOVE_8s_8u   :   GetPin("X").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8U;
                                           break;
               case Types.MOVE_8s_8s   :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           break; 
               case Types.MOVE_16s_16u :   GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           break;
               case Types.MOVE_16s_16s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
               case Types.MOVE_24s_24u :   GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                           break;
               case Types.MOVE_24s_24s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           break;
               case Types.MOVE_32s_32u :   GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32U;
                                           break;
               case Types.MOVE_32s_32s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                           break;
               // Widening promotions give Y the next larger width with the same sign. For example,
               // PROMOTE_16s_24s makes X WORD_16S and Y WORD_24S.
               case Types.PROMOTE_8s_16s : GetPin("X").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
               case Types.PROMOTE_16s_24s : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                            break;
               case Types.PROMOTE_24s_32s : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                            break;
               case Types.PROMOTE_8u_16u : GetPin("X").Type = RalroVio.Controls.Pin.Types.BYTE_8U;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           break;
               case Types.PROMOTE_16u_24u : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                            break;
               case Types.PROMOTE_24u_32u : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32U;
                                            break;
               // These narrowing cases reverse the direction, so X is the wider type. For example,
               // PROMOTE_32s_24s goes from X WORD_32S to Y WORD_24S.
               case Types.PROMOTE_16u_8u : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8U;
                                           break;
               case Types.PROMOTE_24u_16u : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           break;
               case Types.PROMOTE_32u_24u : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_32U;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                            break;
               case Types.PROMOTE_16s_8s : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           break;
               case Types.PROMOTE_24s_16s : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
               case Types.PROMOTE_32s_24s : GetPin("X").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                            GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                            break;
               // INVERT, CHANGE and ABS never change the type between pins: X and Y always get the
               // same type. CHANGE and ABS exist only in signed forms.
               case Types.INVERT_8u_8u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8U;
                                           break;
               case Types.INVERT_8s_8s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           break;
               case Types.INVERT_16u_16u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16U;
                                           break;
               case Types.INVERT_16s_16s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
              case Types.INVERT_24u_24u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24U;
                                           break;
               case Types.INVERT_24s_24s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           break;
               case Types.INVERT_32u_32u :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32U;
                                           break;
               case Types.INVERT_32s_32s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                           break;
               case Types.CHANGE_8s_8s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           break;
               case Types.CHANGE_16s_16s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
               case Types.CHANGE_24s_24s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           break;
               case Types.CHANGE_32s_32s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                           break;
               case Types.ABS_8s_8s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.BYTE_8S;
                                           break;
               case Types.ABS_16s_16s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_16S;
                                           break;
               case Types.ABS_24s_24s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_24S;
                                           break;
               case Types.ABS_32s_32s :   GetPin("X").Type = GetPin("Y").Type = RalroVio.Controls.Pin.Types.WORD_32S;
                                           break;
            }
            // Second switch: sets TimeToRun for the variant. MOVE, INVERT and CHANGE costs depend
            // only on width; for 16 bits MOVE costs 64 and INVERT 107, signed or unsigned.
            // Widening promotions differ by sign (PROMOTE_8s_16s 73 against PROMOTE_8u_16u 62),
            // while narrowing ones match (102 for both 16-to-8 cases).
            switch (ExtendedType)
            {
               case Types.MOVE_8u_8u   :   TimeToRun = 52;  
                                           break;
               case Types.MOVE_16u_16u :   TimeToRun = 64;
                                           break;
               case Types.MOVE_24u_24u :   TimeToRun = 69;
                                           break;
               case Types.MOVE_32u_32u :   TimeToRun = 86;
                                           break;
               case Types.MOVE_8u_8s   :   TimeToRun = 52;
                                           break;
               case Types.MOVE_16u_16s :   TimeToRun = 64;
                                           break;
               case Types.MOVE_24u_24s :   TimeToRun = 69;
                                           break;
               case Types.MOVE_32u_32s :   TimeToRun = 86;
                                           break;
               case Types.MOVE_8s_8u   :   TimeToRun = 52;
                                           break;
               case Types.MOVE_8s_8s   :   TimeToRun = 52;
                                           break;
               case Types.MOVE_16s_16u :   TimeToRun = 64;
                                           break;
               case Types.MOVE_16s_16s :   TimeToRun = 64;
                                           break;
               case Types.MOVE_24s_24u :   TimeToRun = 69;
                                           break;
               case Types.MOVE_24s_24s :   TimeToRun = 69;
                                           break;
               case Types.MOVE_32s_32u :   TimeToRun = 86;
                                           break;
               case Types.MOVE_32s_32s :   TimeToRun = 86;
                                           break;
               case Types.PROMOTE_8s_16s : TimeToRun = 73;
                                           break;
               case Types.PROMOTE_8u_16u : TimeToRun = 62;
                                           break;
               case Types.PROMOTE_16u_24u :TimeToRun = 79;
                                           break;
               case Types.PROMOTE_16s_24s :TimeToRun = 93;
                                           break;
               case Types.PROMOTE_24u_32u :TimeToRun = 95;
                                           break;
               case Types.PROMOTE_24s_32s :TimeToRun = 115;
                                           break;
               case Types.PROMOTE_16u_8u  :TimeToRun = 102;
                                           break;
               case Types.PROMOTE_24u_16u :TimeToRun = 114;
                                           break;
               case Types.PROMOTE_32u_24u :TimeToRun = 128;
                                           break;   
               case Types.PROMOTE_16s_8s  :TimeToRun = 102;
                                           break;
               case Types.PROMOTE_24s_16s :TimeToRun = 114;
                                           break;
               case Types.PROMOTE_32s_24s :TimeToRun = 128;
                                           break;               
               case Types.INVERT_8u_8u  :TimeToRun = 89;
                                           break;
               case Types.INVERT_8s_8s  :TimeToRun = 89;
                                           break;
               case Types.INVERT_16u_16u :TimeToRun = 107;
                                           break;
               case Types.INVERT_16s_16s :TimeToRun = 107;
                                           break;
              case Types.INVERT_24u_24u  :TimeToRun = 115;
                                           break;
               case Types.INVERT_24s_24s :TimeToRun = 115;
                                           break;
               case Types.INVERT_32u_32u :TimeToRun = 135;
                                           break;
               case Types.INVERT_32s_32s :TimeToRun = 135;
                                           break;
               case Types.CHANGE_8s_8s  :TimeToRun = 89;
                                           break;
               case Types.CHANGE_16s_16s :TimeToRun = 107;
                                           break;
               case Types.CHANGE_24s_24s  :TimeToRun = 115;
                                           break;
               case Types.CHANGE_32s_32s :TimeToRun = 135;
                                           break;
               case Types.ABS_8s_8s  :TimeToRun = 83;
                                           break;
               case Types.ABS_16s_16s :TimeToRun = 101;
                                           break;
               case Types.ABS_24s_24s  :TimeToRun = 121;
                                           break;
               case Types.ABS_32s_32s :TimeToRun = 140;
                                           break;
            }
         }
      }
      /// <summary>
      /// Enable is true exactly when pin E is not hidden. Setting it only toggles E's Hide flag and
      /// writes no configuration byte.
      /// </summary>
      public bool Enable
      {
         get
         {
            return (!(GetPin("E").Hide));
         }
         set
         {
            GetPin("E").Hide = !(value);
         }
      }
      /// <summary>
      /// Works like Enable, but reads and toggles the Hide flag of pin EO.
      /// </summary>
      public bool EnableOut
      {
         get
         {
            return (!(GetPin("EO").Hide));
         }
         set
         {
            GetPin("EO").Hide = !(value);
         }
      }

      /// <summary>
      /// Write-only. Copies the first three of the four bytes BitConverter returns into buffer
      /// indices 9-11. On a little-endian machine 0x012345 becomes 45, 23, 01, and the fourth,
      /// highest byte is dropped.
      /// </summary>
      public int AddressX
      {
         set
         {
            byte[] buf;
            // The three address bytes of X start right after the type byte at index 8.
            int address = 9;

            buf = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[address] = buf[0];
            PrimitiveModule.ConfigurationBuffer[address + 1] = buf[1];
            PrimitiveModule.ConfigurationBuffer[address + 2] = buf[2];
         }
      }

      /// <summary>
      /// Uses the same 3-byte layout as AddressX at indices 12-14, directly after X's bytes. On a
      /// little-endian machine any value above 0xFFFFFF loses its top byte.
      /// </summary>
      public int AddressY
      {
         set
         {
            byte[] buf;
            int address = 12;

            buf = BitConverter.GetBytes(value);
            PrimitiveModule.ConfigurationBuffer[address] = buf[0];
            PrimitiveModule.ConfigurationBuffer[address + 1] = buf[1];
            PrimitiveModule.ConfigurationBuffer[address + 2] = buf[2];
         }
      }
      
      /// <summary>
      /// Allocates a fresh configuration buffer and zeroes the mask, cycle, quantum and stack
      /// fields. Subclass constructors run after this one, so the buffer already exists when a
      /// factory later assigns Type.
      /// </summary>
      public PromoterBlock()
      {
         PrimitiveModule.ISC = 10;
         PrimitiveModule.ConfigurationBuffer = new byte[PromoterBlock.CONFIG_BUFFER];
         Mask = 0;
         MaskAddress = 0;
         Cycles = 0;
         QuantumTime = 0;
         StackSegment = 0;
      }
      /// <summary>
      /// Reads the current absolute addresses of X and Y and writes them through AddressX and
      /// AddressY into bytes 9-14. Byte 8 is written only by the Type setter.
      /// </summary>
      public override void AnalyzePinAndFillCfgBuffer()
      {
         // The two setters write disjoint bytes, so the order of these assignments does not
         // matter.
         AddressX = GetPin("X").AbsoluteAddress;
         AddressY = GetPin("Y").AbsoluteAddress;
      }

      public override void FillPinsbyHMI()
      {
         // A block reached again through a loop of links returns at once instead of recursing
         // without end.
         if (fillingPins)
            return;
         fillingPins = true;
         try
         {
         // Only these copy-style subclasses propagate. ABS, Promo and plain PromoterBlock
         // instances fall through and change nothing.
         if ((this is InvertBlock) || (this is ChangeBlock) || (this is MoveBlock))
         {/*Estes blocos copiam do X->Y, entao o X e fonte. Tudo baseado no Y forward*/
            Pin source = GetPin("X");
            Pin destiny = GetPin("Y");
            // Y first takes X's data, and then each pin linked to Y takes the same data from X.
            SketchBlock.FillPinByPin(destiny, source);

            // Enumerating Y yields the pins linked to it. Each owning block other than this one
            // refills its own pins, which carries the data further forward; the guard above stops
            // the walk if it returns here.
            foreach (Pin linkedPin in destiny)
            {
               SketchBlock.FillPinByPin(linkedPin, source);
               if (linkedPin.Parent != this)
                  linkedPin.Parent.FillPinsbyHMI();
            }
            //Nao ha backward para esta formula

         }
         }
         finally
         {
            // Cleared in finally, so an exception during propagation does not leave this block
            // skipped on later calls.
            fillingPins = false;
         }
      }
   }
}
