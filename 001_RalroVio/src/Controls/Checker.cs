/*
 * Draws a check-box-like control: a square outlined in BorderColor, a caption beside it, and an X
 * across the square when Checked. Each property setter calls Invalidate, so any change repaints
 * through OnPaint. Clicking, double-clicking or pressing a key raises PreClick, then may flip
 * Checked, then raises PostClick. Focus changes also trigger a repaint.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace RalroVio.Controls
{
	[ToolboxBitmap(typeof(RalroVio.Controls.Checker),"checker.bmp")]
	[Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design", typeof(IDesigner))]
	public class Checker : System.Windows.Forms.UserControl
	{
		#region Members
		private System.ComponentModel.Container components = null;
		private bool m_checked;
		private string m_text;
		private Color m_borderColor;
		private Color m_checkerColor;
		private HorizontalAlignment m_textalign;
		#endregion

		#region Events
		public delegate void	PreClickDelegate(object sender, System.EventArgs e);
		public delegate void	PostClickDelegate(object sender, System.EventArgs e);
		public event			PreClickDelegate PreClick;
		public event			PostClickDelegate PostClick;
		#endregion


		#region Properties

		[Description("Allineamento del testo rispetto al checker"),Browsable(true)]
		public HorizontalAlignment TextAlign
		{
			set{m_textalign = value; Invalidate();}
			get{return m_textalign;}
		}



		[Description("Stato del checker"),Browsable(true)]
		public bool Checked
		{
			set{m_checked = value; Invalidate();}
			get{return m_checked;}
		}

		[Description("Testo da visualizzare"),Browsable(true)]
		public string Caption
		{
			set{m_text = value; Invalidate();}
			get{return m_text;}
		}

		[Description("Colore del bordo del checker"),Browsable(true)]
		public Color BorderColor
		{
			set{m_borderColor = value; Invalidate();}
			get{return m_borderColor;}
		}

		[Description("Colore del checker"),Browsable(true)]
		public Color CheckerColor
		{
			set{m_checkerColor = value; Invalidate();}
			get{return m_checkerColor;}
		}

		#endregion

		#region Constructor

		public Checker()
		{
			InitializeComponent();
			// Right means the caption sits to the right of the box and the box is at the left
			// edge. Any other value puts the box at the right edge.
			m_textalign = HorizontalAlignment.Right;
			SetStyle(ControlStyles.ResizeRedraw,true);
			SetStyle(ControlStyles.Selectable,true);
			Caption = "Checker";
			ForeColor = SystemColors.WindowText;
			BorderColor = SystemColors.ControlLight;
			// CheckerColor copies ForeColor's value at this moment, so a later change to ForeColor
			// does not recolour the X.
			CheckerColor = ForeColor;
		}
		#endregion

		#region Clean
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region InitializeComponent
		private void InitializeComponent()
		{
			this.Name = "Checker";
			this.Size = new System.Drawing.Size(208, 16);
			this.DoubleClick += new System.EventHandler(this.Checker_DoubleClick);
			this.Click += new System.EventHandler(this.Checker_Click);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Checker_KeyDown);
			this.GotFocus += new System.EventHandler(this.Checker_GotFocus);
			this.LostFocus += new System.EventHandler(this.Checker_GotFocus);
		}
		#endregion

		#region OnPaint
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Graphics g = e.Graphics;
			SolidBrush b = new SolidBrush(Color.Black);
			Pen p = new Pen(Color.Black);
			StringFormat sf = new StringFormat();

			sf.LineAlignment = StringAlignment.Center;
			sf.Alignment = StringAlignment.Near;
			sf.Trimming = StringTrimming.Word;


			Rectangle r;
			Rectangle rb;
			Rectangle rt;

			if(m_textalign == HorizontalAlignment.Right)
			{
				// Width and height are reduced by one so the outline fits inside the client area.
				// With the default 208x16 size, r is 207x15, the box is 14x14 at x=0, and the
				// caption starts at x=18 with width 188.
				r = new Rectangle(0,0,ClientRectangle.Width-1,ClientRectangle.Height-1);
				rb = new Rectangle(0,0,r.Height-1,r.Height-1);
				rt = new Rectangle(rb.Right+4,rb.Top,r.Width-rb.Width-5,r.Height);
			}else
			{
				r = new Rectangle(0,0,ClientRectangle.Width-1,ClientRectangle.Height-1);
				// The box is pushed to the right edge. With 208x16, it sits at x=193 and the
				// caption spans x=0 to 188.
				rb = new Rectangle(r.Width-r.Height+1,0,r.Height-1,r.Height-1);
				rt = new Rectangle(0,rb.Top,r.Width-rb.Width-5,r.Height);
			}

			b.Color = BackColor;
			p.Color = m_borderColor;

			// The outline always uses m_borderColor. Only the caption and the X switch to
			// ControlDark when the control is disabled.
			g.DrawRectangle(p,rb);

			if(Enabled)
			{
				b.Color = ForeColor;
				p.Color = CheckerColor;
			}else
			{
				b.Color = SystemColors.ControlDark;
				p.Color = SystemColors.ControlDark;
			}

			g.DrawString(m_text,Font,b,rt,sf);

			if(Checked == true)
			{
				// The two 2-pixel diagonals are inset 2 pixels from each corner of the box.
				p.Width = 2;
				g.DrawLine(p,rb.Left+2,rb.Top+2,rb.Right-2,rb.Bottom-2);
				g.DrawLine(p,rb.Right-2,rb.Top+2,rb.Left+2,rb.Bottom-2);
			}

			sf.Dispose();
			b.Dispose();
			p.Dispose();
		}
		#endregion

		private void Checker_DoubleClick(object sender, System.EventArgs e)
		{
			// PreClick handlers see the old Checked value and PostClick handlers see the new one.
			// DoEvents lets the pending repaint run before PostClick.
			if(PreClick!=null) PreClick(this,new System.EventArgs());

			Checked = !Checked;
			Application.DoEvents();

			if(PostClick!=null) PostClick(this,new System.EventArgs());
		}

		private void Checker_Click(object sender, System.EventArgs e)
		{
			if(PreClick!=null) PreClick(this,new System.EventArgs());

			Checked = !Checked;
			Application.DoEvents();

			if(PostClick!=null) PostClick(this,new System.EventArgs());
		}

		private void Checker_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// PreClick and PostClick fire for every key press, but only the Space key changes
			// Checked.
			if(PreClick!=null) PreClick(this,new System.EventArgs());

			if(e.KeyCode == Keys.Space) Checked = !Checked;
			Application.DoEvents();

			if(PostClick!=null) PostClick(this,new System.EventArgs());
		}

		/// <summary>
		/// This handler is attached to both GotFocus and LostFocus, so either one triggers a
		/// repaint.
		/// </summary>
		private void Checker_GotFocus(object sender, System.EventArgs e)
		{
			Invalidate();
		}


	}
}
