/*
 * A text label on the diagram, with its text, font, alignment and colours held as BinSerializable
 * fields. Size is not set by callers but by Paint, which measures the text on every paint, so
 * Rectangle (Location plus Size) reflects the last paint. Clone copies a cell by writing it to a
 * memory stream with the binary serializer and reading it back.
 */
using System;
using System.Drawing;
using LorleLor.Serialization;

namespace RalroVio.Controls
{
	[FileVersion("CFG_V01")]
	public class TextCell : Drawable
	{
		[BinSerializable(101)] public string Text;
		[BinSerializable(102)] public string FontName;
		[BinSerializable(103)] public float FontSize;
		[BinSerializable(104)] public System.Drawing.FontStyle FontStyle;
		[BinSerializable(105)] public System.Drawing.StringAlignment Alignment;
		[BinSerializable(106)] public System.Drawing.StringAlignment LineAlignment;

		[BinSerializable(110)] public System.Drawing.Color ForeColor;
		[BinSerializable(111)] public System.Drawing.Color BackColor;
		[BinSerializable(112)] public System.Drawing.Color BorderColor;
		private Size m_size;
		public Size Size
		{
			get { return m_size; }
			set { m_size = value; }
		}

		public Rectangle Rectangle
		{
			get { return new Rectangle(Location, this.Size); }
		}


		/// <summary>
		/// Defaults give black text on a transparent background and border, so only the text shows
		/// until the colours change.
		/// </summary>
		public TextCell()
		{
			ForeColor = Color.Black;
			BackColor = Color.Transparent;
			BorderColor = Color.Transparent;
			this.Location = new Point(0, 0);
			this.Size = new Size(90, 18);
			this.Text = "Testo";
			this.FontSize = 9;
			this.FontStyle = FontStyle.Regular;
			this.FontName = "Arial";
			this.Alignment = StringAlignment.Near;
			this.LineAlignment = StringAlignment.Near;
		}

		public object Clone() 
		{ 
			//Serializzo tutto l'oggetto in memoria. 
			System.IO.MemoryStream stream = new System.IO.MemoryStream(); 
			LorleLor.Serialization.BinarySerializer ser = new LorleLor.Serialization.BinarySerializer(); 
			ser.Serialize(stream, this); 
			//Devo spostarmi con il puntatore ad inizio stream poichè dopo aver 
			//scritto il pointer dello stream è a fine stream: 
			stream.Position = 0; 
			// Deserializzo l'oggetto in memoria. 
			TextCell newDiagram = (TextCell)ser.Deserialize(stream); 
			stream.Close(); 
			return newDiagram; 
		} 

		#region Metodi publici

		internal void Paint(System.Drawing.Graphics gc, float zoom)
		{
			
			System.Drawing.Font font = new System.Drawing.Font( FontName, FontSize, FontStyle );
			System.Drawing.StringFormat stringFormat = new System.Drawing.StringFormat();
			stringFormat.LineAlignment = LineAlignment;
			stringFormat.Alignment = Alignment;
			stringFormat.FormatFlags = System.Drawing.StringFormatFlags.NoWrap;
			// NoWrap with a 2000-unit layout width measures the text as a single line.
			System.Drawing.SizeF sf = gc.MeasureString( Text, font, 2000, stringFormat );
			// The measured size is padded by 10% and rounded; text measuring 100 x 20 gives a 110
			// x 22 box.
			Size = new System.Drawing.Size( (int)Math.Round( sf.Width * 1.1 , 0), (int)Math.Round( sf.Height * 1.1 , 0) );
	
			System.Drawing.SolidBrush brush = new System.Drawing.SolidBrush( ForeColor );
			System.Drawing.Pen pen = new System.Drawing.Pen(BorderColor);
			System.Drawing.SolidBrush backBrush = new System.Drawing.SolidBrush(BackColor);

			// Background, text and border all use the freshly computed Rectangle, so they line up
			// with the new Size.
			gc.FillRectangle( backBrush, Rectangle );
			gc.DrawString( Text, font, brush, Rectangle, stringFormat );
			gc.DrawRectangle(pen, Rectangle);

			stringFormat.Dispose();
			brush.Dispose();
			pen.Dispose();
			backBrush.Dispose();
			font.Dispose();
		}
		#endregion


	}
}
