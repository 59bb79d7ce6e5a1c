/*
 * Handles main-form events for the graphical PLC debug view: synoptic zoom, board selection on the
 * PLC drawing, and on-demand resets or diagnostic reads over the communication channel. Clicking a
 * slot or a blank area stores the chosen expansion board in m_debugselectedboard and shows or
 * hides the slot buttons. The reset and slave-diagnostic handlers then act on that stored board.
 * Each communication handler opens App.Channel, reports failures to the output pane instead of
 * throwing, and closes the channel through CloseComunication in a finally block. The slot handlers
 * also reset the current PLC before closing; the CPU diagnostic does not.
 */
using System;
using System.Text;
using System.IO;
using System.Runtime.CompilerServices;
using System.Timers;
using System.Runtime.ConstrainedExecution;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Collections.Generic;
using Microsoft.Win32;
using System.Management;
using RalroVio;
using RalroVio.Controls;
using PLCSketch.UI;
using PLCSketch.Resources;

namespace PLCSketch
{
  public partial class MainForm : Form
  {
    /// <summary>
    /// Only the z-order buttons follow the enable flag; the rotate and flip buttons are disabled
    /// whatever is passed.
    /// </summary>
    internal void HMIDesignerEnableButtonsNoTransform(bool enable)
    {
      tlbBringFront.Enabled = enable;
      tlbBringBack.Enabled = enable;
      tlbRotate90DX.Enabled = false;
      tlbRotate90SX.Enabled = false;
      tlbRotate180.Enabled = false;
      tlbFlipH.Enabled = false;
      tlbFlipV.Enabled = false;
    }

    private void mnu_SynopticZoom_Click(object sender, EventArgs e)
    {
      // Acts only when the active MDI child is a synoptic window; otherwise the menu check marks
      // are left unchanged.
      if(ActiveMdiChild is UISynoptic)
      {
        UISynoptic uis_a = ActiveMdiChild as UISynoptic;

        // Each branch checks exactly one zoom item and unchecks the other four, so only one item
        // is ever checked.
        if(sender == mnu_SynopticZoom50)
        {
          mnu_SynopticZoom100.Checked = false;
          mnu_SynopticZoom200.Checked = false;
          mnu_SynopticZoom150.Checked = false;
          mnu_SynopticZoom75.Checked = false;
          mnu_SynopticZoom50.Checked = true;
          uis_a.SetZoom(0.5);
        }
        else
          if(sender == mnu_SynopticZoom75)
          {
            mnu_SynopticZoom100.Checked = false;
            mnu_SynopticZoom200.Checked = false;
            mnu_SynopticZoom150.Checked = false;
            mnu_SynopticZoom75.Checked = true;
            mnu_SynopticZoom50.Checked = false;
            uis_a.SetZoom(0.75);
          }
          else
            if(sender == mnu_SynopticZoom150)
            {
              mnu_SynopticZoom100.Checked = false;
              mnu_SynopticZoom200.Checked = false;
              mnu_SynopticZoom150.Checked = true;
              mnu_SynopticZoom75.Checked = false;
              mnu_SynopticZoom50.Checked = false;
              uis_a.SetZoom(1.5);
            }
            else
              if(sender == mnu_SynopticZoom200)
              {
                mnu_SynopticZoom100.Checked = false;
                mnu_SynopticZoom200.Checked = true;
                mnu_SynopticZoom150.Checked = false;
                mnu_SynopticZoom75.Checked = false;
                mnu_SynopticZoom50.Checked = false;
                uis_a.SetZoom(2);
              }
              else
              {
                mnu_SynopticZoom100.Checked = true;
                mnu_SynopticZoom200.Checked = false;
                mnu_SynopticZoom150.Checked = false;
                mnu_SynopticZoom75.Checked = false;
                mnu_SynopticZoom50.Checked = false;
                uis_a.SetZoom(1);
              }
      }
    }

    private void mnu_SynopticZoom150_Click(object sender, EventArgs e)
    {

    }

    private void btnReset_Click(object sender, EventArgs e)
    {
      // The reset runs only after the user confirms, and it reuses the PLC menu's reset handler
      // with null arguments.
      if(MessageBox.Show(ResStrings.QUESTION_RESET, ResStrings.CAPTION_RESET, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
        m_mnuPLCReset_Click(null, null);
    }

    /// <summary>
    /// Restores the CPU-level state: clears the board selection, hides the slot buttons and
    /// re-enables the CPU diagnostic. Its argument is never read, so callers may pass null.
    /// </summary>
    private void PlcGraphDebug_ClickOnBlank(GraphPlc.ClickOnSlotArgs e)
    {
      m_debugselectedboard = null;
      btnResetSlot.Visible = false;
      btnDiagnosticSlave.Visible = false;
      btnDiagnosticCPU.Enabled = true;
      /* Aggiorno la statusbar */
      string tutt = m_currentplc.Name + String.Format(" - {0}({0:X2}H)", m_currentplc.Code);
      txtBoardName.Text = tutt;
      // The input and output counts come from the PLC's whole board collection, not from a single
      // board.
      int ai = m_currentplc.Boards.ADCs.Count;
      int ao = m_currentplc.Boards.DACs.Count;
      int di = m_currentplc.Boards.DIs.Count;
      int dou = m_currentplc.Boards.DOs.Count;
      string tutt2 = String.Format("AI:{0}  DI:{1}  AO:{2}  DO:{3}", ai, di, ao, dou);
      txtBoardIO.Text = tutt2;
      /* Abilito o disabilito i pulsanti alla toolbar */
      tlbSepDebug.Visible = false;
    }

    /// <summary>
    /// Menu item that carries an arbitrary object in Tag, so a click handler can recover the data
    /// the item was built for.
    /// </summary>
    public class ExMenuItem : GraphicMenuItem
    {
      public object Tag;

      /// <summary>
      /// Passes null and the system menu font to the base constructor; only the text and the tag
      /// come from the caller.
      /// </summary>
      public ExMenuItem(string text, object tag) : base(text, null, SystemInformation.MenuFont)
      {
        this.Tag = tag;
      }
    }

    private enum ModifierType : int
    {
      DECIMAL = 0,
      HEX = 1,
      EU = 2
    }

    /// <summary>
    /// The run and stop toolbar buttons delegate to the PLC menu handlers, so both paths share one
    /// implementation.
    /// </summary>
    private void btnRunProgram_Click(object sender, EventArgs e)
    {
      this.m_mnuPLCRun_Click(null, null);
    }

    private void btnStopProgram_Click(object sender, EventArgs e)
    {
      this.m_mnuPLCStop_Click(null, null);
    }

    private enum MenuImages : int
    {
      NewProject = 0,
      OpenProject = 1,
      SaveProject = 2,
      PrintProject = 3,
      AddPLC = 4,
      BuildProject = 5,
      RebuildProject = 6,
      DownloadProject = 7,
      ComSettings = 8,
      TileVertical = 11,
      TileHorizontal = 12,
      Cascade = 13,
      Checked = 14,
      Delete = 15,
      Copy = 16,
      Properties = 17,
      AddProgram = 18,
      ImportProgram = 19,
      LocalVariables = 20,
      GlobalVariables = 59,
      Farm = 22,
      RunPLC = 26,
      StopPLC = 28,
      GlobalProjectVariables = 31,
      HelpGuide = 32,
      HelpIndex = 33,
      /// <summary>
      /// PLCComposer shares the value 4 with AddPLC, so both names resolve to the same image index.
      /// </summary>
      PLCComposer = 4,
      StartDebug = 60,
      Alarms = 38,
      Graph = 39,
      ModemSettings = 40,
      AddSynoptic = 41,
      Users = 42,
      AddUser = 43,
      AddAlarm = 44,
      Clock = 45,
      AddTrend = 58,
    }

    private enum OSs : int
    {
      OTHERS = 0,
      VISTA = 1
    }

    #region Diagnostica
    /// <summary>
    /// Updates the status bar and the debug toolbar for the clicked slot. Only a SmartBoard can be
    /// targeted by the slot reset and slave diagnostic.
    /// </summary>
    private void PlcGraphDebug_ClickOnSlot(GraphPlc.ClickOnSlotArgs e)
    {
      // The status bar is rewritten only for a real board; a CPU click is handled at the end.
      if(!e.CPUSelected && e.Board != null)
      {
        /* Aggiorno la statusbar */
        string tutt = e.Board.Name + string.Format(" - {0}({0:X2}H)", e.Board.Slot);
        txtBoardName.Text = tutt;
        int ai = e.Board.ADCs.Count;
        int ao = e.Board.DACs.Count;
        int di = e.Board.DIs.Count;
        int dou = e.Board.DOs.Count;
        string tutt2 = String.Format("AI:{0}  DI:{1}  AO:{2}  DO:{3}", ai, di, ao, dou);
        txtBoardIO.Text = tutt2;
      }
      /* Abilito o disabilito i pulsanti alla toolbar */
      if(e.CPUSelected == false && e.Board is SmartBoard)
      {
        // The stored board is what btnResetSlot_Click and btnDiasnoticSlave_Click later act on, so
        // it must be set before those buttons are shown.
        m_debugselectedboard = e.Board;
        btnResetSlot.Visible = true;
        btnDiagnosticSlave.Visible = true;
        btnDiagnosticCPU.Enabled = false;
        tlbSepDebug.Visible = true;
      }
      else if(!e.CPUSelected)
      {
        // A board that is not a SmartBoard clears the selection, so the slot buttons cannot act on
        // a stale board.
        m_debugselectedboard = null;
        btnResetSlot.Visible = false;
        btnDiagnosticSlave.Visible = false;
        btnDiagnosticCPU.Enabled = true;
        tlbSepDebug.Visible = false;
      }
      // A CPU click falls back to the blank-click state, which also replaces the status bar text
      // with the PLC's own name and counts.
      if(e.CPUSelected)
      {
        PlcGraphDebug_ClickOnBlank(null);
      }
    }

    private void btnResetSlot_Click(object sender, EventArgs e)
    {
      // Rechecks the stored board, because the slot buttons act on whatever the last slot click
      // left in m_debugselectedboard.
      if(m_debugselectedboard != null && m_debugselectedboard is SmartBoard)
      {
        // Brings the output tab forward so the progress messages written below are visible.
        tabOutput.Select();
        string messaggio = m_debugselectedboard.Name + String.Format(" {0}({0:X2}H)", m_debugselectedboard.Slot);
        if(MessageBox.Show(ResStrings.QUESTION_SLOTS, ResStrings.CAPTION_SLOTS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
        {
          // If the channel cannot be opened, the finally block below never runs, so no PLC reset
          // or close is attempted.
          if(App.Channel.Open(App.ConnectionType))
          {
            try
            {
              App.AddOutputStringWithTime("Preparazione della CPU per la lettura della diagnostica di una scheda di espansione " + messaggio + "...");
              // A false result and an exception are reported separately: false means the reset was
              // not sent, while any exception lands in the catch.
              if((m_debugselectedboard as SmartBoard).ResetBoardAsSlave(false))
              {
                App.AddOutputStringWithTime("Reset avvenuto in modo corretto sulla scheda di espansione " + messaggio);
              }
              else
              {
                App.AddOutputStringWithTime("Non è stato possibile inviare il reset alla scheda di espansione " + messaggio);
              }
            }
            catch
            {
              App.AddOutputStringWithTime("Non è stato possibile leggere la diagnostica dalla scheda di espansione " + messaggio);
            }
            finally
            {
              App.AddOutputStringWithTime("Ripristino della CPU...");
              m_currentplc.Reset();
              CloseComunication();
            }
          }
          else
          {
            App.AddOutputStringWithTime("Non è stato possibile aprire il canale di comunicazione.");
          }
        }
      }
    }

    /// <summary>
    /// Closes App.Channel and logs the outcome against its port.
    /// </summary>
    private void CloseComunication()
    {
      App.AddOutputStringWithTime(String.Format(String.Format(App.Resources.GetString("UPLOAD_CLOSE_COMUNICATION"), App.Channel.Port)));
      try
      {
        App.Channel.Close();
      }
      catch(LorleLor.IO.IOException)
      {
        App.AddError(new Error(String.Format(App.Resources.GetString("COMUNICATION_ERROR_CANNOTCLOSE"), App.Channel.Port), App.Resources.GetString("COMUNICATION_CONTEXT")));
        return;
      }
      App.AddOutputString("");
    }

    private void btnDiasnoticSlave_Click(object sender, EventArgs e)
    {
      if(m_debugselectedboard != null && m_debugselectedboard is SmartBoard)
      {
        tabOutput.Select();
        // The slot appears here only as two-digit hex, e.g. slot 10 gives "(0AH)".
        string messaggio = m_debugselectedboard.Name + String.Format(" ({0:X2}H)", m_debugselectedboard.Slot);
        if(MessageBox.Show(ResStrings.QUESTION_SLOTSDIAGNOSTIC, ResStrings.CAPTION_SLOTS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
        {
          if(App.Channel.Open(App.ConnectionType))
          {
            try
            {
              // The buffer length sets how many bytes are requested, and the read fills the same
              // array through ref.
              byte[] value = new byte[12];
              App.AddOutputStringWithTime("Lettura diagnostica della scheda di espansione " + messaggio + "...");
              App.AddOutputStringWithTime("Preparazione della CPU del DDC per la lettura della diagnostica di una scheda di espansione " + messaggio + "...");
              // The CPU is prepared using its Code before the read, but the read itself is
              // addressed with LastWrittenCode plus the board's slot.
              App.Channel.PrepareDDCCompactForBypass(m_currentplc.Code);
              if(App.Channel.ReadRegisterSSByCPU(m_currentplc.LastWrittenCode, (byte)m_debugselectedboard.Slot, 14, 0, value.Length, ref value))
              {
                App.AddOutputStringWithTime("Letta diagnostica della scheda di espansione " + messaggio);
                // A null PLC and a non-null board select decoding as slot diagnostics; the CPU
                // handler passes the reverse pair.
                List<DiagnosticMessage> l = DDCCompact.GetDiagnosticMessages(null, m_debugselectedboard as SmartBoard, value);
                App.AddOutputString("\n===========================================================================================================================================");
                // An empty list means no fault was decoded, and a single "no problems" line is
                // printed instead.
                if(l.Count > 0)
                {
                  foreach(DiagnosticMessage s in l)
                  {
                    App.AddOutputString("DIAGNOSTICA:" + s.Message);
                  }
                }
                else
                {
                  App.AddOutputString("DIAGNOSTICA:La scheda di espansione non ha problemi nella diagnostica.");
                }
                App.AddOutputString("===========================================================================================================================================\n");
              }
              else
              {
                App.AddOutputString("Non è stato possibile leggere la diagnostica dalla scheda di espansione " + messaggio);
              }
            }
            catch
            {
              App.AddOutputString("Non è stato possibile leggere la diagnostica dalla scheda di espansione " + messaggio + ". Il DDC non risponde.");
            }
            finally
            {
              App.AddOutputStringWithTime("Ripristino della CPU del DDC...");
              m_currentplc.Reset();
              CloseComunication();
            }
          }
          else
          {
            App.AddOutputStringWithTime("Non è stato possibile aprire il canale di comunicazione.");
          }
        }
      }
    }

    private void btnDiagnosticCPU_Click(object sender, EventArgs e)
    {
      // Online diagnostics exist only for DDCCompact; any other PLC, or none at all, gets the "not
      // provided" message. Unlike the slot handlers, no confirmation is asked.
      if(m_currentplc != null && m_currentplc is DDCCompact)
      {
        tabOutput.Select();
        string messaggio = m_currentplc.Name + String.Format(" ({0:X2}H)", m_currentplc.Code);
        App.AddOutputStringWithTime("Lettura diagnostica del DDC " + messaggio + "...");
        if(App.Channel.Open(App.ConnectionType))
        {
          try
          {
            byte[] value;
            // The number of bytes read depends on the configuration: 11 for a stand-alone unit, 17
            // otherwise.
            if((m_currentplc as DDCCompact).IsStandAlone())
            {
              value = new byte[11];
            }
            else
            {
              value = new byte[17];
            }
            if(App.Channel.ReadRegister(m_currentplc.LastWrittenCode, 14, 0, value.Length, ref value, false))
            {
              App.AddOutputStringWithTime("Letta diagnostica ddel DDC " + messaggio);
              App.AddOutputString("\n===========================================================================================================================================");
              // A DDCCompact with a null board selects decoding as CPU diagnostics.
              List<DiagnosticMessage> l = DDCCompact.GetDiagnosticMessages(m_currentplc as DDCCompact, null, value);
              if(l.Count > 0)
              {
                foreach(DiagnosticMessage s in l)
                {
                  App.AddOutputString("DIAGNOSTICA:" + s.Message);
                }
              }
              else
              {
                App.AddOutputStringWithTime("DIAGNOSTICA:Il DDC non ha problemi nella diagnostica.");
              }
              App.AddOutputString("===========================================================================================================================================\n");
            }
            else
            {
              App.AddOutputStringWithTime("Non è stato possibile leggere la diagnostica del DDC " + messaggio + ". Il DDC non risponde.");
            }
          }
          catch
          {
            App.AddOutputStringWithTime("Non è stato possibile leggere la diagnostica del DDC " + messaggio);
          }
          finally
          {
            CloseComunication();
          }
        }
        else
        {
          App.AddOutputStringWithTime("Non è stato possibile aprire il canale di comunicazione.");
        }

      }
      else
      {
        App.AddOutputStringWithTime("Lettura della diagnostica offline non prevista per questo DDC.");
      }
    }
    #endregion
  }
}
