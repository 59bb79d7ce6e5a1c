/*
 * Defines the PLC variable nodes of the HMI tree: a common base holding code, address, length, bit
 * and data type, plus analog, digital, clock, time, date and buffer subclasses. Syncro copies
 * editable settings from another node of the same class and chains to the base version first.
 * FillFromProperty does the same from a Property. Clone copies a node by a binary serialization
 * round trip in memory. The analog and digital nodes compute the widest value text, whose length
 * HMINode.SetDisplayString uses to place the value on the display.
 */
using System;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for HMIBaseNode.
	/// </summary>
	public class HMIBaseNode : HMINode
	{
		// campi comuni a tutti
		[BinSerializable(110)]
		public int Code;
		[BinSerializable(111)]
		public int Address;
		[BinSerializable(112)]
		public int Len;
		[BinSerializable(113)]
		public int Bit;

		/// <summary>
		/// Type is the native PLC type and CanonicalType the presented type; the OPC item fill
		/// turns them into NativeDataType and CanonicalDataType, and marks a plain base node as a
		/// buffer when Type has the 64 bit set.
		/// </summary>
		[BinSerializable(115)]
		public Pin.Types Type;
		[BinSerializable(116)]
		public Pin.Types CanonicalType;

		[BinSerializable(117)]
		public bool ModifyByReset;
		[BinSerializable(118)]
		public bool RightAlign;
		[BinSerializable(119)]
		public bool HasBitmap;
		[BinSerializable(120)]
		public bool ReservedBool11;
		[BinSerializable(121)]
		public int ReservedInt10;
		[BinSerializable(122)]
		public int ReservedInt11;
		[BinSerializable(123)]
		public string ReservedString;

		/// <summary>
		/// Runs after the HMINode constructor, so these values replace its defaults; subclass
		/// constructors then replace Type, CanonicalType or AccessLevel in turn.
		/// </summary>
		public HMIBaseNode()
		{
			Code = 1;
			Address = 0;
			Len = 1;
			Bit = 0;
			ReservedString = "";
			HasBitmap = false;
			ModifyByReset = false;
			RightAlign = true;
			Syncronize = true;
			Type = Pin.Types.BinT;
			CanonicalType = Pin.Types.BinT;
			SamplingTime = 1000;
		}

 		/// <summary>
 		/// The cast comes first, so a node of another class throws InvalidCastException before
 		/// anything is copied. CanonicalType, the flags and the reserved fields keep their current
 		/// values.
 		/// </summary>
 		public override void Syncro(HMINode node)
		{
			HMIBaseNode src = (HMIBaseNode)node;
			base.Syncro(node);
			Xaml	= src.Xaml;
			Code	= src.Code;
			Address	= src.Address;
			Len		= src.Len;
			Bit		= src.Bit;
			Type	= src.Type;
			SamplingTime = src.SamplingTime;
		}
		/// <summary>
		/// Only name, remark and native type are taken; Address, Bit, Len and Code stay as they
		/// were.
		/// </summary>
		public virtual void FillFromProperty(Property propfromcopy)		// copia il contenuto di una proprietà nella variabile (escludendo il punto)
		{
			Remark	= propfromcopy.Remark;
			Name	= propfromcopy.Name;
			Type	= propfromcopy.Type;            
		}
	}

	[FileVersion("CFG_V01")]
	public class HMIAnalogNode : HMIBaseNode
	{
		[BinSerializable(200)]
		public string EU;
		[BinSerializable(201)]
		public string Formula;
		[BinSerializable(202)]
		public string InvFormula;
		[BinSerializable(203)]
		public ushort Digits;
		[BinSerializable(204)]
		public double Deadband;
		[BinSerializable(205)]
		public double MinValue;
		[BinSerializable(206)]
		public double MaxValue;
		[BinSerializable(207)]
		public double IncDecValue;

		/// <summary>
		/// Declared with new, so it only hides object.ToString: calls through an object or HMINode
		/// reference get the inherited text. Address 0x1A2B with Len 2 gives "Analog 001A2B:2".
		/// </summary>
		public new string ToString()
		{
			return string.Format("Analog {0:X6}:{1}", this.Address, this.Len);
		}
		/// <summary>
		/// Restituisce il valore minimo della formula
		/// </summary>
		public double MinFormulaValue
		{
			// Evaluates Formula with the variable Me bound to MinValue, giving the scaled lower
			// limit; a null or empty Formula returns MinValue unchanged. A new parser is built on
			// every read.
			get
			{
				if (Formula != null && Formula != "")
				{
					LorleLor.Math.DoubleParser te = new LorleLor.Math.DoubleParser();
					te.AddVariable("Me", MinValue);

					return (te.Evaluate(Formula));
				}
				return this.MinValue;
			}
		}
		/// <summary>
		/// Restituisce il valore massimo della formula
		/// </summary>
		public double MaxFormulaValue
		{
			// Same as MinFormulaValue, with Me bound to MaxValue.
			get
			{
				if (Formula != null && Formula != "")
				{
					LorleLor.Math.DoubleParser te = new LorleLor.Math.DoubleParser();
					te.AddVariable("Me", MaxValue);

					return (te.Evaluate(Formula));
				}
				return this.MaxValue;
			}
		}



		public HMIAnalogNode()
		{
			this.EU				= "";
			this.Formula		= "";
			this.InvFormula		= "";
			this.MinValue		= 0;
			this.MaxValue		= 0;
			this.Deadband		= 0;
			this.Digits			= 0;
			IncDecValue			= 1;
			// eucode 16 lies outside the codes below 16 that GetStandardDisplayString sends to
			// GetStandardEUDisplayString, so the width comes from the formatted limits instead.
			this.eucode			= 16;																	// valore da modificare da internal
			this.AccessLevel	= 200;// internal user ha 200
			CanonicalType		= Pin.Types.DWord;
		}
		/// <summary>
		/// Sets neither AccessLevel nor CanonicalType, so a node built by name keeps AccessLevel 0
		/// from HMINode and CanonicalType BinT from HMIBaseNode rather than 200 and DWord.
		/// </summary>
		public HMIAnalogNode(string name)
		{
			this.EU			= "";
			this.Formula	= "";
			this.InvFormula = "";
			this.MinValue	= 0;
			this.MaxValue	= 0;
			this.Deadband	= 0;
			this.Digits		= 0;
			IncDecValue		= 1;
			this.eucode		= 16;
			Name			= name;
		}

		/// <summary>
		/// genera la stringa di formato per ShowInput
		/// </summary>
		public string Format
		{
			// Builds a composite format with Digits zeros after the point: Digits 2 turns "{0:#0"
			// into "{0:#0." padded to "{0:#0.00}", so 3.14159 prints as "3.14"; Digits 0 gives
			// "{0:#0}". The #0 keeps at least one integer digit.
			get
			{
				string st= "{0:#0";
				if(Digits >0)
					st += ".";
				st = st.PadRight(Digits+st.Length, '0');
				st += "}" ;
				return st;
			}
		}

		public override void FillFromProperty(Property propfromcopy)		// copia il contenuto di una proprietà nella variabile (escludendo il punto)
		{
			base.FillFromProperty(propfromcopy);
			this.EU = propfromcopy.EU;
			MinValue	= propfromcopy.MinValue;
			MaxValue	= propfromcopy.MaxValue;
			InvFormula	= propfromcopy.InvFormula;
			Formula		= propfromcopy.Formula;
			Digits		= propfromcopy.Digits;
			Deadband	= propfromcopy.Deadband;
		}

		/// <summary>
		/// genera la stringa di formato per ShowInput senza considerare la lunghezza max
		/// </summary>
		public string CompleteFormat
		{
			get
			{
				// Digits 2 and EU "bar" give "{0:#0.00} bar".
				return Format+" "+EU;
			}
		}

		/// <summary>
		/// genera la stringa di formato per print
		/// </summary>
		public string FormatC
		{
			get
			{
				// printf-style counterpart of Format: Digits 2 gives "%.2f", while Digits 0 gives
				// plain "%f" with no explicit precision.
				string st= "%";
				if(Digits >0)
					st += "."+Digits.ToString();
				st += "f";
				return st;
			}
		}

		/// <summary>
		/// IncDecValue is the one analog field not copied here.
		/// </summary>
		public override void Syncro(HMINode node)
		{
			base.Syncro(node);
			HMIAnalogNode snode = (HMIAnalogNode)node;	
			this.EU = snode.EU;
			Formula = snode.Formula;
			InvFormula = snode.InvFormula;
			Digits = snode.Digits;
			MinValue = snode.MinValue;
			MaxValue = snode.MaxValue;
			Deadband = snode.Deadband;
		}

		public override object Clone()
		{
			System.IO.MemoryStream memstr = new System.IO.MemoryStream();
			LorleLor.Serialization.BinarySerializer bs;
			bs = new BinarySerializer();
			bs.Serialize(memstr, this);
			// Serialize leaves the stream at its end, so Position must go back to 0 before
			// Deserialize can read the node.
			memstr.Position = 0;
			HMIAnalogNode clone = (HMIAnalogNode)bs.Deserialize(memstr);
			memstr.Close();
			return clone;
		}

		public override string GetStandardDisplayString()
		{
            // Codes below 16 select the fixed texts of GetStandardEUDisplayString; 16, set by both
            // constructors, falls through to the formula-based width.
            if (eucode < 16)
                return GetStandardEUDisplayString(this.Type);                   // se è uno dei casi standard tratto il numero come negli altri casi
            // calcolo al volo il valore massimo con formula
			LorleLor.Math.DoubleParser te = new LorleLor.Math.DoubleParser();

			te.AddVariable("Me", this.MinValue);
			// MinFormulaValue and MaxFormulaValue return the raw limits when Formula is empty.
			double minvalue = this.MinFormulaValue;
			te.SetVariableValue("Me", this.MaxValue);
			double maxvalue = this.MaxFormulaValue;
			/// confronto la lunghezza con > valutando tutte le cifre a sx della virgola e numero dei decimali
			string minstr = string.Format(Format+EU, minvalue);
			string maxstr = string.Format(Format+EU, maxvalue);
			if(maxstr.Length > minstr.Length)
				return maxstr;
			else
				return minstr;
		}
	}

	[FileVersion("CFG_V01")]
	public class HMIClockNode : HMIBaseNode
	{
		public HMIClockNode()
		{
			// AccessLevel 200 matches the analog and digital default constructors; time, date and
			// buffer nodes keep 0.
			AccessLevel	= 200;
		}

		public override void Syncro(HMINode node)
		{
			base.Syncro(node);
			// The cast copies nothing; it only makes the call throw when node is not an
			// HMIClockNode.
			HMIClockNode snode = (HMIClockNode)node;	
		}

		public override object Clone()
		{
			System.IO.MemoryStream memstr = new System.IO.MemoryStream();
			LorleLor.Serialization.BinarySerializer bs;
			bs = new BinarySerializer();
			bs.Serialize(memstr, this);
			memstr.Position = 0;
			HMIClockNode clone = (HMIClockNode)bs.Deserialize(memstr);
			memstr.Close();
			return clone;
		}
	}

	[FileVersion("CFG_V01")]
	public class HMITimeNode : HMIBaseNode
	{
		/// <summary>
		/// Keeps the HMIBaseNode defaults: Type and CanonicalType BinT, AccessLevel 0.
		/// </summary>
		public HMITimeNode()
		{
		}
		
		public override void Syncro(HMINode node)
		{
			base.Syncro(node);
			// Used only as a type check; no time-specific fields exist to copy.
			HMITimeNode snode = (HMITimeNode)node;	
		}

		public override object Clone()
		{
			System.IO.MemoryStream memstr = new System.IO.MemoryStream();
			LorleLor.Serialization.BinarySerializer bs;
			bs = new BinarySerializer();
			bs.Serialize(memstr, this);
			memstr.Position = 0;
			HMITimeNode clone = (HMITimeNode)bs.Deserialize(memstr);
			memstr.Close();
			return clone;
		}
	}

	[FileVersion("CFG_V01")]
	public class HMIDateNode : HMIBaseNode
	{
		/// <summary>
		/// Keeps the HMIBaseNode defaults, as HMITimeNode does.
		/// </summary>
		public HMIDateNode()
		{
		}

		public override void Syncro(HMINode node)
		{
			base.Syncro(node);
			HMIDateNode snode = (HMIDateNode)node;	
		}

		public override object Clone()
		{
			System.IO.MemoryStream memstr = new System.IO.MemoryStream();
			LorleLor.Serialization.BinarySerializer bs;
			bs = new BinarySerializer();
			bs.Serialize(memstr, this);
			memstr.Position = 0;
			HMIDateNode clone = (HMIDateNode)bs.Deserialize(memstr);
			memstr.Close();
			return clone;
		}
	}

	[FileVersion("CFG_V01")]
	public class HMIBufferNode : HMIBaseNode
	{
		public HMIBufferNode()
		{
		}

		public override void Syncro(HMINode node)
		{
			base.Syncro(node);
			// Used only as a type check; Address, Len and Code come from base.Syncro.
			HMIBufferNode snode = (HMIBufferNode)node;	
		}

		public override object Clone()
		{
			System.IO.MemoryStream memstr = new System.IO.MemoryStream();
			LorleLor.Serialization.BinarySerializer bs;
			bs = new BinarySerializer();
			bs.Serialize(memstr, this);
			memstr.Position = 0;
			HMIBufferNode clone = (HMIBufferNode)bs.Deserialize(memstr);
			memstr.Close();
			return clone;
		}
	}
	
	[FileVersion("CFG_V01")]
	public class HMIDigitalNode : HMIBaseNode
	{
		[BinSerializable(200)]
		public string OneText;
		[BinSerializable(201)]
		public string ZeroText;

		/// <summary>
		/// Shows Bit instead of Len: Address 0x10 with Bit 3 gives "Digital 000010:3". Like the
		/// analog version it hides object.ToString rather than overriding it.
		/// </summary>
		public new string ToString()
		{
			return string.Format("Digital {0:X6}:{1}", this.Address, this.Bit);
		}
		public HMIDigitalNode()
		{
			this.OneText	= "ON";
			this.ZeroText	= "OFF";
			this.eucode		= 16;
			Type			= Pin.Types.Bit;
			CanonicalType	= Pin.Types.Bit;
			AccessLevel		= 200;
		}
		/// <summary>
		/// As with the analog node, the named constructor leaves Type and CanonicalType at BinT and
		/// AccessLevel at 0.
		/// </summary>
		public HMIDigitalNode(string name)
		{
			this.OneText	= "ON";
			this.ZeroText	= "OFF";
			this.eucode		= 16;
			Name			= name;
		}

		public override void Syncro(HMINode node)
		{
			base.Syncro(node);
			HMIDigitalNode snode = (HMIDigitalNode)node;	
			OneText = snode.OneText;
			ZeroText = snode.ZeroText;
		}

		public override object Clone()
		{
			System.IO.MemoryStream memstr = new System.IO.MemoryStream();
			LorleLor.Serialization.BinarySerializer bs;
			bs = new BinarySerializer();
			bs.Serialize(memstr, this);
			memstr.Position = 0;
			HMIDigitalNode clone = (HMIDigitalNode)bs.Deserialize(memstr);
			memstr.Close();
			return clone;
		}

		public override void FillFromProperty(Property propfromcopy)		// copia il contenuto di una proprietà nella variabile (escludendo il punto)
		{
			base.FillFromProperty(propfromcopy);
			// The state texts replace the defaults "ON" and "OFF" and can be null if the Property
			// holds null, which GetStandardDisplayString would then dereference.
			OneText = propfromcopy.OneText;
			ZeroText = propfromcopy.ZeroText;
		}

		public override string GetStandardDisplayString()
		{
			if (eucode < 16)
				return GetStandardEUDisplayString(Type);                   // se è uno dei casi standard tratto il numero come negli altri casi

			// Returns the longer state text so the display reserves room for either state; with
			// the defaults the result is "OFF", and equal lengths also return ZeroText.
			if((OneText.Length) > (ZeroText.Length))
				return OneText;
			else
				return ZeroText;
		}

	}
}
