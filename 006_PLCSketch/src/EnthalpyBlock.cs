/*
 * Lays out the pins of an enthalpy calculation block and packs its settings into a 37-byte
 * configuration buffer held by PrimitiveModule. CreateForLibrary builds a default block with eight
 * pins and calls SetPinEU to set units, scaling and ranges. The constructor allocates the buffer
 * and writes module defaults. FillPinsbyHMI reapplies pin settings after loading and passes them
 * to linked pins, and AnalyzePinAndFillCfgBuffer writes pin addresses and bit masks to fixed
 * offsets.
 */
using System;
using System.Collections;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using LorleLor.Serialization;
using SelriVo.IO;


namespace PLCSketch {
	/// <summary>
	/// Enthalpy calculation block.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class EnthalpyBlock : CodeBlock {
		
		#region *** Property ***

		#region Flags

		/// <summary>
		/// Offset 36, written by MaskEO, is the last byte, so every setter below stays inside the
		/// buffer.
		/// </summary>
		const int CONFIG_BUFFER=37;

		/// <summary>
		/// False hides pin E (or EO for EnableOut), and AnalyzePinAndFillCfgBuffer then points the
		/// hidden pin at the dummy address.
		/// </summary>
		public bool Enable { 
			get{ return !GetPin("E").Hide; }
			set{ GetPin("E").Hide=!value; }
		}

		public bool EnableOut { 
			get{ return !GetPin("EO").Hide; }
			set{ GetPin("EO").Hide=!value; }
		}
        #endregion Flags

        #region CONFIG BUILDERS

        /// <summary>
        /// Kept as three bytes at offsets 8 to 10, taking b[3] as BitConverter's high byte on a
        /// little-endian machine. The getter pads a zero fourth byte, so it reads back 0 to
        /// 16777215, and the setter drops the top byte. The default 810600 fits in three bytes and
        /// round-trips unchanged.
        /// </summary>
        public int H{
			get{
				byte[] b = new byte[4];
				int i = 8;
				b[0] = this.PrimitiveModule.ConfigurationBuffer[i];
				b[1] = this.PrimitiveModule.ConfigurationBuffer[i+1];
				b[2] = this.PrimitiveModule.ConfigurationBuffer[i+2];
				b[3] = 0;
				return System.BitConverter.ToInt32(b, 0);
			}
			set{
				byte[] b;
				int i = 8;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}
		
		/// <summary>
		/// Each Address setter stores the low three bytes of a pin address at its own offset (T 11,
		/// UR 14, xs 17, H 20, Hs 23, Hw 26, E 29, EO 33), so addresses must fit in 24 bits.
		/// </summary>
		public int AddressT{
			set{
				byte[] b;
				int i = 11;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}
		
		public int AddressUR{
			set{
				byte[] b;
				int i = 14;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}
		
		public int AddressXs{
			set{
				byte[] b;
				int i = 17;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}
		
		public int AddressH{
			set{
				byte[] b;
				int i = 20;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}

		public int AddressHs{
			set{
				byte[] b;
				int i = 23;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}
		
		public int AddressHw{
			set{
				byte[] b;
				int i = 26;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}
		
		public int AddressE{
			set{
				byte[] b;
				int i=29;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}

		/// <summary>
		/// Turns a bit index into a one-bit mask at offset 32; for example, bit 3 gives 0x08, while
		/// the byte cast leaves 0 for indexes 8 to 31.
		/// </summary>
		public byte MaskE{
			 set{ 
				this.PrimitiveModule.ConfigurationBuffer[32]=(byte)(1<<value);
			}
		}

		public int AddressEO{
			set{
				byte[] b;
				int i=33;
				b = System.BitConverter.GetBytes(value);
				this.PrimitiveModule.ConfigurationBuffer[i] = b[0];
				this.PrimitiveModule.ConfigurationBuffer[i+1] = b[1];
				this.PrimitiveModule.ConfigurationBuffer[i+2] = b[2];
			}
		}

		/// <summary>
		/// Same encoding as MaskE, at offset 36.
		/// </summary>
		public byte MaskEO{
			 set{ 
				this.PrimitiveModule.ConfigurationBuffer[36]=(byte)(1<<value);
			}
		}         

		#endregion ** CONFIG BUILDERS **

		/// <summary>
		/// Lo uso se sto caricando da risorse, ovvero devo creare un blocco di 
		/// default
		/// </summary>
		public static EnthalpyBlock CreateForLibrary()
		{
			EnthalpyBlock b=new EnthalpyBlock();
			
			// Rimuovo i pins di default
			b.Pins=new ArrayList();
			b.Pins.Clear();
			b.Pins.Add(new RalroVio.Controls.Pin("T",Pin.Types.Input,false,0,0));
			b.Pins.Add(new RalroVio.Controls.Pin("UR",Pin.Types.Input,false,2,0));
			b.Pins.Add(new RalroVio.Controls.Pin("H",Pin.Types.Input,true,0,4));
			b.Pins.Add(new RalroVio.Controls.Pin("xs",Pin.Types.Input,true,1,4));
			b.Pins.Add(new RalroVio.Controls.Pin("Hs",Pin.Types.Input,true,3,4));
			b.Pins.Add(new RalroVio.Controls.Pin("Hw",Pin.Types.Input,true,4,4));
			
			b.Pins.Add(new RalroVio.Controls.Pin("E",Pin.Types.Output,false,5,0));
			b.Pins.Add(new RalroVio.Controls.Pin("EO",Pin.Types.Output,true,5,4));
			   
			// Must follow the pin list, since SetPinEU finds pins by name.
			EnthalpyBlock.SetPinEU(b);
			
			// Setto lo stile
			b.BlockShape=BlockShapes.T;
			
			// Setto il nome di default
			b.Name="Enthalpy?";
			
			// Custom image
			b.ImageResource="IMG_ENT";

			// Setto l'identifier name
			b.Identifier=101;

			b.GetPin("EO").HaveToConnect = false;
			
			return b;
		}

		/// <summary>
		/// Looks each pin up by name, so the block must already have UR, T, xs, H, Hs and Hw.
		/// Formula and InvFormula are inverses: applying Me/100 and then Me*100 gives back the
		/// starting value.
		/// </summary>
		public static void SetPinEU(SketchBlock block){
			// Setto le unità di misura e le strutture
			Pin p;
			
			p = block.GetPin("UR");
			p.EU = "%";
			p.Formula = "Me/100";
			p.InvFormula = "Me*100";
			p.MinValue = 0;
			p.MaxValue = 10000;
			p.Digits = 1;
			
			p = block.GetPin("T");
			p.EU = "°C";
			p.Formula = "Me/100";
			p.InvFormula = "Me*100";
			p.MinValue = -2000;
			p.MaxValue = 32767;
			p.Digits = 1;
			
			p = block.GetPin("xs");
			p.EU = "g/kg";
			p.Formula = "Me/100";
			p.InvFormula = "Me*100";
			p.MinValue = 0;
			p.MaxValue = 1000;
			p.Digits = 1;
			
			p = block.GetPin("H");
			p.EU = "kJ/kg";
			p.Formula = "Me/100";
			p.InvFormula = "Me*100";
			p.MinValue = -1000;
			p.MaxValue = 12000;
			p.Digits = 1;
			
			p = block.GetPin("Hs");
			p.EU = "kJ/kg";
			p.Formula = "Me/100";
			p.InvFormula = "Me*100";
			p.MinValue = -1000;
			p.MaxValue = 12000;
			p.Digits = 1;
			
			p = block.GetPin("Hw");
			p.EU = "kJ/kg";
			p.Formula = "Me/100";
			p.InvFormula = "Me*100";
			p.MinValue = -1000;
			p.MaxValue = 12000;
			p.Digits = 1;
		}

		
		
		/// <summary>
		/// Crea e cerca di mantenere il riferimento al modulo primitivo che lo rappresenta
		/// </summary>
		public EnthalpyBlock()
		{
			// Setto l'indice del primitivo
			this.PrimitiveModule.ISC = 11;
			// Allocated first, because the H assignment below writes into this buffer.
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			
			// Defaulta nulli
			this.Mask = 0;
			this.MaskAddress = 0;
			this.Cycles = 0;
			// Default del modulo
			this.H = 810600;
			// AnalyzePinAndFillCfgBuffer raises values of 1500 or less to 1500, so 1800 is kept.
			this.QuantumTime = 1800;
			this.StackSegment = 0;
			
			// Help
			this.Help1 = "intro_enthalpy.htm";
			this.Help2 = "configuration_enthalpy.htm";
			this.Help3 = "";
		}
		
		/// <summary>
		/// Chiamato dopo il caricamento da file, safa i dati relativi ad ogni pin dopo aver 
		/// propagato tutte le informazioni.
		/// </summary>
		public override void FillPinsbyHMI(){
			// Se ho già fatto il parsing di controllo esco
			if (this.EUHMIParsed){
				// The flag stays true while the loops below run, so a linked block that calls back
				// into this one stops here instead of recursing without end.
				return;
			}
			
			// Setto i dati scalabili
			EnthalpyBlock.SetPinEU(this);
			
			this.EUHMIParsed = true;
			// Output
            Pin p_ref = GetPin("H");
            // For each pin the reference pin enumerates, FillPinByPin gets that pin with the
            // reference, and the pin's parent refills its own pins when it is another block.
            foreach (Pin p in p_ref){
            	 SketchBlock.FillPinByPin(p, p_ref);
            	 
	            // Sistemo il parent riferito a quello da cui l'ho ereditato
	            if (p.Parent != this){
	            	p.Parent.FillPinsbyHMI();
	            }
            }
            
            // Output
            p_ref = GetPin("Hs");
            foreach (Pin p in p_ref){
            	 SketchBlock.FillPinByPin(p, p_ref);
            	 
	            // Sistemo il parent riferito a quello da cui l'ho ereditato
	            if (p.Parent != this){
	            	p.Parent.FillPinsbyHMI();
	            }
            }
            
            // Output
            p_ref = GetPin("Hw");
            foreach (Pin p in p_ref){
            	 SketchBlock.FillPinByPin(p, p_ref);
            	 
	            // Sistemo il parent riferito a quello da cui l'ho ereditato
	            if (p.Parent != this){
	            	p.Parent.FillPinsbyHMI();
	            }
            }
            
            // Output
            p_ref = GetPin("xs");
            foreach (Pin p in p_ref){
            	 SketchBlock.FillPinByPin(p, p_ref);
            	 
	            // Sistemo il parent riferito a quello da cui l'ho ereditato
	            if (p.Parent != this){
	            	p.Parent.FillPinsbyHMI();
	            }
            }

			// Cleared on exit so the next call runs in full again.
			this.EUHMIParsed = false;
		}
		
		/// <summary>
		/// First raises QuantumTime to at least 1500 (1200 becomes 1500), then reads each pin's
		/// current AbsoluteAddress, so pins must be addressed before this runs.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer(){
		   
			// Controllo il tempo di quanto
			if (this.QuantumTime <=1500)
				 this.QuantumTime = 1500;
			
			this.AddressT = GetPin("T").AbsoluteAddress;
			this.AddressUR = GetPin("UR").AbsoluteAddress;
			this.AddressXs = GetPin("xs").AbsoluteAddress;
			this.AddressH = GetPin("H").AbsoluteAddress;
			this.AddressHs = GetPin("Hs").AbsoluteAddress;
			this.AddressHw = GetPin("Hw").AbsoluteAddress;

			Pin p = GetPin("E");
			// The dummy address and bit are written onto the pin itself, so the pin and the buffer
			// agree.
			if (p.Hide) {
				p.AbsoluteAddress = DummyTrueAddress;
				p.Bit = DummyTrueBit;
			}
			this.AddressE =  p.AbsoluteAddress;
			this.MaskE = p.Bit;
			
			p= GetPin("EO");
			if (p.Hide) {
				p.AbsoluteAddress = DummyTrueAddress;
				p.Bit = DummyTrueBit;
			}
			// EO gets the same substitution, then its address goes to offset 33 and its mask to
			// 36.
			this.AddressEO = p.AbsoluteAddress;
			this.MaskEO = p.Bit;

			
		}

        #endregion

    }
}
