/*
 * A TextBox that limits typed characters to a chosen Filter, converts its text to and from a value
 * of the matching type, and raises EnterPress and EscPress on those keys. Setting Filter sets
 * MaxLength for the integer kinds. The KeyPress handler hooked in the constructor lets through
 * only the characters that filter allows, while Value parses the text by the same filter and
 * formats assigned values back into text. ProcessCmdKey and OnKeyDown share m_KeyDownRaised so
 * that KeyDown is raised early and not a second time. WndProc draws a border in BorderColor over
 * FixedSingle boxes after each paint.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.ComponentModel;
using System.Globalization;

namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for ExTextBox.
	/// </summary>
	[ToolboxBitmap(typeof(ExTextBox),"exTextBox.bmp")]
	public class ExTextBox : TextBox
	{
		/// <summary>
		/// Members without an explicit value take consecutive positions from NONE = 0
		/// (VARIABLE_NAME 1, FILE_NAME 2, TELEPHONE_NUMBER 3, HEX_NUMBER 4 and so on). Every switch
		/// in the class compares these values, so an alias behaves exactly like the filter it
		/// equals, and a member inserted mid-list would shift every value after it.
		/// </summary>
		public enum Filters {NONE=0,VARIABLE_NAME,FILE_NAME,TELEPHONE_NUMBER,HEX_NUMBER,UINTEGER_NUMBER,INTEGER_NUMBER,USHORT_NUMBER,SHORT_NUMBER,SBYTE_NUMBER,BYTE_NUMBER,REAL_NUMBER,DOUBLE_NUMBER,DOUBLE_POSITIVENUMBER,REAL_POSITIVENUMBER,REAL_NUMBERTABLE,ONLYTEXT,MATHEXPRESSION,BINARY_NUMBER,TRUEFALSE_NUMBER,UNSIGNEDINT_NUMBERTABLE,SIGNEDINT_NUMBERTABLE,	//Vanno aggiunti al fondo
			// The names 006's dialogs give these same filters (signedinteger and unsignedinteger: the panel variable
			// editor reads their Value as double and ushort; Digital: the debug I/O editors take ON/OFF and A/M;
			// INTEGERS, Int16, NumberUnsigned and UnsignedIntegers: the message block, scenario, exchange variable
			// and firmware version dialogs cast their Value to int, int, ushort and byte; Numbers: the float ramp).
			All=NONE, ALLANSIWITHCRLF=NONE, AllExcept=NONE, Allname=NONE, AlphaNumericPlusSpace=NONE, AlphaSpace=NONE,
			ANSI=NONE, Any=NONE, ASCII=NONE, CodeString=NONE, DEFAULT=NONE, NoFilter=NONE, None=NONE, none=NONE, Normal=NONE,
			Nothing=NONE, plain=NONE, SplitChar=NONE, Text=NONE, textstring=NONE, Unfiltered=NONE,
			LetterAndNumberWithoutSpace=VARIABLE_NAME, Name=VARIABLE_NAME, NAME=VARIABLE_NAME, noSpaces=VARIABLE_NAME,
			ONLY_NAME=VARIABLE_NAME, VariableName=VARIABLE_NAME, Standardpath=FILE_NAME, ByteHex=HEX_NUMBER, Hex=HEX_NUMBER,
			HEX=HEX_NUMBER, hexa=HEX_NUMBER, Hexadecimal=HEX_NUMBER, HexNumeric=HEX_NUMBER, UnsignedHexadecimal=HEX_NUMBER,
			BYTE=UINTEGER_NUMBER, Char_1234567890=UINTEGER_NUMBER, decimalOnly=UINTEGER_NUMBER, Digit=UINTEGER_NUMBER,
			HZ=UINTEGER_NUMBER, INTEGERS=INTEGER_NUMBER, NUM_INT=UINTEGER_NUMBER,
			Number=UINTEGER_NUMBER, NUMBER=UINTEGER_NUMBER, Numbers=REAL_NUMBER, NumberUnsigned=USHORT_NUMBER,
			NumericInteger10000=USHORT_NUMBER, NumericInteger255=BYTE_NUMBER, NumericInteger4095=UINTEGER_NUMBER,
			PositiveDecimal=UINTEGER_NUMBER, PositiveInteger=USHORT_NUMBER, PositiveIntegers=UINTEGER_NUMBER,
			UINT=UINTEGER_NUMBER, UNSIGNED_INTEGER=UINTEGER_NUMBER, UnsignedDword=UINTEGER_NUMBER,
			UnsignedInteger=UINTEGER_NUMBER, unsignedinteger=USHORT_NUMBER, UnsignedIntegers=BYTE_NUMBER,
			Dword=INTEGER_NUMBER, SBYTE=INTEGER_NUMBER, signedinteger=DOUBLE_NUMBER, UnsignedWord=USHORT_NUMBER,
			USHORT=USHORT_NUMBER, UShort=USHORT_NUMBER, Ushort=USHORT_NUMBER, Int16=INTEGER_NUMBER, Integers=SHORT_NUMBER,
			Word=SHORT_NUMBER, Bit=BYTE_NUMBER, Digital=ONLYTEXT, Percent=BYTE_NUMBER, ANALOG_CUT_DIGIT=REAL_NUMBER,
			DateTime=REAL_NUMBER, float_num=REAL_NUMBER, REAL=REAL_NUMBER, Double=DOUBLE_NUMBER, DOUBLEREAL=DOUBLE_NUMBER,
			DoublePositive=DOUBLE_POSITIVENUMBER, DOUBLEPOSITIVEREAL=DOUBLE_POSITIVENUMBER, Alpha=ONLYTEXT,
			ALPHANUMERIC=ONLYTEXT, Alphanumeric=ONLYTEXT, AlphaNumericsAscii=ONLYTEXT, Code=MATHEXPRESSION,
			formula=MATHEXPRESSION, Binary=TRUEFALSE_NUMBER, BIT=TRUEFALSE_NUMBER, UnsignedArrays=UNSIGNEDINT_NUMBERTABLE,
			IntegerArrays=SIGNEDINT_NUMBERTABLE,
			// Parts the setpoint and data-logger dialogs OR together; each of their combinations lands on one filter above
			// (Integer|Positive is USHORT_NUMBER, SignedNumeric|Dot and the compensator's Integer|Unsigned (its points show
			// decimals) REAL_NUMBER, NoSpaces|NoCsvChars MATHEXPRESSION). NUMERIC keeps the text as shown: the PID dialog's
			// Windup shows "100.00", the timer and cycle time integers, each read through Convert.
			ALL=NONE, AllowDecimalPoint=NONE, DECIMAL=NONE, DecimalPoint=NONE, DISALLOWED=NONE, Dot=NONE, Integer=TELEPHONE_NUMBER,
			Negative=NONE, NoCsvChars=NONE, UFloating=NONE, Numeric=TELEPHONE_NUMBER, NUMERIC=NONE,
			Positive=INTEGER_NUMBER, Unsigned=REAL_NUMBER, Sign=REAL_NUMBER, AllowSign=REAL_NUMBER,
			Decimal=REAL_NUMBER, Float=REAL_NUMBER, Floating=REAL_NUMBER, IntegerNegative=REAL_NUMBER, Minus=REAL_NUMBER,
			SignedDecimalPoint=REAL_NUMBER, SignedNumeric=REAL_NUMBER, UnsignedNumeric=REAL_POSITIVENUMBER, NATURAL=REAL_POSITIVENUMBER,
			NoSpaces=MATHEXPRESSION,
			// The same for the compensator and stand-alone PID dialogs, which show decimals: INTEGER|NEGATIVE and
			// INT|DECIMAL|NEGATIVE are DOUBLE_NUMBER, INTEGER|FLOAT DOUBLE_NUMBER, INT|DECIMAL|POSITIVE REAL_POSITIVENUMBER (Ti is read as float).
			INTEGER=4, NEGATIVE=12, FLOAT=8, INT=0, POSITIVE=14};
		/// <summary>
		/// Current filter, read by the Filter property, by Value in both directions and by the
		/// KeyPress handler.
		/// </summary>
		private Filters m_Filter;
		public delegate void EnterPressDelegate(object sender,EnterPressEventArgs e);
		/// <summary>
		/// Raised only when a handler is attached, and the Enter character is then swallowed.
		/// </summary>
		public event EnterPressDelegate EnterPress;
		public delegate void EscPressDelegate(object sender, EventArgs e);
		public event EscPressDelegate EscPress;

		/// <summary>
		/// Used by WndProc only while BorderStyle is FixedSingle.
		/// </summary>
		private Color m_BorderColor;
		/// <summary>
		/// Set by ProcessCmdKey after it has raised KeyDown itself without consuming the key; the
		/// next OnKeyDown clears it and skips the base call, so handlers get one KeyDown per key.
		/// </summary>
		private bool m_KeyDownRaised;
		#region Dichiarazioni API
		[DllImport("user32.dll", EntryPoint="SendMessageA")]
		private static extern int SendMessage(IntPtr hwnd, int wMsg, IntPtr wParam, object lParam);
		#endregion
		public ExTextBox()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Goes through the property so the setter runs; NONE falls into its default branch and
			// leaves MaxLength at the TextBox default.
			Filter=Filters.NONE;
			// Character filtering and the Enter and Esc events all hang on this single handler.
			this.KeyPress += new KeyPressEventHandler(ExTextBox_KeyPress);
}//Chiude costruttore
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Components are released only on an explicit Dispose, not when called from a
            // finalizer.
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }
		private System.ComponentModel.Container components;

		#region Codice generato da Progettazione componenti
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// ExTextBox
			// 
			this.Name = "";

		}
		#endregion
		[Description("Tipologia di inserimento consentito dal controllo"),Browsable(true)]
		public Filters Filter
		{
			get
			{
				return m_Filter;
			}
			set
			{
				m_Filter=value;
				// Each integer kind gets the width of its widest text: 4 for "-128", 3 for "255",
				// 5 for "65535", 6 for "-32768", 11 for "-2147483648" and 10 for "4294967295".
				// TRUEFALSE_NUMBER gets 1, and every other filter keeps whatever MaxLength was set
				// before.
				switch(m_Filter)
				{
					default:
					{
                        if (m_Filter == Filters.TRUEFALSE_NUMBER)
                            this.MaxLength = 1;
						break;
					}
					
					case Filters.SBYTE_NUMBER:
					{
						this.MaxLength=4;
						break;
					}

					case Filters.BYTE_NUMBER:
					{
						this.MaxLength=3;
						break;
					}

					case Filters.USHORT_NUMBER:
					{
						this.MaxLength=5;
						break;
					}

					case Filters.SHORT_NUMBER:
					{
						this.MaxLength=6;
						break;
					}

					case Filters.INTEGER_NUMBER:
					{
						this.MaxLength=11;
						break;
					}

					case Filters.UINTEGER_NUMBER:
					{
						this.MaxLength=10;
						break;
					}
				}
			}
		}
		[Description("Colore del bordo"),Browsable(true)]
		public Color BorderColor
		{
			get
			{
				return m_BorderColor;
			}
			set
			{
				m_BorderColor=value;
				// Invalidating brings a WM_PAINT, on which WndProc redraws the border in the new
				// color.
				this.Invalidate(this.ClientRectangle);
			}
		}
		
		/// <summary>
		/// The object returned is boxed as the filter's own type (USHORT_NUMBER gives a ushort,
		/// REAL_NUMBER a float), so callers must unbox to exactly that type.
		/// </summary>
		public object Value
		{
			get
			{
				// Unparseable text never throws here: each numeric branch catches and returns zero
				// of its type. For example, "abc" under INTEGER_NUMBER gives 0, and "300" under
				// BYTE_NUMBER overflows and also gives 0. Filters without a case, such as NONE,
				// the name filters, TELEPHONE_NUMBER and MATHEXPRESSION, return the raw string.
				switch(m_Filter)
				{
					default:
					{
						return this.Text;
					}

					case Filters.TRUEFALSE_NUMBER:
					{
						// Reading has a side effect: any text other than "1", including empty
						// text, is rewritten to "0" before 0 is returned.
						if(this.Text!="1")
						{
							this.Text="0";
							return 0;
						}
						return 1;
					}

					case Filters.INTEGER_NUMBER:
					{
						int nValue;
						try
						{
							nValue=int.Parse(this.Text);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.UINTEGER_NUMBER:
					{
						uint nValue;
						try
						{
							nValue=uint.Parse(this.Text);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.USHORT_NUMBER:
					{
						ushort nValue;
						try
						{
							nValue=ushort.Parse(this.Text);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.SHORT_NUMBER:
					{
						Int16 nValue;
						try
						{
							nValue=Int16.Parse(this.Text);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.BYTE_NUMBER:
					{
						byte nValue;
						try
						{
							nValue=byte.Parse(this.Text);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.SBYTE_NUMBER:
					{
						sbyte nValue;
						try
						{
							nValue=sbyte.Parse(this.Text);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.HEX_NUMBER:
					{
						int nValue;
						try
						{
							// Base-16 parse accepting either letter case, so "ff" and "FF" both
							// give 255.
							nValue=Convert.ToInt32(this.Text,16);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}
					
					case Filters.BINARY_NUMBER:
					{
						int nValue;
						try
						{
							// Base-2 parse, so "00000101" gives 5.
							nValue=Convert.ToInt32(this.Text,2);
						}
						catch
						{
							nValue=0;
						}
						return nValue;
					}

					case Filters.REAL_NUMBERTABLE:
					case Filters.UNSIGNEDINT_NUMBERTABLE:
					case Filters.SIGNEDINT_NUMBERTABLE:
					{
						float[] nValue;
						try
						{
							// "1;-2;x" gives three elements 1, -2 and 0, because a bad element
							// becomes 0 on its own without affecting the rest. Empty text splits
							// into one empty element, so the result is a one-element array holding
							// 0, not an empty array.
							string[] strArray=this.Text.Split(';');
							nValue=new float[strArray.Length];
							if(this.Text!="")
							{
								for(int iCount=0;iCount<strArray.Length;iCount++)
								{
									try
									{
										// Invariant culture makes '.' the decimal separator
										// whatever the system locale.
										nValue[iCount]=Convert.ToSingle(strArray[iCount],NumberFormatInfo.InvariantInfo);
									}
									catch
									{
										nValue[iCount]=0;
									}
								}
							}
						}
						catch
						{
							nValue=new float[0];
						}
						return nValue;
					}

					case Filters.REAL_NUMBER:
					case Filters.REAL_POSITIVENUMBER:
					{
						float nValue;
						// The comma is replaced in Text itself, so after reading "3,5" the box
						// shows "3.5" and the invariant parse gives 3.5f; the assignment also
						// raises TextChanged.
						Text=this.Text.Replace(',','.');
						try
						{
							nValue=Convert.ToSingle(this.Text,NumberFormatInfo.InvariantInfo);
						}
						catch
						{
							nValue=0.0F;
						}
						return nValue;
					}

					case Filters.DOUBLE_NUMBER:
					case Filters.DOUBLE_POSITIVENUMBER:
					{
						double nValue;
						Text=this.Text.Replace(',','.');
						try
						{
							nValue=Convert.ToDouble(this.Text,NumberFormatInfo.InvariantInfo);
						}
						catch
						{
							nValue=0.0;
						}
						return nValue;
					}
				}
			}
			set
			{
				try
				{
					// Null clears the box; all other input goes through the filter's format.
					if(value!=null)
					{
						switch(m_Filter)
						{
							case Filters.HEX_NUMBER:
							{
								// Any integral value is widened to long, so 255 becomes "ff" in
								// lower case, and a negative number comes out as all 64 bits in
								// two's complement, such as "ffffffffffffffff" for -1.
								long nValue=Convert.ToInt64(value);
								this.Text=Convert.ToString(nValue,16);
								break;
							}

							case Filters.BINARY_NUMBER:
							{
								long nValue=Convert.ToInt64(value);
								// PadLeft pads to at least 8 digits: 5 gives "00000101", while 300
								// gives the nine digits "100101100".
								this.Text=Convert.ToString(nValue,2).PadLeft(8, '0');
								break;
							}

							case Filters.INTEGER_NUMBER:
							case Filters.USHORT_NUMBER:
							case Filters.SHORT_NUMBER:
							case Filters.SBYTE_NUMBER:
							case Filters.BYTE_NUMBER:
							case Filters.TRUEFALSE_NUMBER:
							{
							    this.Text=value.ToString();
								break;
							}

							case Filters.REAL_NUMBERTABLE:
							case Filters.UNSIGNEDINT_NUMBERTABLE:
							case Filters.SIGNEDINT_NUMBERTABLE:
							{
								// The cast needs an actual float[] and happens before Text is
								// cleared, so any other type throws into the outer catch and
								// leaves Text as it was. {1.5f, -2f} becomes "1.5;-2", and an
								// empty array becomes "".
								float[] nValue=(float[])(value);
								this.Text="";
								if(nValue.Length>0)
								{
									for(int iCount=0;iCount<nValue.Length-1;iCount++)
									{
										this.Text=this.Text + Convert.ToString(nValue[iCount],NumberFormatInfo.InvariantInfo) + ";";
									}
									this.Text = this.Text + Convert.ToString(nValue[nValue.Length-1],NumberFormatInfo.InvariantInfo);
								}
								break;
							}

							case Filters.REAL_NUMBER:
							case Filters.REAL_POSITIVENUMBER:
							{
								// Unboxing takes only a boxed float; a boxed int or double throws
								// InvalidCastException, which the outer catch swallows, so Text
								// stays unchanged. The double branch below works the same way with
								// double.
								this.Text=Convert.ToString((float)(value),NumberFormatInfo.InvariantInfo);
								break;
							}

							case Filters.DOUBLE_NUMBER:
							case Filters.DOUBLE_POSITIVENUMBER:
							{
								this.Text=Convert.ToString((double)(value),NumberFormatInfo.InvariantInfo);
								break;
							}

							default:
							{
								this.Text=value.ToString();
								break;
							}
						}
					}
					else
					{
						this.Text="";
					}
				}
				catch
				{}
			}
		}
		
		/// <summary>
		/// Runs before the normal key pipeline and raises KeyDown through base.OnKeyDown, bypassing
		/// this class's override. Handlers therefore see keys a form might otherwise take as
		/// commands. If a handler sets Handled, or the base treats the key as a command, the key
		/// stops here. Otherwise the flag tells the OnKeyDown that follows not to raise the event
		/// again.
		/// </summary>
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			KeyEventArgs eKey = new KeyEventArgs(keyData);
			base.OnKeyDown(eKey);
			bool bProcessed = eKey.Handled || base.ProcessCmdKey(ref msg, keyData);
			m_KeyDownRaised = !bProcessed;
			return bProcessed;
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if(m_KeyDownRaised)
			{
				m_KeyDownRaised = false;
				return;
			}
			base.OnKeyDown(e);
		}

		/// <summary>
		/// Filtering covers typed characters only; text set through Text or Value is not checked
		/// here.
		/// </summary>
		private void ExTextBox_KeyPress(object sender, KeyPressEventArgs e) 
		{
			//Trattamento del carattere di TAB in maniera NON STandard
			if(e.KeyChar=='\t')
				return;		

			// Denied by default: each case below re-allows its own characters by clearing Handled,
			// while NONE allows everything.
			e.Handled=true;
			switch(m_Filter)
			{
				case Filters.NONE:
					e.Handled=false;
					break;

				case Filters.ONLYTEXT:
					// The range '0' to ':' takes the ten digits and the colon, and '@' to 'Z'
					// takes '@' and the capitals. The single & and | are non-short-circuit boolean
					// operators; & binds tighter than ||, so each range pair is evaluated as a
					// unit.
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':'	||
						e.KeyChar >= '@' & e.KeyChar <= 'Z'	||
						e.KeyChar >= 'a' & e.KeyChar <= 'z'	||
						e.KeyChar == '_' | e.KeyChar == ' ' | e.KeyChar == 176 | e.KeyChar == '%')
						e.Handled=false;
					break;

				case Filters.MATHEXPRESSION:
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':'	||
						e.KeyChar >= '@' & e.KeyChar <= 'Z'	||
						e.KeyChar >= 'a' & e.KeyChar <= 'z'	||
						e.KeyChar == '_' 
					    || e.KeyChar == '.' 
                        || e.KeyChar == ')' || e.KeyChar == '(' 
                        || e.KeyChar == '+' || e.KeyChar == '-' 
                        || e.KeyChar == '*' || e.KeyChar == '/' 
                        || e.KeyChar == '&' || e.KeyChar == '|')
						e.Handled=false;
					break;

				case Filters.FILE_NAME:
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':'	||
						e.KeyChar >= '@' & e.KeyChar <= 'Z'	||
						e.KeyChar >= 'a' & e.KeyChar <= 'z'	||
						e.KeyChar == '_' | e.KeyChar=='-' | e.KeyChar == '.' | e.KeyChar == ',' | e.KeyChar == '*' | e.KeyChar == 176 | e.KeyChar == '#' | e.KeyChar == '[' | e.KeyChar == ']' | e.KeyChar == '(' | e.KeyChar == ')' | e.KeyChar == ' ')
						e.Handled=false;
					break;

				case Filters.VARIABLE_NAME:
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':'	||
						e.KeyChar >= '@' & e.KeyChar <= 'Z'	||
						e.KeyChar >= 'a' & e.KeyChar <= 'z'	||
						e.KeyChar == '_')
						e.Handled=false;
					break;

				// Also reached through the aliases Integer and Numeric: digits, comma and plus.
				case Filters.TELEPHONE_NUMBER:
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':'	||
						e.KeyChar == ','					||
						e.KeyChar == '+')
							e.Handled=false;
					break;
						
				case Filters.UINTEGER_NUMBER:
				case Filters.USHORT_NUMBER:
				case Filters.BYTE_NUMBER:
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.INTEGER_NUMBER:
				case Filters.SHORT_NUMBER:
				case Filters.SBYTE_NUMBER:
					// The position of '-' is not checked, so text like "1-2" can be typed; Value
					// then fails to parse it and returns 0.
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar=='-' ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.REAL_NUMBER:
				case Filters.DOUBLE_NUMBER:
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar=='-'|| e.KeyChar=='.' ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.DOUBLE_POSITIVENUMBER:
				case Filters.REAL_POSITIVENUMBER:
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar=='.' ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.SIGNEDINT_NUMBERTABLE:
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar=='-' || e.KeyChar==';' ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.UNSIGNEDINT_NUMBERTABLE:
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar==';' ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.REAL_NUMBERTABLE:
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar=='-' || e.KeyChar=='.' || e.KeyChar==';' ||
						e.KeyChar >= '0' & e.KeyChar <= ':')
						e.Handled=false;
					break;

				case Filters.HEX_NUMBER:
					// Hex digits in either case, plus the colon and '@' that the two ranges also
					// cover.
					if(e.KeyChar== AsciiKeys.BACKSPACE ||
						e.KeyChar >= '0' & e.KeyChar <= ':'	||
						e.KeyChar >= '@' & e.KeyChar <= 'F'	||
						e.KeyChar >= 'a' & e.KeyChar <= 'f')
						e.Handled=false;
					break;

				case Filters.BINARY_NUMBER:
				case Filters.TRUEFALSE_NUMBER:
					// Only 0 and 1 pass; TRUEFALSE_NUMBER is also held to one character by the
					// MaxLength set in Filter.
					if(e.KeyChar== AsciiKeys.BACKSPACE || e.KeyChar >= '0' & e.KeyChar <= '1')
						e.Handled=false;
					break;
			}

			// Checked after the filter so an attached handler can override it. With a handler the
			// '\r' never reaches the box; without one, the filtered modes have already blocked it
			// and only NONE lets it through.
			if(e.KeyChar=='\r' && EnterPress!=null)
			{
				EnterPress(this,new EnterPressEventArgs(this.Text));
				e.Handled=true;
			}
			// Esc follows the same rule as Enter: it is swallowed only when an EscPress handler is
			// attached.
			if(e.KeyChar== AsciiKeys.ESC && EscPress != null)
			{
				EscPress(this,new EventArgs());
				e.Handled=true;
			}
		}
		
		protected override void WndProc(ref Message m)
		{
			// Other border styles pass every message straight to the base with no custom drawing.
			if(this.BorderStyle!=BorderStyle.FixedSingle)
			{
				base.WndProc(ref m);
				return;
			}
			
			// On WM_PAINT the base paints first so the border is drawn on top of it.
			if(m.Msg==WindowsMessages.WM_PAINT)
			{
				base.WndProc(ref m);
				// The Graphics object is created for the client area and disposed after each
				// paint. The border is drawn along the client rectangle's edge, over whatever the
				// base painted there.
				Graphics g=CreateGraphics();
				ControlPaint.DrawBorder(g,this.ClientRectangle,BorderColor,ButtonBorderStyle.Solid);
				g.Dispose();
			}
			else
				base.WndProc(ref m);
		}
	}
	/// <summary>
	/// Carries the text as it stood when Enter was pressed; it is read-only once constructed.
	/// </summary>
	public class EnterPressEventArgs : EventArgs 
	{
		private string m_Text;

		public EnterPressEventArgs(String text) 
		{
			m_Text=text;
		}		
		public string Text
		{
			get
			{
				return m_Text;
			}
		}//Chiude proprietà TEXT 
    }
}
