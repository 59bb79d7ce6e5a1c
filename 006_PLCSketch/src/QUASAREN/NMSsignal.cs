/*
 * Defines two tag kinds built on NMStag, an analog and a digital signal, whose fields carry
 * edit-field attributes and numbered binary-serialization attributes. Both expose their PLC
 * location as a "Source" text of hex Code, hex Address and then a length or bit, parsed back into
 * Code, Address, Len and Mask. Each constructor builds EUInfo with two entries (min/max doubles
 * for analog, OFF/ON labels for digital), which the index-based properties rely on.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Reflection.Emit;
using System.Resources;
using System.Xml.Serialization;
using System.Windows.Forms;

using System.ServiceModel;

using C = LorleLor;
using B = RalroVio;

namespace QUASAREN {
//--------------------------------------------------------------------

	[B.Controls.FieldSchema("OPCSketch.Namespace.tag")]
	public class NMSanalog: NMStag {

		private float m_deadband;

		//======================================

        [C.Serialization.BinSerializable(200), B.Controls.FieldCombo("Compute")]
		public byte Signed ;
        [C.Serialization.BinSerializable(201), B.Controls.FieldText("Formula", B.Controls.ExTextBox.Filters.NoSpaces|B.Controls.ExTextBox.Filters.NoCsvChars, 50)]
		public string Formula ;
        [C.Serialization.BinSerializable(202), B.Controls.FieldText("FormulaInv", B.Controls.ExTextBox.Filters.NoSpaces|B.Controls.ExTextBox.Filters.NoCsvChars, 50)]
		public string FormulaInv ;
        [C.Serialization.BinSerializable(203), B.Controls.FieldText("Deadband", B.Controls.ExTextBox.Filters.Decimal | B.Controls.ExTextBox.Filters.NoCsvChars, 15)]
		public float Deadband {
			get {return m_deadband ;}
			// Values below 0 or above 100 are ignored and the previous deadband is kept.
			set {if(value >= 0.0F && value <= 100.0F) m_deadband = value ;}
		}
        [C.Serialization.BinSerializable(204), B.Controls.FieldText("Units")]
		public string EUUnits;
        [C.Serialization.BinSerializable(205), B.Controls.FieldCombo("Format")]
		public string Format ;

        [B.Controls.FieldText("Source")]
		public string Source {
			// For example Code 0x1, Address 0x1A and Len 2 give "1!1a:2".
			get {return string.Format("{0:x}!{1:x}:{2:x}",this.Code,this.Address, this.Len) ;}
			set {
                try {
                    // At most three parts, split on '!', ':' or '.'; text with fewer parts leaves
                    // the tag unchanged.
                    string[] parts = value.Split(new char[] { '!', ':', '.' }, 3);
					if(parts.Length == 3) {
                        this.Code = Convert.ToUInt16(parts[0], 16);
                        this.Address = Convert.ToUInt32(parts[1], 16);
                        UInt16 lg = Convert.ToUInt16(parts[2], 16);
						// A length outside 1..8 becomes 1, so "1!1a:c" sets Len to 1.
						this.Len = (lg >= 1 && lg <= 8) ? lg : (UInt16)1;
					}
				} catch{}
			}
		}

		[B.Controls.FieldCombo("AnalogDataType")]
		public UInt16 AnalogDataType {
			get {return this.CanonicalDataType ;}
			set {this.CanonicalDataType = value ;}
		}

		[B.Controls.FieldText("Min", B.Controls.ExTextBox.Filters.Decimal, 0)]
		public double MinValue {
			get {return (double)this.EUInfo[0];} 
			set {
				// Min is capped at the current Max: with Max 50, setting Min to 100 stores 50, so
				// the order in which Min and Max are set matters.
				if(value <= (double)this.EUInfo[1]) this.EUInfo[0] = value;
				else this.EUInfo[0] = this.EUInfo[1];	//If Erroneous - assign Max value to Min
			}
		}
		[B.Controls.FieldText("Max", B.Controls.ExTextBox.Filters.Decimal, 0)]
		public double MaxValue {
			get {return (double)this.EUInfo[1];}
			set {
				if(value >= (double)this.EUInfo[0]) this.EUInfo[1] = value;
				else this.EUInfo[1] = EUInfo[0];	//If Erroneous - assign Min value to Max
			}
		}

        public NMSanalog() : base() {
			this.ID				= ID_MASK_ANALOG ;

			this.CanonicalDataType = 4;
			this.Name			= "analog" ;
			this.Description	= "";
			this.Formula		= "";
			this.FormulaInv		= "";
			this.Format			= "%f";
			this.Deadband       = 0;
			
			this.EUInfo = new ArrayList() ;
			this.EUInfo.Add(0.0) ;	//[0] is PLC MIN
			this.EUInfo.Add(0.0) ;	//[1] is PLC MAX
			
			// Both entries start at 0, so Min 0 passes its check, and then Max 65535 passes
			// against Min 0.
			this.MinValue = 0.0 ;
			this.MaxValue = 65535.0 ;
			
			this.EUUnits = "";
			
			this.Signed = 0;
            this.Len = 2 ;
		}
	}	//NMSanalog

//--------------------------------------------------------------------

	[B.Controls.FieldSchema("OPCSketch.Namespace.tag")]
	public class NMSdigital: NMStag {

		/// <summary>
		/// Returns the index of the lowest set bit among bits 0-7 of Mask, e.g. Mask 0x4 gives 2,
		/// or 255 when none of them is set.
		/// </summary>
		public Byte Bit() {
			for(byte i = 0 ; i < 8 ; i++) {
				if((this.Mask & (1 << i)) != 0) return i;
			}
			return 255;
		}

		private string m_source ;

		[B.Controls.FieldText("Source")]
		public string Source {
			get {
				// The bit is written in decimal, while the setter reads it as hex; for bits 0-7
				// both give the same value.
				string s = string.Format("{0:x}!{1:x}:{2}",this.Code,this.Address,this.Bit());	
				this.m_source = s;
				return s;
			}
			set {
				// There is no try here, so a part that is not valid hex throws from Convert.
				string[] parts = value.Split(new char[]{'!', ':', '.'},3);
				if(parts.Length == 3) {
					this.Code = Convert.ToUInt16(parts[0],16);
					this.Address = Convert.ToUInt32(parts[1],16);
					this.Len = 1;
					UInt16 bit = Convert.ToUInt16(parts[2],16);
					// A bit above 7 clears Mask, after which Bit() returns 255.
					if(bit >= 0 && bit <= 7) 
						this.Mask = (UInt32)(1 << bit);
					else this.Mask = 0;
				}
			}
		}

		[B.Controls.FieldCombo("DigitalDataType")]
		public UInt16 AnalogDataType {
			get {return this.CanonicalDataType;}
			set {this.CanonicalDataType = value;}
		}

        [B.Controls.FieldText("LabelOFF")]
		public string LabelOFF {
			get {return (string)this.EUInfo[0];} 
            set { this.EUInfo[0] = value; }
		}
        [B.Controls.FieldText("LabelON")]
		public string LabelON {
			get {return (string)this.EUInfo[1];} 
            set { this.EUInfo[1] = value; }
		}

		public NMSdigital (): base() {
			this.ID				= ID_MASK_DIGITAL;
			this.CanonicalDataType = 17;
			this.Name			= "Digital";
			this.Description	= "" ;
			this.EUInfo = new ArrayList() ;
			this.EUInfo.Add("OFF") ;
			this.EUInfo.Add("ON") ;
			// By default the tag points at bit 0 (Mask 1) of code 1 at ID_MASK_BUFFER.
			this.Address			= ID_MASK_BUFFER;
			this.Code			= 0x1;
			this.Mask			= 0X1;
			this.Len = 1;
		}
	}	//NMSdigital

//--------------------------------------------------------------------

}	//QUASAREN
