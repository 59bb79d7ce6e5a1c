/*
 * Defines four tag kinds derived from NMStag. Binary, enumerated and time tags pack Code and
 * Address, plus Len for binary tags, into a hex Source string and parse it back, while the direct
 * tag stores Source verbatim in strAddress. Binary, enumerated and direct tags also map
 * AnalogDataType onto CanonicalDataType. Each constructor sets its ID and default type.
 */
using System;
using System.Collections;
using System.ComponentModel;

using CalvoRix;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace QUASAREN
{
	[FieldSchemaAttribute("OPCSketch.Namespace.tag")]
	public class NMSbinary: NMStag
	{
		#region proprietà
		[FieldTextAttribute("Source")] public string Source
		{
			get 
			{return (string.Format("{0:x}!{1:x}:{2}",Code, Address, Len));}					
			set											
			{
				try
				{
					// The split keeps at most three parts. For example "1!1000:2" gives Code 0x1,
					// Address 0x1000 and Len 2. Extra separators stay inside the third part and
					// make its parse fail, and the catch then silently drops that failure.
					string[] parms = value.Split(new Char[] {'!', ':', '.'}, 3);
					if (parms.Length == 3)							
					{
						Code = Convert.ToUInt16(parms[0], 16);
						Address = Convert.ToUInt32(parms[1], 16);
						ushort laddr = Convert.ToUInt16(parms[2], 16);
						// Len outside 1..8 falls back to 1. The getter prints Len in decimal and
						// the setter reads it as hex, and the two agree for every value in this
						// range.
						if ( laddr >= 1 && laddr <= 8)
						{
							Len = laddr;
						}
						else
						{
							Len = 1;
						}
					}
				}
			catch{}
			}
		}
		[FieldComboAttribute("BinaryDataType")]	public ushort AnalogDataType 
		{
			get { return CanonicalDataType;}
			set { CanonicalDataType = value;}
		}
		#endregion proprietà

		#region constructors
		public NMSbinary(): base()
		{									
			ID = ID_MASK_BINARY;
			// This sets Code and Address through the parser; the Len assignment below repeats the
			// 2 it already set.
			Source = "1!1000:2";
			CanonicalDataType =17;			
			this.Name = "";
			this.Description = "";
			this.EUInfo = new ArrayList();
			Len = 0x02;
		}
		#endregion constructors
	}

	[FieldSchemaAttribute("OPCSketch.Namespace.tag")]
	public class NMSenumerated: NMStag
	{
		#region proprietà
		[FieldTextAttribute("Source")] public string Source
		{
			get {
				return (string.Format("{0:x}!{1:x}", Code, Address));
			}					
			set											
			{
				try
				{
					// With two parts, "5!1a" gives Code 0x5 and Address 0x1a, and Len is forced to
					// 1 on every successful parse.
					string[] parms = value.Split(new Char[] {'!', '.'}, 2);
					if (parms.Length == 2)							
					{
						Code = Convert.ToUInt16(parms[0], 16);
						Address = Convert.ToUInt32(parms[1], 16);
						Len = 0x01;					
					}
				}
			catch{}
			}
		}
		[FieldComboAttribute("EnumeratedDataType")]	public ushort AnalogDataType 
		{
			get { return CanonicalDataType;}
			set { CanonicalDataType = value;}
		}
		[FieldTextAttribute("Labels")] public string Labels
		{
			// Joins the entries with commas, putting none after the last, so the result splits
			// back into the same list, e.g. "ZERO,NOT ZERO".
			get
			{
				string res = "";
				for (int i=0; i<EUInfo.Count -1 ;i++)
				{
					res = res + EUInfo[i]+",";
				}
				res += EUInfo[EUInfo.Count-1];
				return res; 
			}
			set
			{
				// Each comma-separated piece, up to 255, becomes one EUInfo entry in order,
				// replacing the previous list.
				string[] s = value.Split(new Char[] {','}, 255);
				if (s.Length == 0)
				{
					this.EUInfo = new ArrayList();
					this.EUInfo.Add("ZERO");
					this.EUInfo.Add("NOT ZERO");
				}
				else
				{
					this.EUInfo = new ArrayList();
					for(int i = 0; i < s.Length; i++)
					{
						this.EUInfo.Add(s[i]);
					}
				}
			}
		}
		#endregion proprietà
	
		#region constructors
		public NMSenumerated(): base()
		{									
			ID = ID_MASK_ENUMERATED;
			CanonicalDataType =17;
			this.Name = "";
			this.Description = "";
			Labels = "ZERO,NOT ZERO";
			Len = 0x01;
		}				
		#endregion constructors
	}

	[FieldSchemaAttribute("OPCSketch.Namespace.tag")]
	public class NMSdirect: NMStag
	{
		#region proprietà
		[FieldTextAttribute("strSource")] public string Source 
		{
			// No parsing is done: whatever text is assigned is returned unchanged.
			get { return this.strAddress;}
			set 
			{
				this.strAddress = value;
			}
		}
		[FieldComboAttribute("DirectDataType")]		public ushort AnalogDataType 
		{
			get { return CanonicalDataType;}
			set { CanonicalDataType = value;}
		}
		#endregion proprietà
		#region constructors
		public NMSdirect(): base()
		{									
			ID = 0x04000000;
			this.Source = "";
			CanonicalDataType =17;
			this.Name = "";
			this.Description = "";
			this.EUInfo = new ArrayList();
			Len = 0x02;
		}				
		#endregion constructors
	}

	[FieldSchemaAttribute("OPCSketch.Namespace.tag")]
	public class NMStime: NMStag
	{
		#region proprietà
		[FieldTextAttribute("Source",ExTextBox.Filters.None,20)]	public string Source
		{
			get 
			{return (string.Format("{0:x}!{1:x}",Code, Address));}					
			set											
			{
				// There is no try/catch here, unlike the binary and enumerated setters, so non-hex
				// text raises a FormatException from Convert.
				string[] parms = value.Split(new Char[] {'!', '.'}, 2);
				if (parms.Length == 2)							
				{
					Code = Convert.ToUInt16(parms[0], 16);
					Address = Convert.ToUInt32(parms[1], 16);
				}	
			}
		}
		#endregion proprietà
		#region constructors	
		public NMStime(): base()
		{									
			ID = ID_MASK_TIME;
			CanonicalDataType =7;
			this.EUInfo = new ArrayList();
			this.Name = "time";
			this.Description = "";
		}					
		#endregion constructors
	}
}
