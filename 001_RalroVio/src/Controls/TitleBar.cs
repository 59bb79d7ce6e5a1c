using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	/// <summary>
	/// Descrizione di riepilogo per Title.
	/// </summary>
	[System.ComponentModel.Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design", typeof(System.ComponentModel.Design.IDesigner)), ToolboxBitmap(typeof(TitleBar), "titlebar.bmp")]
		public class TitleBar : System.Windows.Forms.UserControl
	{
		#region Dichiarazioni e costruttori
		// --------------- Dichiarazioni ------------------------
		private string m_Title;
		private Color m_StartColor;
		private Color m_EndColor;
		/// <summary>
		/// Alignments are kept as StringAlignment so OnPaint can pass them straight to
		/// StringFormat; the public properties map them to HorizontalAlignment and
		/// VerticalAlignment.
		/// </summary>
		private StringAlignment m_HTextAlign;
		private StringAlignment m_VTextAlign;
		private bool m_Border;
		private Color m_BorderColor;
		/// <summary>
		/// Variabile di progettazione necessaria.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		#region Costruttore e costruttore statico
		public TitleBar()
		{
			// Questa chiamata è richiesta dalla finestra di progettazione.
			InitializeComponent();

			// Angolo gradiente
			Angle = 45.0f;
			// Stile del controllo
			this.SetStyle( ControlStyles.ResizeRedraw, true );
			// UserPaint together with ResizeRedraw makes every resize repaint the whole gradient
			// rather than only the newly exposed strip.
			this.SetStyle( ControlStyles.UserPaint, true );
			// Evento resize
			this.Resize += new System.EventHandler(Title_Resize);
			// Colore di partenza
			StartColor = Color.DarkBlue;
			// Colore di fine
			EndColor = Color.LightBlue;
			// Allineamento horizzontale stardard = Sinistra
			HTextAlign = HorizontalAlignment.Left;
			// Allineamento verticale standard = Centrato
			VTextAlign = VerticalAlignment.Center;
			// Colore standard del testo
			ForeColor = Color.White;
			// con bordo
			m_Border = true;




		}
		#endregion
		#endregion

		#region Metodi

		#region Dispose
		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Codice generato da Progettazione componenti

		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			// 
			// Title
			// 
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "Title";
			this.Size = new System.Drawing.Size(312, 24);
		}
		#endregion

		#region Properietà

		#region Properietà che non provocano un refresh automatico del controllo
		/// <summary>
		/// Angolo del gradiente
		/// </summary>
		[Description("Angolo gradiente"),Browsable(true)]
		public float Angle
		{get; set;}
		#endregion

		#region Properietà che provocano un refresh automatico
		/// <summary>
		/// Testo da visualizzare
		/// </summary>
		[Description("Testo da disegnare sul controllo"),Browsable(true)]
		public string Title
		{
			get
			{
				return m_Title;
			}
			set
			{
				m_Title = value;
				//Invalida il rettangolo del controllo
				Invalidate(ClientRectangle);
			}
		}
		/// <summary>
		/// Tipo di bordo
		/// </summary>
		[Description("Tipologia di bordo"),Browsable(true)]
		public bool Border
		{
			get
			{
				return m_Border;
			}
			set
			{
				m_Border = value;
				//Invalida il rettangolo del controllo
				Invalidate(ClientRectangle);
			}
		}
		/// <summary>
		/// Colore del bordo
		/// </summary>
		[Description("Colore del bordo"),Browsable(true)]
		public Color BorderColor
		{
			get
			{
				return m_BorderColor;
			}
			set
			{
				m_BorderColor = value;
				//Invalida il rettangolo del controllo
				Invalidate(ClientRectangle);
			}
		}
		/// <summary>
		/// Allineamento orizzontale
		/// </summary>
		[Description("Allineamento orizzontale del testo sul controllo"),Browsable(true)]
		public HorizontalAlignment HTextAlign
		{
			get
			{
				switch(m_HTextAlign)
				{
					// Near maps to Left and Center to Center; any other stored value reads back as
					// Right.
					case StringAlignment.Near:	return HorizontalAlignment.Left;
					case StringAlignment.Center: return HorizontalAlignment.Center;
					default: return HorizontalAlignment.Right;
				}
			}
			set
			{
				// Values outside the three listed cases leave the stored alignment unchanged but
				// still trigger a repaint.
				switch(value)
				{
					case HorizontalAlignment.Left: m_HTextAlign = StringAlignment.Near; break;
					case HorizontalAlignment.Right: m_HTextAlign = StringAlignment.Far; break;
					case HorizontalAlignment.Center: m_HTextAlign = StringAlignment.Center; break;
				}
				//Invalida il rettangolo del controllo
				Invalidate(ClientRectangle);
			}
		}
		/// <summary>
		/// Allineamento verticale
		/// </summary>
		[Description("Allineamento verticale del testo sul controllo"),Browsable(true)]
		public VerticalAlignment VTextAlign
		{
			get
			{
				switch(m_VTextAlign)
				{
					case StringAlignment.Near:	return VerticalAlignment.Top;
					case StringAlignment.Center: return VerticalAlignment.Center;
					default: return VerticalAlignment.Bottom;
				}
			}
			set
			{
				switch(value)
				{
					case VerticalAlignment.Top: m_VTextAlign = StringAlignment.Near; break;
					case VerticalAlignment.Bottom: m_VTextAlign = StringAlignment.Far; break;
					case VerticalAlignment.Center: m_VTextAlign = StringAlignment.Center; break;
				}
				//Invalida il rettangolo del controllo
					Invalidate(ClientRectangle);
			}
		}
		/// <summary>
		/// Colore di partenza della sfumatura
		/// </summary>
		[Description("Colore di partenza della sfumatura"),Browsable(true)]
		public Color StartColor
		{
			get
			{
				return m_StartColor;
			}
			set
			{
				m_StartColor = value;
				// Invalida il rettangolo del controllo
				Invalidate(ClientRectangle);
			}
		}
		/// <summary>
		/// Colore di fine della sfumatura
		/// </summary>
		[Description("Colore di arrivo della sfumatura"),Browsable(true)]
		public Color EndColor
		{
			get
			{
				return m_EndColor;
			}
			set
			{
				m_EndColor = value;
				// Invalida il rettangolo del controllo
				Invalidate(ClientRectangle);
			}
		}
		#endregion

		#endregion

		#region Gestione eventi proprietari del controllo
		/// <summary>
		/// Resize del controllo
		/// </summary>
		private void Title_Resize(object Sender,EventArgs e)
		{
			// Child controls are invalidated as well, because their look depends on the gradient
			// behind them.
			Invalidate(ClientRectangle);// Invalida il rettangolo del controllo
			// Il ridisegno dei controlli interni è obbligatorio per la trasparenza relativa al background del controllo
			foreach (Control c in Controls)
				c.Invalidate();
		}
		#endregion

		#region Gestione eventi di ridisegno del controllo
		/// <summary>
		/// Paint (Ridisegno del controllo)
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			// The background is painted first and the gradient fills the whole client area over
			// it.
			base.OnPaintBackground (e);
			// Occorre controllare che l'area del controllo sia non nulla
			if (ClientRectangle.Height==0 ||	ClientRectangle.Width==0)			return;
			// Aggiornamento rettangolo
			StringFormat TextFormat = new StringFormat();
			Pen BorderPen = new Pen(BorderColor);
			TextFormat.Alignment = m_HTextAlign;
			TextFormat.LineAlignment = m_VTextAlign;
			TextFormat.Trimming = StringTrimming.EllipsisCharacter;

			SolidBrush TextBrush = new SolidBrush(ForeColor);

			// Chiama il proprietario
			base.OnPaint(e);
			 		
			// Sfumatura
			LinearGradientBrush GradientBrush;
			if (Enabled)
			{
				// Angle is read at paint time but its setter does not repaint, so a change shows
				// only on the next repaint.
				GradientBrush= new LinearGradientBrush(ClientRectangle, m_StartColor, m_EndColor, Angle, false);
			}
			else
			{
				// When disabled, the configured colors are replaced by system grays for both the
				// gradient and the text.
				GradientBrush= new LinearGradientBrush(ClientRectangle, SystemColors.ControlDark, SystemColors.ControlLight, Angle, false);
			}
			// Disegna il controllo
			e.Graphics.FillRectangle(GradientBrush,ClientRectangle);			

			// Disegna il bordo se lo abbiamo impostato
			if (Border)
			{
				// Width-1 and Height-1 keep the one-pixel border inside the control; a 312x24 bar
				// draws its outline from 0,0 to 311,23.
				e.Graphics.DrawRectangle(BorderPen,new Rectangle(0,0,Width-1,Height-1));
			}

			// Aggiornamento rettangolo
			System.Drawing.Rectangle newclient = new System.Drawing.Rectangle(this.ClientRectangle.Left+1,ClientRectangle.Top+1,ClientRectangle.Width-2,ClientRectangle.Height-2); 
			// Colore del testo
			if (Enabled)
			{
				TextBrush.Color = ForeColor;
			}
			else
			{
				TextBrush.Color = SystemColors.ControlDarkDark;
			}			
			// Disegna il testo
			e.Graphics.DrawString(m_Title,Font,TextBrush,newclient,TextFormat);

			// Rilascia le risorse
			GradientBrush.Dispose();
			// Every GDI+ object created in this method is released here; any new pen, brush or
			// format added above needs the same treatment.
			BorderPen.Dispose();
			TextBrush.Dispose();
			TextFormat.Dispose();
		}
		#endregion

		#endregion
	}
}
