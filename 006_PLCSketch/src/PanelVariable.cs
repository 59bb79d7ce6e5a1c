/*
 * Describes one panel variable: its address and type, how its raw value is scaled by a formula,
 * its range and units, and its binary, enum or bit texts. GetStandardEUDisplayString, which
 * ToString also uses, builds the widest text the variable can show. It does this by formatting
 * both ends of the range with Format, or by picking the longest fixed text. The static helpers
 * split enum strings that are stored as one 'ÿ'-separated string.
 */
using LorleLor.Math;
using LorleLor.Serialization;
using RalroVio.Controls;
using System;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class PanelVariable
	{
		[BinSerializable(0)]
		public int Code;

		[BinSerializable(1)]
		public int Address;

		[BinSerializable(2)]
		public int Len;

		[BinSerializable(3)]
		public int Bit;

		[BinSerializable(4)]
		public Pin.Types Type;

		[BinSerializable(5)]
		public OperatorPanel.Protocols Protocol;

		[BinSerializable(6)]
		public byte EUCode;

		[BinSerializable(7)]
		public bool BinaryFormat;

		[BinSerializable(8)]
		public byte Base;

		[BinSerializable(10)]
		public bool ModifyByReset;

		[BinSerializable(11)]
		public bool RightAlign;

		[BinSerializable(12)]
		public HMI.AccessRights AccessRights;

		[BinSerializable(13)]
		public int StartData;

		[BinSerializable(200)]
		public string EU;

		[BinSerializable(201)]
		public string Formula;

		[BinSerializable(203)]
		public ushort Digits;

		[BinSerializable(205)]
		public double MinValue;

		[BinSerializable(206)]
		public double MaxValue;

		[BinSerializable(207)]
		public double IncDecValue;

		[BinSerializable(210)]
		public string OneText;

		[BinSerializable(211)]
		public string ZeroText;

		[BinSerializable(220)]
		public bool EnterMode;

		[BinSerializable(221)]
		public bool CyclicMode;

		[BinSerializable(222)]
		public bool EnumMode;

		[BinSerializable(223)]
		public bool ReservedBool2;

		[BinSerializable(224)]
		public bool ReservedInt1;

		[BinSerializable(225)]
		public bool ReservedInt2;

		[BinSerializable(226)]
		public string EnumStrings;

		/// <summary>
		/// Builds a composite format with at least one integer digit and Digits decimals: Digits 0
		/// gives {0:#0}, Digits 1 gives {0:#0.0} and Digits 3 gives {0:#0.000}. The padding width
		/// counts the decimal point, so each zero added is one decimal place.
		/// </summary>
		public string Format
		{
			get
			{
				string text = "{0:#0";
				if (Digits > 0)
				{
					text += ".";
				}
				int totalWidth = Digits + text.Length;
				text = text.PadRight(totalWidth, '0');
				return text + "}";
			}
		}

		public PanelVariable()
		{
			CyclicMode = false;
			EnterMode = false;
			EnumStrings = "";
			EnumMode = false;
			OneText = "1";
			ZeroText = "0";
			EU = "°C";
			AccessRights = HMI.AccessRights.READABLE;
			Type = Pin.Types.WORD;
			Formula = "Me/100";
			Digits = 1;
			EU = "°C";
			StartData = -1;
			Code = 0;
			IncDecValue = 1.0;
			RightAlign = true;
			MinValue = 0.0;
			MaxValue = 10000.0;
			BinaryFormat = false;
			Address = 224;
			Protocol = OperatorPanel.Protocols.EZ80;
			Base = 10;
			EUCode = byte.MaxValue;
		}

		public string GetStandardEUDisplayString(Pin.Types type)
		{
			// EU codes 0 to 7 use the compiler's standard unit text; the default EUCode of
			// byte.MaxValue falls through to the checks below.
			if (EUCode <= 7)
			{
				return PanelCompiler.CompilingPanel.GetStandardEU(EUCode).GetStandardDisplayString();
			}
			if (Type != Pin.Types._byte && Type != Pin.Types.BitN)
			{
				if (!BinaryFormat && !EnumMode)
				{
					// Evaluates Formula with Me set to each end of the range. With the defaults,
					// Me/100 over 0 to 10000 gives 0 and 100, which format as 0.0°C and 100.0°C,
					// and with RightAlign the longer one is returned with a leading space.
					DoubleParser doubleParser = new DoubleParser();
					doubleParser.AddVariable("Me", MinValue);
					double num = doubleParser.Evaluate(Formula);
					doubleParser.SetVariableValue("Me", MaxValue);
					double num2 = doubleParser.Evaluate(Formula);
					string text = "";
					string text2 = "";
					text = string.Format(Format + EU, num);
					text2 = string.Format(Format + EU, num2);
					if (text2.Length > text.Length)
					{
						text2.ToUpper();
					}
					else
					{
						text.ToUpper();
					}
					if (EU == "°C")
					{
						if (RightAlign)
						{
							text = string.Format(" " + Format + EU, num);
							text2 = string.Format(" " + Format + EU, num2);
						}
						else
						{
							text = string.Format(Format + " " + EU, num);
							text2 = string.Format(Format + " " + EU, num2);
						}
					}
					else
					{
						text = string.Format(Format + EU, num);
						text2 = string.Format(Format + EU, num2);
					}
					if (text2.Length > text.Length)
					{
						return text2;
					}
					return text;
				}
				if (BinaryFormat)
				{
					// Base 2 pads the longer of the truncated range ends with zeros to eight
					// digits per Pin.TypeLen entry of the type. Other bases return the longer one
					// upper-cased, and Convert.ToString accepts only bases 2, 8, 10 and 16.
					if (Base == 2)
					{
						string value = Convert.ToString((long)MinValue, Base);
						string value2 = Convert.ToString((long)MaxValue, Base);
						if (value2.Length > value.Length)
						{
							return value2.PadLeft(8 * Pin.TypeLen[(int)Type], '0');
						}
						return value.PadLeft(8 * Pin.TypeLen[(int)Type], '0');
					}
					if (Base == byte.MaxValue)
					{
						return "".PadLeft(Pin.TypeLen[(int)Type], 'A');
					}
					string text3 = Convert.ToString((long)MinValue, Base);
					string text4 = Convert.ToString((long)MaxValue, Base);
					if (text4.Length > text3.Length)
					{
						return text4.ToUpper();
					}
					return text3.ToUpper();
				}
				return FindLongestEnumString(EnumStrings);
			}
			// BitN shows Len characters; other byte variables show the longer of OneText and
			// ZeroText, with ZeroText winning ties.
			if (Type == Pin.Types.BitN)
			{
				return "".PadRight(Len, 'A');
			}
			if (OneText.Length > ZeroText.Length)
			{
				return OneText;
			}
			return ZeroText;
		}

		public override string ToString()
		{
			return string.Format("{0}", GetStandardEUDisplayString(Type));
		}

		public static string FindLongestEnumString(string enumstrings)
		{
			string[] array = enumstrings.Split('ÿ');
			string text = "";
			for (int i = 0; i < array.Length; i++)
			{
				// The >= keeps the last of equally long segments; an empty input gives one empty
				// segment and returns an empty string.
				if (array[i].Length >= text.Length)
				{
					text = array[i];
				}
			}
			return text;
		}

		public static System.Collections.ArrayList GetEnumStringsList(string enumstrings)
		{
			string[] array = enumstrings.Split('ÿ');
			System.Collections.ArrayList arrayList = new System.Collections.ArrayList();
			for (int i = 0; i < array.Length; i++)
			{
				arrayList.Add(array[i]);
			}
			return arrayList;
		}
	}
}
