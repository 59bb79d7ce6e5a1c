/*
 * Shows an EUPoint's X and Y in a dialog, formatted by channel type and range, and lets the user
 * edit them. On OK it parses both boxes and writes the values straight back into the same point
 * object the caller passed in; Cancel leaves that object unchanged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
	/// <summary>
	/// Dialog for editing an engineering unit conversion point.
	/// </summary>
	public class UIEUPoint : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components;
		private System.Windows.Forms.Label lblUIEUPoint;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		internal RalroVio.Controls.ExTextBox txtX;
		internal RalroVio.Controls.ExTextBox txtY;
		private System.Windows.Forms.Label lblX;
		private System.Windows.Forms.Label lblY;

		/// <summary>
		/// Holds the caller's object itself, so edits made on OK are seen by the caller.
		/// </summary>
		private EUPoint	m_point;

		public UIEUPoint(EUPoint point, ADCSetting.ADCChannelType hw, EU.Ranges range, string labelX, string labelY)
		{
			m_point = point;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			lblX.Text = labelX;
			lblY.Text = labelY;
			// The X format comes from the hardware channel type, and the Y format comes from the
			// range.
			txtX.Text = string.Format(EU.GetXFormat(hw),point.X);
			txtY.Text = string.Format(EU.GetYFormat(range),point.Y);

			// Replaces the designer's none filter on both boxes.
			txtX.Filter = RalroVio.Controls.ExTextBox.Filters.float_num;
			txtY.Filter = RalroVio.Controls.ExTextBox.Filters.float_num;
			txtX.Focus();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{				
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager( typeof ( UIEUPoint ) );
			this.txtX = new RalroVio.Controls.ExTextBox( );
			this.lblUIEUPoint = new System.Windows.Forms.Label( );
			this.panBottom = new RalroVio.Controls.TitleBar( );
			this.btnOK = new RalroVio.Controls.exButton( );
			this.btnCancel = new RalroVio.Controls.exButton( );
			this.txtY = new RalroVio.Controls.ExTextBox( );
			this.lblX = new System.Windows.Forms.Label( );
			this.lblY = new System.Windows.Forms.Label( );
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtX
			// 
			this.txtX.AcceptsTab = true;
			this.txtX.AccessibleDescription = resources.GetString("txtX.AccessibleDescription");
			this.txtX.AccessibleName = resources.GetString("txtX.AccessibleName");
			this.txtX.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("txtX.Anchor") ) );
			this.txtX.AutoSize = ( (bool)( resources.GetObject("txtX.AutoSize") ) );
			this.txtX.BackColor = System.Drawing.SystemColors.Window;
			this.txtX.BackgroundImage = ( (System.Drawing.Image)( resources.GetObject("txtX.BackgroundImage") ) );
			this.txtX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtX.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("txtX.Dock") ) );
			this.txtX.Enabled = ( (bool)( resources.GetObject("txtX.Enabled") ) );
			this.txtX.Filter = RalroVio.Controls.ExTextBox.Filters.none;
			this.txtX.Font = ( (System.Drawing.Font)( resources.GetObject("txtX.Font") ) );
			this.txtX.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtX.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("txtX.ImeMode") ) );
			this.txtX.Location = ( (System.Drawing.Point)( resources.GetObject("txtX.Location") ) );
			this.txtX.MaxLength = ( (int)( resources.GetObject("txtX.MaxLength") ) );
			this.txtX.Multiline = ( (bool)( resources.GetObject("txtX.Multiline") ) );
			this.txtX.Name = "txtX";
			this.txtX.PasswordChar = ( (char)( resources.GetObject("txtX.PasswordChar") ) );
			this.txtX.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("txtX.RightToLeft") ) );
			this.txtX.ScrollBars = ( (System.Windows.Forms.ScrollBars)( resources.GetObject("txtX.ScrollBars") ) );
			this.txtX.Size = ( (System.Drawing.Size)( resources.GetObject("txtX.Size") ) );
			this.txtX.TabIndex = ( (int)( resources.GetObject("txtX.TabIndex") ) );
			this.txtX.TabStop = false;
			this.txtX.Text = resources.GetString("txtX.Text");
			this.txtX.TextAlign = ( (System.Windows.Forms.HorizontalAlignment)( resources.GetObject("txtX.TextAlign") ) );
			this.txtX.Value = "";
			this.txtX.Visible = ( (bool)( resources.GetObject("txtX.Visible") ) );
			this.txtX.WordWrap = ( (bool)( resources.GetObject("txtX.WordWrap") ) );
			// 
			// lblUIEUPoint
			// 
			this.lblUIEUPoint.AccessibleDescription = resources.GetString("lblUIEUPoint.AccessibleDescription");
			this.lblUIEUPoint.AccessibleName = resources.GetString("lblUIEUPoint.AccessibleName");
			this.lblUIEUPoint.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("lblUIEUPoint.Anchor") ) );
			this.lblUIEUPoint.AutoSize = ( (bool)( resources.GetObject("lblUIEUPoint.AutoSize") ) );
			this.lblUIEUPoint.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("lblUIEUPoint.Dock") ) );
			this.lblUIEUPoint.Enabled = ( (bool)( resources.GetObject("lblUIEUPoint.Enabled") ) );
			this.lblUIEUPoint.Font = ( (System.Drawing.Font)( resources.GetObject("lblUIEUPoint.Font") ) );
			this.lblUIEUPoint.Image = ( (System.Drawing.Image)( resources.GetObject("lblUIEUPoint.Image") ) );
			this.lblUIEUPoint.ImageAlign = ( (System.Drawing.ContentAlignment)( resources.GetObject("lblUIEUPoint.ImageAlign") ) );
			this.lblUIEUPoint.ImageIndex = ( (int)( resources.GetObject("lblUIEUPoint.ImageIndex") ) );
			this.lblUIEUPoint.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("lblUIEUPoint.ImeMode") ) );
			this.lblUIEUPoint.Location = ( (System.Drawing.Point)( resources.GetObject("lblUIEUPoint.Location") ) );
			this.lblUIEUPoint.Name = "lblUIEUPoint";
			this.lblUIEUPoint.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("lblUIEUPoint.RightToLeft") ) );
			this.lblUIEUPoint.Size = ( (System.Drawing.Size)( resources.GetObject("lblUIEUPoint.Size") ) );
			this.lblUIEUPoint.TabIndex = ( (int)( resources.GetObject("lblUIEUPoint.TabIndex") ) );
			this.lblUIEUPoint.Text = resources.GetString("lblUIEUPoint.Text");
			this.lblUIEUPoint.TextAlign = ( (System.Drawing.ContentAlignment)( resources.GetObject("lblUIEUPoint.TextAlign") ) );
			this.lblUIEUPoint.Visible = ( (bool)( resources.GetObject("lblUIEUPoint.Visible") ) );
			// 
			// panBottom
			// 
			this.panBottom.AccessibleDescription = resources.GetString("panBottom.AccessibleDescription");
			this.panBottom.AccessibleName = resources.GetString("panBottom.AccessibleName");
			this.panBottom.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("panBottom.Anchor") ) );
			this.panBottom.AutoScroll = ( (bool)( resources.GetObject("panBottom.AutoScroll") ) );
			this.panBottom.AutoScrollMargin = ( (System.Drawing.Size)( resources.GetObject("panBottom.AutoScrollMargin") ) );
			this.panBottom.AutoScrollMinSize = ( (System.Drawing.Size)( resources.GetObject("panBottom.AutoScrollMinSize") ) );
			this.panBottom.BackgroundImage = ( (System.Drawing.Image)( resources.GetObject("panBottom.BackgroundImage") ) );
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			this.panBottom.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("panBottom.Dock") ) );
			this.panBottom.Enabled = ( (bool)( resources.GetObject("panBottom.Enabled") ) );
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.Font = ( (System.Drawing.Font)( resources.GetObject("panBottom.Font") ) );
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("panBottom.ImeMode") ) );
			this.panBottom.Location = ( (System.Drawing.Point)( resources.GetObject("panBottom.Location") ) );
			this.panBottom.Name = "panBottom";
			this.panBottom.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("panBottom.RightToLeft") ) );
			this.panBottom.Size = ( (System.Drawing.Size)( resources.GetObject("panBottom.Size") ) );
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.TabIndex = ( (int)( resources.GetObject("panBottom.TabIndex") ) );
			this.panBottom.Title = null;
			this.panBottom.Visible = ( (bool)( resources.GetObject("panBottom.Visible") ) );
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnOK
			// 
			this.btnOK.AccessibleDescription = resources.GetString("btnOK.AccessibleDescription");
			this.btnOK.AccessibleName = resources.GetString("btnOK.AccessibleName");
			this.btnOK.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("btnOK.Anchor") ) );
			this.btnOK.AutoScroll = ( (bool)( resources.GetObject("btnOK.AutoScroll") ) );
			this.btnOK.AutoScrollMargin = ( (System.Drawing.Size)( resources.GetObject("btnOK.AutoScrollMargin") ) );
			this.btnOK.AutoScrollMinSize = ( (System.Drawing.Size)( resources.GetObject("btnOK.AutoScrollMinSize") ) );
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.BackgroundImage = ( (System.Drawing.Image)( resources.GetObject("btnOK.BackgroundImage") ) );
			this.btnOK.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnOK.Caption = "OK";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("btnOK.Dock") ) );
			this.btnOK.Enabled = ( (bool)( resources.GetObject("btnOK.Enabled") ) );
			this.btnOK.Font = ( (System.Drawing.Font)( resources.GetObject("btnOK.Font") ) );
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.btnOK.Image = ( (System.Drawing.Image)( resources.GetObject("btnOK.Image") ) );
			this.btnOK.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("btnOK.ImeMode") ) );
			this.btnOK.Location = ( (System.Drawing.Point)( resources.GetObject("btnOK.Location") ) );
			this.btnOK.Name = "btnOK";
			this.btnOK.Radius = 9;
			this.btnOK.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("btnOK.RightToLeft") ) );
			this.btnOK.Size = ( (System.Drawing.Size)( resources.GetObject("btnOK.Size") ) );
			this.btnOK.TabIndex = ( (int)( resources.GetObject("btnOK.TabIndex") ) );
			this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
			this.btnOK.Visible = ( (bool)( resources.GetObject("btnOK.Visible") ) );
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription");
			this.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName");
			this.btnCancel.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("btnCancel.Anchor") ) );
			this.btnCancel.AutoScroll = ( (bool)( resources.GetObject("btnCancel.AutoScroll") ) );
			this.btnCancel.AutoScrollMargin = ( (System.Drawing.Size)( resources.GetObject("btnCancel.AutoScrollMargin") ) );
			this.btnCancel.AutoScrollMinSize = ( (System.Drawing.Size)( resources.GetObject("btnCancel.AutoScrollMinSize") ) );
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.BackgroundImage = ( (System.Drawing.Image)( resources.GetObject("btnCancel.BackgroundImage") ) );
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.Black;
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("btnCancel.Dock") ) );
			this.btnCancel.Enabled = ( (bool)( resources.GetObject("btnCancel.Enabled") ) );
			this.btnCancel.Font = ( (System.Drawing.Font)( resources.GetObject("btnCancel.Font") ) );
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.btnCancel.Image = ( (System.Drawing.Image)( resources.GetObject("btnCancel.Image") ) );
			this.btnCancel.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("btnCancel.ImeMode") ) );
			this.btnCancel.Location = ( (System.Drawing.Point)( resources.GetObject("btnCancel.Location") ) );
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("btnCancel.RightToLeft") ) );
			this.btnCancel.Size = ( (System.Drawing.Size)( resources.GetObject("btnCancel.Size") ) );
			this.btnCancel.TabIndex = ( (int)( resources.GetObject("btnCancel.TabIndex") ) );
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Visible = ( (bool)( resources.GetObject("btnCancel.Visible") ) );
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// txtY
			// 
			this.txtY.AcceptsTab = true;
			this.txtY.AccessibleDescription = resources.GetString("txtY.AccessibleDescription");
			this.txtY.AccessibleName = resources.GetString("txtY.AccessibleName");
			this.txtY.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("txtY.Anchor") ) );
			this.txtY.AutoSize = ( (bool)( resources.GetObject("txtY.AutoSize") ) );
			this.txtY.BackColor = System.Drawing.SystemColors.Window;
			this.txtY.BackgroundImage = ( (System.Drawing.Image)( resources.GetObject("txtY.BackgroundImage") ) );
			this.txtY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtY.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("txtY.Dock") ) );
			this.txtY.Enabled = ( (bool)( resources.GetObject("txtY.Enabled") ) );
			this.txtY.Filter = RalroVio.Controls.ExTextBox.Filters.none;
			this.txtY.Font = ( (System.Drawing.Font)( resources.GetObject("txtY.Font") ) );
			this.txtY.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtY.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("txtY.ImeMode") ) );
			this.txtY.Location = ( (System.Drawing.Point)( resources.GetObject("txtY.Location") ) );
			this.txtY.MaxLength = ( (int)( resources.GetObject("txtY.MaxLength") ) );
			this.txtY.Multiline = ( (bool)( resources.GetObject("txtY.Multiline") ) );
			this.txtY.Name = "txtY";
			this.txtY.PasswordChar = ( (char)( resources.GetObject("txtY.PasswordChar") ) );
			this.txtY.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("txtY.RightToLeft") ) );
			this.txtY.ScrollBars = ( (System.Windows.Forms.ScrollBars)( resources.GetObject("txtY.ScrollBars") ) );
			this.txtY.Size = ( (System.Drawing.Size)( resources.GetObject("txtY.Size") ) );
			this.txtY.TabIndex = ( (int)( resources.GetObject("txtY.TabIndex") ) );
			this.txtY.TabStop = false;
			this.txtY.Text = resources.GetString("txtY.Text");
			this.txtY.TextAlign = ( (System.Windows.Forms.HorizontalAlignment)( resources.GetObject("txtY.TextAlign") ) );
			this.txtY.Value = "";
			this.txtY.Visible = ( (bool)( resources.GetObject("txtY.Visible") ) );
			this.txtY.WordWrap = ( (bool)( resources.GetObject("txtY.WordWrap") ) );
			// 
			// lblX
			// 
			this.lblX.AccessibleDescription = resources.GetString("lblX.AccessibleDescription");
			this.lblX.AccessibleName = resources.GetString("lblX.AccessibleName");
			this.lblX.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("lblX.Anchor") ) );
			this.lblX.AutoSize = ( (bool)( resources.GetObject("lblX.AutoSize") ) );
			this.lblX.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("lblX.Dock") ) );
			this.lblX.Enabled = ( (bool)( resources.GetObject("lblX.Enabled") ) );
			this.lblX.Font = ( (System.Drawing.Font)( resources.GetObject("lblX.Font") ) );
			this.lblX.Image = ( (System.Drawing.Image)( resources.GetObject("lblX.Image") ) );
			this.lblX.ImageAlign = ( (System.Drawing.ContentAlignment)( resources.GetObject("lblX.ImageAlign") ) );
			this.lblX.ImageIndex = ( (int)( resources.GetObject("lblX.ImageIndex") ) );
			this.lblX.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("lblX.ImeMode") ) );
			this.lblX.Location = ( (System.Drawing.Point)( resources.GetObject("lblX.Location") ) );
			this.lblX.Name = "lblX";
			this.lblX.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("lblX.RightToLeft") ) );
			this.lblX.Size = ( (System.Drawing.Size)( resources.GetObject("lblX.Size") ) );
			this.lblX.TabIndex = ( (int)( resources.GetObject("lblX.TabIndex") ) );
			this.lblX.Text = resources.GetString("lblX.Text");
			this.lblX.TextAlign = ( (System.Drawing.ContentAlignment)( resources.GetObject("lblX.TextAlign") ) );
			this.lblX.Visible = ( (bool)( resources.GetObject("lblX.Visible") ) );
			// 
			// lblY
			// 
			this.lblY.AccessibleDescription = resources.GetString("lblY.AccessibleDescription");
			this.lblY.AccessibleName = resources.GetString("lblY.AccessibleName");
			this.lblY.Anchor = ( (System.Windows.Forms.AnchorStyles)( resources.GetObject("lblY.Anchor") ) );
			this.lblY.AutoSize = ( (bool)( resources.GetObject("lblY.AutoSize") ) );
			this.lblY.Dock = ( (System.Windows.Forms.DockStyle)( resources.GetObject("lblY.Dock") ) );
			this.lblY.Enabled = ( (bool)( resources.GetObject("lblY.Enabled") ) );
			this.lblY.Font = ( (System.Drawing.Font)( resources.GetObject("lblY.Font") ) );
			this.lblY.Image = ( (System.Drawing.Image)( resources.GetObject("lblY.Image") ) );
			this.lblY.ImageAlign = ( (System.Drawing.ContentAlignment)( resources.GetObject("lblY.ImageAlign") ) );
			this.lblY.ImageIndex = ( (int)( resources.GetObject("lblY.ImageIndex") ) );
			this.lblY.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("lblY.ImeMode") ) );
			this.lblY.Location = ( (System.Drawing.Point)( resources.GetObject("lblY.Location") ) );
			this.lblY.Name = "lblY";
			this.lblY.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("lblY.RightToLeft") ) );
			this.lblY.Size = ( (System.Drawing.Size)( resources.GetObject("lblY.Size") ) );
			this.lblY.TabIndex = ( (int)( resources.GetObject("lblY.TabIndex") ) );
			this.lblY.Text = resources.GetString("lblY.Text");
			this.lblY.TextAlign = ( (System.Drawing.ContentAlignment)( resources.GetObject("lblY.TextAlign") ) );
			this.lblY.Visible = ( (bool)( resources.GetObject("lblY.Visible") ) );
			// 
			// UIEUPoint
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.AutoScaleBaseSize = ( (System.Drawing.Size)( resources.GetObject("$this.AutoScaleBaseSize") ) );
			this.AutoScroll = ( (bool)( resources.GetObject("$this.AutoScroll") ) );
			this.AutoScrollMargin = ( (System.Drawing.Size)( resources.GetObject("$this.AutoScrollMargin") ) );
			this.AutoScrollMinSize = ( (System.Drawing.Size)( resources.GetObject("$this.AutoScrollMinSize") ) );
			this.BackColor = System.Drawing.SystemColors.Window;
			this.BackgroundImage = ( (System.Drawing.Image)( resources.GetObject("$this.BackgroundImage") ) );
			this.ClientSize = ( (System.Drawing.Size)( resources.GetObject("$this.ClientSize") ) );
			this.ControlBox = false;
			this.Controls.Add(this.lblY);
			this.Controls.Add(this.lblX);
			this.Controls.Add(this.txtY);
			this.Controls.Add(this.txtX);
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lblUIEUPoint);
			this.Enabled = ( (bool)( resources.GetObject("$this.Enabled") ) );
			this.Font = ( (System.Drawing.Font)( resources.GetObject("$this.Font") ) );
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ( (System.Drawing.Icon)( resources.GetObject("$this.Icon") ) );
			this.ImeMode = ( (System.Windows.Forms.ImeMode)( resources.GetObject("$this.ImeMode") ) );
			this.Location = ( (System.Drawing.Point)( resources.GetObject("$this.Location") ) );
			this.MaximizeBox = false;
			this.MaximumSize = ( (System.Drawing.Size)( resources.GetObject("$this.MaximumSize") ) );
			this.MinimizeBox = false;
			this.MinimumSize = ( (System.Drawing.Size)( resources.GetObject("$this.MinimumSize") ) );
			this.Name = "UIEUPoint";
			this.RightToLeft = ( (System.Windows.Forms.RightToLeft)( resources.GetObject("$this.RightToLeft") ) );
			this.StartPosition = ( (System.Windows.Forms.FormStartPosition)( resources.GetObject("$this.StartPosition") ) );
			this.Text = resources.GetString("$this.Text");
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			m_point.X = Convert.ToDouble(txtX.Value);
			m_point.Y = Convert.ToDouble(txtY.Value);
			// Setting DialogResult ends a modal ShowDialog call.
			DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}
	}
}
