/*
 * Holds one colored span of Display cells: StartChar plus the length of TestString gives EndChar.
 * Setting TestString first copies the previous span into the Old fields, which
 * Display.ControlAreas uses to blank it.
 */
namespace RalroVio.Controls
{
	/// <summary>
	/// Summary description for DisplayDataArea.
	/// </summary>
	public class DisplayDataArea
	{
		public int StartChar;
		public int EndChar;
		public int OldStartChar;
		public int OldEndChar;
		public bool Enable;
		public System.Drawing.Color Color;
		private string m_teststring;
		public string TestString
		{
			set
			{
				OldStartChar = StartChar;
				OldEndChar = EndChar;
				m_teststring = value;
				EndChar = StartChar + m_teststring.Length - 1;
			}
			get
			{
				return m_teststring;
			}
		}
	
		public int Length
		{
			get
			{
				return (EndChar-StartChar+1);
			}
		}


		public DisplayDataArea()
		{
			StartChar = -1;
			EndChar = -1;
			Enable = false;
			// With StartChar at -1 and this 5-character text, EndChar becomes 3.
			TestString = "1.0°C";
		}
	}
}
