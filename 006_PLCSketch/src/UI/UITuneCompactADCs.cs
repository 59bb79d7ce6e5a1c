/*
 * Dialog that lists a compact PLC's ADC channel settings and lets the user edit or tune the
 * checked channels. It can also download their correction table to the board, compare that table
 * with the board's copy, and poll live readings into a chart. Every row keeps its ADCSetting
 * object in Tag, so edits made by the sub-dialogs or by table recovery are shown by rewriting that
 * row's sub-items from the same object. Download and Check both build their bytes through
 * GetADCBuffer. Read clears the board's UIEnabled flag, starts the timer and opens a modal chart;
 * Stop, also run when the chart closes, reverses this and closes App.Channel.
 */
using System;
using System.Windows.Forms;

using RalroVio;
using LorleLor;
using LorleLor.Protocols;
using RalroVio.Controls;

namespace PLCSketch.UI
{
  /// <summary>
  /// The constructor casts the PLC to DDCCompact and uses the result, so plc must be a DDCCompact,
  /// and the board passed in must not be null.
  /// </summary>
  public class UITuneCompactADCs : System.Windows.Forms.Form
  {
    private System.Windows.Forms.ColumnHeader colSensor;
    private System.Windows.Forms.ListView lswADCs;
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.ColumnHeader colChannel;
    private System.Windows.Forms.ColumnHeader colA;
    private System.Windows.Forms.ColumnHeader colB;
    private System.Windows.Forms.ColumnHeader colCorrection;
    private System.Windows.Forms.ColumnHeader colSamples;
    private RalroVio.Controls.TitleBar panBottom;
    private RalroVio.Controls.exButton btnClose;
    private RalroVio.Controls.exButton btnModify;
    private RalroVio.Controls.exButton btnStartTune;
    private RalroVio.Controls.exButton btnWrite;
    private bool m_useCPUBridge;
    private PLC m_plc;
    public SmartBoard m_board;
    /// <summary>
    /// Set from the PLC code and copied into board.Slot, so pings, register writes and memory reads
    /// all address the same board.
    /// </summary>
    private int m_slot;
    private RalroVio.Controls.exButton btnRead;
    private System.Windows.Forms.ColumnHeader colValues;
    private RalroVio.Controls.exButton btnStop;
    /// <summary>
    /// Chart window that is open during a read; null whenever none is open, and the tick only
    /// pushes data while it is set.
    /// </summary>
    private UIGraph m_Graph;
    /// <summary>
    /// WinForms timer, so ticks run on the UI thread, also while the modal chart is shown; the
    /// designer's 250 ms is replaced by 2000 ms when a read starts.
    /// </summary>
    private System.Windows.Forms.Timer tmrPolling;
    private RalroVio.Controls.exButton btnCheck;
    
    public UITuneCompactADCs(PLC plc, System.Collections.ArrayList ADCsSettings, SmartBoard board, bool useCPUBridge)
    {
      Closing += new System.ComponentModel.CancelEventHandler(UITuneADCs_Closing);
      m_useCPUBridge = useCPUBridge;
      InitializeComponent();

      // Tune and Check need at least one checked row; lswADCs_ItemCheck turns them on and off from
      // here on.
      btnCheck.Enabled = false;
      m_plc = plc;
      m_board = board;
      m_slot = plc.Code;
      board.Slot = plc.Code;
      // Start of the board's ADC area; tmrPolling_Tick reads two bytes per ADC from this address.
      board.ADCAddress = (uint)(plc as DDCCompact).INTERNAL_AIEUAREA_ADDRESS;

      this.Text += " - " + plc.ToString();
      
      int i=1;
      ADCSetting aS;
      System.Windows.Forms.ListViewItem Li;
      System.Windows.Forms.ListViewItem.ListViewSubItem[] subItems;
      // One row per setting, with sub-items in column order: 0 name, 1 type, 2 formula, 3 abin, 4
      // bbin, 5 sample list, 6 live value (empty until polling).
      foreach(ADCSetting adc in ADCsSettings)
      {
        aS=adc;

        subItems=new System.Windows.Forms.ListViewItem.ListViewSubItem[7];
        subItems[0]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        subItems[0].Text=aS.Name;
        subItems[1]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        subItems[1].Text=aS.TypeName();
        subItems[2]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        subItems[2].Text=aS.Formula();
        subItems[3]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        subItems[3].Text=aS.abin.ToString();
        subItems[4]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        subItems[4].Text=aS.bbin.ToString();
        subItems[5]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        string samples="";
        for (int j = 0; j < aS.Samples.Length; j++)
        {
            // Invariant format always gives a dot decimal; samples {0, 20.5} with UMSample "mA"
            // produce "0.0 mA 20.5 mA ".
            samples += string.Format(System.Globalization.NumberFormatInfo.InvariantInfo,
                                    "{0:#0.0#} ", aS.Samples[j]) + aS.UMSample + " ";
        }
        subItems[5].Text=samples;
        subItems[6]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
        subItems[6].Text="";
        
        // The first sub-item becomes the row text; Tag holds the same ADCSetting reference that
        // the other handlers cast back.
        Li=new System.Windows.Forms.ListViewItem(subItems,0);
        Li.Tag=aS;
        lswADCs.Items.Add(Li);
        i++;
      }
      // The selection and check handlers are attached on Load, once the rows exist; the designer
      // wires only the empty SelectedIndexChanged_1 handler.
      Load += new EventHandler(UITuneADCs_Load);
    }

    /// <summary>
    /// Has the shape of System.Threading.TimerCallback and runs one polling pass directly; the tick
    /// handler ignores both of its arguments.
    /// </summary>
    void Callback(object state)
    {
      tmrPolling_Tick(null, null);
    }

    private void UITuneADCs_Load(object sender, EventArgs e)
    {
      this.lswADCs.SelectedIndexChanged += new System.EventHandler(this.lswADCs_SelectedIndexChanged);
      this.lswADCs.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lswADCs_ItemCheck);
    }

    /// <summary>
    /// Uses the PLC's own settings list and its first board, with the CPU bridge off; if that board
    /// is not a SmartBoard, the cast yields null and the main constructor throws when it sets Slot.
    /// </summary>
    public UITuneCompactADCs(PLC plc) : this(plc, plc.Settings.ADCsSettings, plc.Boards.boardslist[0] as SmartBoard, false)
    {

    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    #region Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITuneCompactADCs));
      this.lswADCs = new System.Windows.Forms.ListView();
      this.colChannel = new System.Windows.Forms.ColumnHeader();
      this.colSensor = new System.Windows.Forms.ColumnHeader();
      this.colCorrection = new System.Windows.Forms.ColumnHeader();
      this.colA = new System.Windows.Forms.ColumnHeader();
      this.colB = new System.Windows.Forms.ColumnHeader();
      this.colSamples = new System.Windows.Forms.ColumnHeader();
      this.colValues = new System.Windows.Forms.ColumnHeader();
      this.panBottom = new RalroVio.Controls.TitleBar();
      this.btnCheck = new RalroVio.Controls.exButton();
      this.btnRead = new RalroVio.Controls.exButton();
      this.btnWrite = new RalroVio.Controls.exButton();
      this.btnStartTune = new RalroVio.Controls.exButton();
      this.btnClose = new RalroVio.Controls.exButton();
      this.btnModify = new RalroVio.Controls.exButton();
      this.btnStop = new RalroVio.Controls.exButton();
      this.tmrPolling = new System.Windows.Forms.Timer(this.components);
      this.panBottom.SuspendLayout();
      this.SuspendLayout();
      // 
      // lswADCs
      // 
      resources.ApplyResources(this.lswADCs, "lswADCs");
      this.lswADCs.AutoArrange = false;
      this.lswADCs.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.lswADCs.CheckBoxes = true;
      this.lswADCs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colChannel,
            this.colSensor,
            this.colCorrection,
            this.colA,
            this.colB,
            this.colSamples,
            this.colValues});
      this.lswADCs.Cursor = System.Windows.Forms.Cursors.Arrow;
      this.lswADCs.FullRowSelect = true;
      this.lswADCs.GridLines = true;
      this.lswADCs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
      this.lswADCs.HideSelection = false;
      this.lswADCs.MultiSelect = false;
      this.lswADCs.Name = "lswADCs";
      this.lswADCs.UseCompatibleStateImageBehavior = false;
      this.lswADCs.View = System.Windows.Forms.View.Details;
      this.lswADCs.SelectedIndexChanged += new System.EventHandler(this.lswADCs_SelectedIndexChanged_1);
      // 
      // colChannel
      // 
      resources.ApplyResources(this.colChannel, "colChannel");
      // 
      // colSensor
      // 
      resources.ApplyResources(this.colSensor, "colSensor");
      // 
      // colCorrection
      // 
      resources.ApplyResources(this.colCorrection, "colCorrection");
      // 
      // colA
      // 
      resources.ApplyResources(this.colA, "colA");
      // 
      // colB
      // 
      resources.ApplyResources(this.colB, "colB");
      // 
      // colSamples
      // 
      resources.ApplyResources(this.colSamples, "colSamples");
      // 
      // colValues
      // 
      resources.ApplyResources(this.colValues, "colValues");
      // 
      // panBottom
      // 
      this.panBottom.Angle = 45F;
      this.panBottom.Border = true;
      this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
      this.panBottom.Controls.Add(this.btnCheck);
      this.panBottom.Controls.Add(this.btnRead);
      this.panBottom.Controls.Add(this.btnWrite);
      this.panBottom.Controls.Add(this.btnStartTune);
      this.panBottom.Controls.Add(this.btnClose);
      this.panBottom.Controls.Add(this.btnModify);
      this.panBottom.Controls.Add(this.btnStop);
      resources.ApplyResources(this.panBottom, "panBottom");
      this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
      this.panBottom.ForeColor = System.Drawing.Color.White;
      this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
      this.panBottom.Name = "panBottom";
      this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
      this.panBottom.Title = null;
      this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
      // 
      // btnCheck
      // 
      resources.ApplyResources(this.btnCheck, "btnCheck");
      this.btnCheck.BackColor = System.Drawing.SystemColors.Control;
      this.btnCheck.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnCheck.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnCheck.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnCheck.Caption = "Check Tarature";
      this.btnCheck.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnCheck.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnCheck.ForeColor = System.Drawing.Color.White;
      this.btnCheck.Image = null;
      this.btnCheck.Name = "btnCheck";
      this.btnCheck.Radius = 8;
      this.btnCheck.TrasparentColor = System.Drawing.Color.Purple;
      this.btnCheck.Click += new System.EventHandler(this.btnCheck_Click);
      // 
      // btnRead
      // 
      resources.ApplyResources(this.btnRead, "btnRead");
      this.btnRead.BackColor = System.Drawing.SystemColors.Control;
      this.btnRead.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnRead.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnRead.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnRead.Caption = "Leggi ADC";
      this.btnRead.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnRead.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnRead.ForeColor = System.Drawing.Color.White;
      this.btnRead.Image = null;
      this.btnRead.Name = "btnRead";
      this.btnRead.Radius = 8;
      this.btnRead.TrasparentColor = System.Drawing.Color.Purple;
      this.btnRead.Click += new System.EventHandler(this.btnRead_Click);
      // 
      // btnWrite
      // 
      resources.ApplyResources(this.btnWrite, "btnWrite");
      this.btnWrite.BackColor = System.Drawing.SystemColors.Control;
      this.btnWrite.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnWrite.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnWrite.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnWrite.Caption = "Download";
      this.btnWrite.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnWrite.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnWrite.ForeColor = System.Drawing.Color.White;
      this.btnWrite.Image = null;
      this.btnWrite.Name = "btnWrite";
      this.btnWrite.Radius = 8;
      this.btnWrite.TrasparentColor = System.Drawing.Color.Purple;
      this.btnWrite.Click += new System.EventHandler(this.btnWrite_Click);
      // 
      // btnStartTune
      // 
      resources.ApplyResources(this.btnStartTune, "btnStartTune");
      this.btnStartTune.BackColor = System.Drawing.SystemColors.Control;
      this.btnStartTune.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnStartTune.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnStartTune.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnStartTune.Caption = "Inizia Taratura...";
      this.btnStartTune.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnStartTune.DialogResult = System.Windows.Forms.DialogResult.None;
      this.btnStartTune.ForeColor = System.Drawing.Color.White;
      this.btnStartTune.Image = null;
      this.btnStartTune.Name = "btnStartTune";
      this.btnStartTune.Radius = 8;
      this.btnStartTune.TrasparentColor = System.Drawing.Color.Purple;
      this.btnStartTune.Click += new System.EventHandler(this.btnStartTune_Click);
      // 
      // btnClose
      // 
      resources.ApplyResources(this.btnClose, "btnClose");
      this.btnClose.BackColor = System.Drawing.SystemColors.Control;
      this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnClose.Caption = "Ok";
      this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.btnClose.ForeColor = System.Drawing.Color.White;
      this.btnClose.Image = null;
      this.btnClose.Name = "btnClose";
      this.btnClose.Radius = 9;
      this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
      this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
      // 
      // btnModify
      // 
      resources.ApplyResources(this.btnModify, "btnModify");
      this.btnModify.BackColor = System.Drawing.SystemColors.Control;
      this.btnModify.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnModify.Caption = "Modifica";
      this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnModify.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnModify.ForeColor = System.Drawing.Color.White;
      this.btnModify.Image = null;
      this.btnModify.Name = "btnModify";
      this.btnModify.Radius = 8;
      this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
      this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
      // 
      // btnStop
      // 
      resources.ApplyResources(this.btnStop, "btnStop");
      this.btnStop.BackColor = System.Drawing.SystemColors.Control;
      this.btnStop.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
      this.btnStop.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
      this.btnStop.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
      this.btnStop.Caption = "Stop";
      this.btnStop.Cursor = System.Windows.Forms.Cursors.Hand;
      this.btnStop.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnStop.ForeColor = System.Drawing.Color.White;
      this.btnStop.Image = null;
      this.btnStop.Name = "btnStop";
      this.btnStop.Radius = 8;
      this.btnStop.TrasparentColor = System.Drawing.Color.Purple;
      this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
      // 
      // tmrPolling
      // 
      this.tmrPolling.Interval = 250;
      this.tmrPolling.Tick += new System.EventHandler(this.tmrPolling_Tick);
      // 
      // UITuneCompactADCs
      // 
      resources.ApplyResources(this, "$this");
      this.BackColor = System.Drawing.SystemColors.Window;
      this.ControlBox = false;
      this.Controls.Add(this.panBottom);
      this.Controls.Add(this.lswADCs);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "UITuneCompactADCs";
      this.panBottom.ResumeLayout(false);
      this.ResumeLayout(false);

    }
    #endregion

    /// <summary>
    /// MultiSelect is off, so at most one row can be selected.
    /// </summary>
    private void lswADCs_SelectedIndexChanged(object sender, EventArgs e)
    {
      btnModify.Enabled=lswADCs.SelectedItems.Count>0;
    }

    /// <summary>
    /// ShowDialog's result is ignored, so sub-items 1 to 5 are always rewritten from the row's
    /// ADCSetting; this shows whatever the dialog left in that shared object.
    /// </summary>
    private void btnModify_Click(object sender, EventArgs e)
    {
      if(lswADCs.SelectedItems.Count>0)
      {
        ADCSetting adc=(ADCSetting)lswADCs.SelectedItems[0].Tag;
        UIADCSetting uIADCSetting=new UIADCSetting(lswADCs.SelectedItems[0].Text, adc, m_plc);
        uIADCSetting.ShowDialog(this);
        lswADCs.SelectedItems[0].SubItems[1].Text=adc.TypeName();
        lswADCs.SelectedItems[0].SubItems[2].Text=adc.Formula();
        lswADCs.SelectedItems[0].SubItems[3].Text=adc.abin.ToString();
        lswADCs.SelectedItems[0].SubItems[4].Text=adc.bbin.ToString();
        string samples="";
          for (int j = 0; j < adc.Samples.Length; j++)
          {
              samples += string.Format(System.Globalization.NumberFormatInfo.InvariantInfo,
                                      "{0:#0.0#} ", adc.Samples[j]) + adc.UMSample + " ";
          }
        lswADCs.SelectedItems[0].SubItems[5].Text=samples;
        lswADCs.Update();
      }
    }

    /// <summary>
    /// Setting DialogResult ends the modal loop of this form.
    /// </summary>
    private void btnClose_Click(object sender, EventArgs e)
    {
      DialogResult=DialogResult.OK;
    }

    /// <summary>
    /// Only the checked rows' settings go to the tuning dialog. Afterwards columns 1 to 4 of those
    /// rows are rewritten; the sample column is left as it was.
    /// </summary>
    private void btnStartTune_Click(object sender, EventArgs e)
    {
      Cursor=Cursors.WaitCursor;
      System.Collections.ArrayList ADCs=new System.Collections.ArrayList();
      foreach(System.Windows.Forms.ListViewItem item in lswADCs.Items)
      {
        if(item.Checked)
          ADCs.Add(item.Tag);
      }
      UIADCCompactTuning uIADCCompactTuning=new UIADCCompactTuning(ref ADCs, m_board);
      // The wait cursor covers only the building of the tuning dialog, not the time it is open.
      Cursor=Cursors.Arrow;
      uIADCCompactTuning.ShowDialog(this);
      foreach(System.Windows.Forms.ListViewItem item in lswADCs.Items)
      {
        if(item.Checked)
        {
          ADCSetting adc=(ADCSetting)item.Tag;
          item.SubItems[1].Text=adc.TypeName();
          item.SubItems[2].Text=adc.Formula();
          item.SubItems[3].Text=adc.abin.ToString();
          item.SubItems[4].Text=adc.bbin.ToString();
        }
      }
      Cursor=Cursors.Arrow;
    }

    /// <summary>
    /// ItemCheck fires before Checked changes, so the row at e.Index still reports its old state.
    /// That is why the code uses e.NewValue and skips that row when looking for others. For
    /// example, with two rows checked, unchecking one first disables both buttons, then the loop
    /// finds the other row still checked and enables them again.
    /// </summary>
    private void lswADCs_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
    {
      if (e.NewValue == CheckState.Checked)
      {
          btnStartTune.Enabled = true;
          btnCheck.Enabled = true;
        lswADCs.Items[e.Index].BackColor=System.Drawing.Color.FromArgb(246,246,246);
      }
      else
      {
        lswADCs.Items[e.Index].BackColor=System.Drawing.SystemColors.Window;
          btnStartTune.Enabled=false;
          btnCheck.Enabled = false;
        foreach(System.Windows.Forms.ListViewItem item in lswADCs.Items)
        {
          if(item.Index!=e.Index)
          {
            if(item.Checked)
              {
                  btnStartTune.Enabled=true;
                  btnCheck.Enabled = true;
              }
          }
        }
      }
      // Repaints so the changed row background shows at once.
      lswADCs.Invalidate();
    }

    /// <summary>
    /// Used by Stop to put Tune and Check back to what the current check marks allow.
    /// </summary>
    private bool IsADCChecked()
    {
      foreach(System.Windows.Forms.ListViewItem item in lswADCs.Items)
      {
        if(item.Checked)
          return(true);
      }
      return(false);
    }

    /// <summary>
    /// Nothing is sent when the PLC has no ADCs. Otherwise the code writes the correction buffer to
    /// register 44, pauses 300 ms, writes the board's AI buffer to register 39 and then resets the
    /// board. Reset's result picks the success or failure message. The finally block always closes
    /// the channel.
    /// </summary>
    private void btnWrite_Click(object sender, EventArgs e)
    {
      Cursor=Cursors.WaitCursor;

      try
      {
        if (m_plc.Boards.ADCs.Count > 0)
        {
          App.Channel.Open(App.ConnectionType);
          App.Channel.PingBoard((byte)m_slot);
          m_board.AIFarmBuffer=GetADCBuffer(m_board.GetFirstAIFarmByte());
          m_board.CorrectionEnabled=true;
          byte[] buff=m_board.AIFarmBuffer;
          // The CRC covers every byte but the last two, which GetADCBuffer leaves free; the first
          // two bytes of BitConverter's result go into them.
          byte[] crc=BitConverter.GetBytes(Modbus.CRC16(buff, buff.Length-2));
          buff[buff.Length-2]=crc[0];
          buff[buff.Length-1]=crc[1];
          App.Channel.WriteRegisterSS((byte)m_board.Slot, 44, buff, true);
          System.Threading.Thread.Sleep(300);
          // Puts the board's AI settings back in slave mode before register 39 is written.
          m_board.SetAISlaveMode();
          App.Channel.WriteRegisterSS((byte)m_board.Slot, 39, m_board.AIBuffer, true);
          if(m_board.Reset())
          {
              Cursor = Cursors.Arrow;
              MessageBox.Show(App.Resources.GetString("MESSAGE_DOWNLOADCOMPLETED"), App.Resources.GetString("MESSAGE_CAPTION_DOWNLOADBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
          }
          else
          {
              Cursor = Cursors.Arrow;
              MessageBox.Show(App.Resources.GetString("MESSAGE_DOWNLOADFAILED"), App.Resources.GetString("MESSAGE_CAPTION_DOWNLOADBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
          }
        }
      }
      catch (Exception)
      {
          Cursor = Cursors.Arrow;
          MessageBox.Show(App.Resources.GetString("MESSAGE_DOWNLOADFAILED"), App.Resources.GetString("MESSAGE_CAPTION_DOWNLOADBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
      }
      finally
      {
          App.Channel.Close();
          Cursor = Cursors.Arrow;
      }
    }

    /// <summary>
    /// Layout is a farm byte followed by 4 bytes per row, then 2 CRC bytes left zero. Each row adds
    /// the first two bytes that BitConverter gives for abin and then for bbin. With 2 ADCs the
    /// buffer is 11 bytes: 0 farm, 1-4 row 0, 5-8 row 1, 9-10 CRC. The size comes from the board's
    /// ADC count, but the rows come from the list, so the two counts must match.
    /// </summary>
    public byte[] GetADCBuffer(byte firstfarmbyte)
    {
      byte[] ADCBuffer=new byte[1+m_board.ADCs.Count*4+2];
      byte[] temp=new byte[2];
      ADCBuffer[0]=firstfarmbyte;
      int i=1;
      foreach(System.Windows.Forms.ListViewItem item in lswADCs.Items)
      {
        ADCSetting adc=(ADCSetting)item.Tag;
        temp=System.BitConverter.GetBytes(adc.abin);
        ADCBuffer[i]=temp[0];
        ADCBuffer[i + 1] = temp[1];
        temp=System.BitConverter.GetBytes(adc.bbin);
        ADCBuffer[i + 2] = temp[0];
        ADCBuffer[i + 3] = temp[1];
        i+=4;
      }
      return(ADCBuffer);
    }

    /// <summary>
    /// Clears the value column, then opens the channel, which stays open until Stop. If the ping
    /// fails, only an error is shown.
    /// </summary>
    private void btnRead_Click(object sender, EventArgs e)
    {
      foreach(System.Windows.Forms.ListViewItem item in lswADCs.Items)
      {
        item.SubItems[6].Text="";
      }
      try
      {
        Cursor=Cursors.WaitCursor;
        App.Channel.Open(App.ConnectionType);
        if(App.Channel.PingBoard((byte)m_slot))
        {
          m_board.UIEnabled=false;

          // If the write and reset of register 39 fail, UIEnabled is set back and an error is
          // shown, but polling still starts.
          try
          {
            App.Channel.WriteRegisterSS64((byte)m_slot, 39, m_board.AIBuffer, true);
            m_board.Reset();
          }
          catch(Exception)
          {
            m_board.UIEnabled=true;
            Cursor=Cursors.Arrow;
            MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTDISABLEENGINE"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
          }
          tmrPolling.Interval = 2000;
          tmrPolling.Start();
          btnStop.Visible=true;
          btnStartTune.Enabled=false;
          btnWrite.Enabled=false;
          btnRead.Visible=false;
          btnClose.Enabled=false;
          Cursor=Cursors.Arrow;
          m_Graph=new UIGraph(UIGraph.TimeTypes.DATETIME);
          btnCheck.Enabled = false;
          // One SINT track per board ADC, named "0", "1" and so on, in the same order as the
          // values each tick sends.
          for(int i=0;i<m_board.ADCs.Count;i++)
          {
            Watch watch=new Watch();
            watch.Name=i.ToString();
            watch.Format="{0}";
            watch.EU="";
            watch.Type=RalroVio.Controls.Pin.Types.SINT;
            watch.Formula="";
            DataLoggers.Track t=m_Graph.AddTrack(watch, watch.Name, watch.Format, watch.EU, watch.Remark);
            t.MinDevToSample=1;
            t.DigitalMode=false;
            t.ShowStatistic=false;
            t.EU="";
          }
          // The fixed range 0 to 4095 fits the divided-by-16 values that the tick pushes.
          m_Graph.chart.Y1Autoscale=false;
          m_Graph.chart.Y1minValue=0;
          m_Graph.chart.Y1maxValue=4095;
          m_Graph.Text="Chart";
          m_Graph.FormClosed+=new FormClosedEventHandler(m_Graph_FormClosed);
          m_Graph.FormClosing+=new FormClosingEventHandler(m_Graph_FormClosing);
          // This call blocks until the chart closes; the chart's closing handlers then run Stop.
          m_Graph.ShowDialog();
        }
        else
        {
          Cursor=Cursors.Arrow;
          MessageBox.Show(App.Resources.GetString("MESSAGE_READBOARDFAILED"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }
      }
      catch(Exception)
      {
        Cursor=Cursors.Arrow;
        MessageBox.Show(App.Resources.GetString("MESSAGE_READBOARDFAILED"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
      }
    }

    /// <summary>
    /// Clearing m_Graph also stops any later tick from adding data to the closing chart.
    /// </summary>
    private void m_Graph_FormClosing(object sender, FormClosingEventArgs e)
    {
      // The chart is closing already, so Stop must not close it again. Stop's handler is called
      // as such: Mono keeps this window disabled while the chart is modal, which refuses PerformClick.
      m_Graph=null;
      btnStop_Click(sender, e);
    }

    /// <summary>
    /// Raised after FormClosing for the same chart; m_Graph ends up null, so neither Stop nor the
    /// tick uses the closed window.
    /// </summary>
    private void m_Graph_FormClosed(object sender, FormClosedEventArgs e)
    {
      btnStop.PerformClick();
      m_Graph=null;
    }

    /// <summary>
    /// Reads two bytes per board ADC from the ADC address. A false return is turned into an
    /// exception, so any failure only marks the value column red and leaves the last text in place.
    /// </summary>
    private void tmrPolling_Tick(object sender, EventArgs e)
    {
      try
      {
          byte[] outbuffer = new byte[m_board.ADCs.Count*2];

          if (App.Channel.ReadBoardMemory((byte)m_slot, (int)m_board.ADCAddress, m_board.ADCs.Count * 2, ref outbuffer))
          {
            int j=0;
            int k=0;
            float[] values = new float[lswADCs.Items.Count];
            foreach(ListViewItem item in lswADCs.Items)
            {
              ADCSetting adc=(ADCSetting)item.Tag;
              // The array from GetBytes only serves as a buffer; its first two bytes are
              // overwritten with the reading and decoded as UInt16.
              byte[] temp=System.BitConverter.GetBytes(adc.abin);
              temp[0] = outbuffer[j];
              temp[1] = outbuffer[j + 1];
              int val = BitConverter.ToUInt16(temp, 0);

              if (m_plc != null && m_plc is DDCCompact)
              {
                  // On a DDCCompact the raw reading is scaled by 16 before the correction is
                  // applied.
                  val *= 16;
              }

              // Worked example: raw 100 gives val 1600, and with Ca 2 and Cb 0, eu is 800. The
              // text then ends with "(1600) (100)", and the chart receives 100.
              double eu = (double)val / adc.Ca - (double)adc.Cb / adc.Ca;

              item.SubItems[6].Text = string.Format(EU.GetXFormat(adc.Type), eu) + " " + adc.UMSample + string.Format(" ({0})", val) + string.Format(" ({0})", val / 16);
              item.SubItems[6].ForeColor = System.Drawing.Color.Black;
              // Integer division happens before the value is converted to float, so the chart gets
              // whole counts.
              values[k] = val / 16;
              j+=2;
              k++;
            }
            if(m_Graph!=null)
            {
              m_Graph.AddData(DateTime.Now, values, values.Length);
            }
          }
          else
              throw new Exception();
      }
      catch(Exception)
        {
          foreach(ListViewItem item2 in lswADCs.Items)
          {
            item2.SubItems[6].ForeColor=System.Drawing.Color.Red;
          }
        }
    }

    /// <summary>
    /// The timer stops first, so no poll runs while register 39 is rewritten and the board is
    /// reset. The channel is closed even if that step fails, and the buttons are put back to their
    /// pre-read states.
    /// </summary>
    private void btnStop_Click(object sender, EventArgs e)
    {
      tmrPolling.Stop();
      m_board.UIEnabled=true;
      try
      {
          Cursor = Cursors.WaitCursor;
          App.Channel.WriteRegisterSS64((byte)m_slot, 39, m_board.AIBuffer, true);
          m_board.Reset();
          Cursor = Cursors.Arrow;
      }
      catch (Exception)
      {
          Cursor = Cursors.Arrow;
          MessageBox.Show(App.Resources.GetString("MESSAGE_REUIENGINE"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
      }
      App.Channel.Close();
      btnStop.Visible=false;
      btnRead.Visible=true;
      btnStartTune.Enabled=btnCheck.Enabled=IsADCChecked();
      btnClose.Enabled=true;
      btnWrite.Enabled=true;
      // When Stop runs from the chart's FormClosing, m_Graph is already null, so the chart is not
      // closed a second time.
      if(m_Graph!=null)
      {
        m_Graph.Close();
      }
    }

    /// <summary>
    /// Reads register 44 back with the same length as the buffer built from the project. All bytes
    /// except the last two CRC bytes are compared. If they differ and the user answers Yes, the
    /// board's values are copied into the checked rows' settings.
    /// </summary>
    private void btnCheck_Click(object sender, EventArgs e)
    {
      Cursor = Cursors.WaitCursor;
      string temp = "";
      byte[] buff = GetADCBuffer(m_board.GetFirstAIFarmByte());
      byte[] outBuff = new byte[buff.Length];
      byte[] boardEnabled = new byte[1];
      byte[] outInfoBuffer = new byte[m_board.InfoBuffer.Length];
      try
      {
        if (m_board.ADCs.Count > 0)
        {
          App.Channel.Open(App.ConnectionType);
          if (!App.Channel.PingBoard((byte)m_slot))
            throw (new Exception());
          if (App.Channel.ReadRegisterSS((byte)m_slot, 44, outBuff.Length, ref outBuff, true))
          {
            bool isAngular=true;
            for (int i = 0; i < outBuff.Length-2; i++)
            {
              if (outBuff[i] != buff[i])
              {
                isAngular = false;
                break;
              }
            }
            if (isAngular)
              temp += "Tabella correzioni uguale a quella di progetto\n";
            else
            {
              if (MessageBox.Show(App.Resources.GetString("MESSAGE_CAPTION_RECOVERYBOARD"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
              {

                // loc advances 4 bytes for every row, checked or not, so each row reads its own
                // slot at offset 1 + 4 × row index.
                int loc = 1;
                foreach (System.Windows.Forms.ListViewItem item in lswADCs.Items)
                {
                  if (item.Checked)
                  {
                    ADCSetting adc = (ADCSetting)item.Tag;
                    int valueIn = BitConverter.ToInt16(outBuff, loc);
                    int valueOut = BitConverter.ToInt16(outBuff, loc + 2);

                    // Both values are read as signed 16-bit. For example, valueIn -3277 gives a =
                    // 1 - 0.05 ≈ 0.95, and valueOut 12 gives b = 12.
                    adc.a = (valueIn / 65536f) + 1;
                    adc.b = valueOut;
                  }
                  loc += 4;
                }
                // Columns 1 to 4 are refreshed from abin, bbin and the formula, which are now read
                // from the recovered a and b.
                temp = "Tabella correzioni recuperata e memorizzata nel progetto\n";
                foreach (System.Windows.Forms.ListViewItem item in lswADCs.Items)
                {
                  if (item.Checked)
                  {
                    ADCSetting adc = (ADCSetting)item.Tag;
                    item.SubItems[1].Text = adc.TypeName();
                    item.SubItems[2].Text = adc.Formula();
                    item.SubItems[3].Text = adc.abin.ToString();
                    item.SubItems[4].Text = adc.bbin.ToString();
                  }
                }
              }
              else
                temp += "Tabella correzioni diversa da quella di progetto\n";
            }
            Cursor = Cursors.Arrow;
            MessageBox.Show(temp, App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
          }
          else
          {
            Cursor = Cursors.Arrow;
            MessageBox.Show(App.Resources.GetString("MESSAGE_READBOARDFAILED"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
          }
        }
      }
      catch (Exception)
      {
          Cursor = Cursors.Arrow;
          MessageBox.Show(App.Resources.GetString("MESSAGE_READBOARDFAILED"), App.Resources.GetString("MESSAGE_CAPTION_READBOARD"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
      }
      finally
      {
          // Runs on every path, including when the ping fails and throws.
          App.Channel.Close();
          Cursor = Cursors.Arrow;
      }
    }

    private void UITuneADCs_Closing(object sender, System.ComponentModel.CancelEventArgs e)
    {
      
    }

    private void lswADCs_SelectedIndexChanged_1(object sender, EventArgs e)
    {
    }
  }
}
