/*
 * Shared controller for the OPC value dialogs. Each dialog window creates one instance and passes
 * in its own buttons. The instance adds a progress panel and an error list to the window, applies
 * the dialog theme and title, and switches the buttons between view and edit mode. The window must
 * implement IDialogBase and holds the OPC group in CurrentOPCGroup. It forwards data changes to
 * ContinueDataChanged and collected write values to ContinueWrite; this class then writes the
 * values, reports the result in WriteCompleted, and removes the group on exit before closing the
 * window.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using SelriVo.Runtime;
using System.IO.IsolatedStorage;
using SelriVo.Runtime.Controls;
using MessageBox = SelriVo.Runtime.Controls.MessageBox;

namespace SelriVo.Icons.Dialogs
{
    using OPC = SelriVo.IO.OPCNet;
    public class DialogBase
    {
        private DialogButton btnModify;
        private DialogButton btnConfirm;
        private DialogButton btnCancel;
        private DialogButton btnExit;

        internal ProgressPanel ProgressPanel;
        internal ErrorsWindow ErrorsWindow;

        private IconBase m_icon;

        internal OPCGroup CurrentOPCGroup;
        /// <summary>
        /// Messages the window may add before calling ContinueWrite; a non-empty list shows the
        /// error list instead of writing.
        /// </summary>
        internal List<DialogError> Errors;
        /// <summary>
        /// True while the dialog is in edit mode; DigitalDialog ignores data changes while it is
        /// set, so the values being edited are not overwritten.
        /// </summary>
        internal bool Modifymode;
        /// <summary>
        /// Last overall quality recorded by ContinueDataChanged; in view mode the Modify button is
        /// shown only when it is good.
        /// </summary>
        internal OPC.Quality DataQuality;

        /// <summary>
        /// Items of the write in progress, kept so WriteCompleted can pair them with the per-item
        /// results.
        /// </summary>
        internal List<OPCItem> Writingitems;
        private Window m_window;

        public DialogBase(Window window, IconBase icon, DialogButton btnmodify, DialogButton btnconfirm, DialogButton btncancel, DialogButton btnexit)
        {
            this.m_window = window;
            this.m_icon = icon;

            this.Errors = new List<DialogError>();
            this.btnModify = btnmodify;
            this.btnConfirm = btnconfirm;
            this.btnCancel = btncancel;
            this.btnExit = btnexit;

            this.ProgressPanel = new ProgressPanel();
            ErrorsWindow = new ErrorsWindow();

            // Stays collapsed until ContinueWrite has errors to show; it sits in the grid's second
            // row, and the negative top margin pulls it up over the row above.
            ErrorsWindow.Margin = new Thickness(5, -50, 5, 5);
            ErrorsWindow.SetValue(Grid.RowProperty, 1);
            ErrorsWindow.Visibility = Visibility.Collapsed;

            (this.m_window.Content as Grid).Children.Add(ProgressPanel);
            (this.m_window.Content as Grid).Children.Add(ErrorsWindow);

            // The theme dictionary must be merged before the style lookup that follows, which
            // reads DialogWindowStyle from the window's resources.
            ResourceDictionary rsc = new ResourceDictionary();
            rsc.Source = new Uri("/SelriVo.Icons;Component/Dialogs/DialogTheme.xaml", UriKind.Relative);
            m_window.Resources.MergedDictionaries.Add(rsc);

            m_window.Style = (Style)m_window.Resources["DialogWindowStyle"];

            // A non-empty icon description wins; otherwise the title comes from the concrete
            // dialog type, and a type not listed keeps its existing title.
            if (this.m_icon.Description != "")
                m_window.Title = this.m_icon.Description;
            else
            {
                if (m_window is PIDDialog)
                    m_window.Title = Strings.STRING_PID;
                else if (m_window is ROnOffDialog)
                    m_window.Title = Strings.STRING_RONOFF;
                else if (m_window is CompensatorDialog)
                    m_window.Title = Strings.STRING_COMPENSATOR;
                else if (m_window is AlarmLightDialog)
                    m_window.Title = Strings.STRING_ALARMLIGHTDIALOG;
                else if (m_window is ClockDialog)
                    m_window.Title = Strings.STRING_CLOCK;
                else if (m_window is DigitalDialog)
                    m_window.Title = Strings.STRING_DIGITALINDICATOR;
                else if (m_window is SASchedulerDialog)
                    m_window.Title = Strings.STRING_SCHEDULERDAILY;
                else if (m_window is ValueDialog)
                    m_window.Title = Strings.STRING_NUMERICINDICATOR;
            }

            // All four buttons share btnCommand_Click, which tells them apart by sender; a button
            // passed as null is skipped here and in SetToModifyMode.
            if (btnModify != null)
            {
                btnModify.Click += new RoutedEventHandler(btnCommand_Click);
                btnModify.Text = Strings.STRING_MODIFY;
            }
            if (btnConfirm != null)
            {
                btnConfirm.Click += new RoutedEventHandler(btnCommand_Click);
                btnConfirm.Text = Strings.STRING_CONFIRM;
            }
            if (btnCancel != null)
            {
                btnCancel.Click += new RoutedEventHandler(btnCommand_Click);
                btnCancel.Text = Strings.STRING_CANCEL;
            }
            if (btnExit != null)
            {
                btnExit.Click += new RoutedEventHandler(btnCommand_Click);
                btnExit.Text = Strings.STRING_EXIT;
            }

            // The panel runs with the preparing message until ContinueDataChanged stops it or
            // ShowComError turns it into a warning.
            if (ProgressPanel != null)
            {
                ProgressPanel.ProgressMessage = Strings.MESSAGE_PREPARINGREADINGDATA;
                ProgressPanel.Start();
            }

            this.SetToModifyMode(false);
        }

        /// <summary>
        /// View mode shows Exit, and Modify when the data is good; edit mode shows Confirm and
        /// Cancel. The window then enables or disables its own inputs, and it must implement
        /// IDialogBase or the final call throws.
        /// </summary>
        internal void SetToModifyMode(bool state)
        {
            Modifymode = state;

            if (Modifymode)
            {
                if (btnConfirm != null)
                    btnConfirm.Visibility = Visibility.Visible;
                if (btnCancel != null)
                    btnCancel.Visibility = Visibility.Visible;
                if (btnExit != null)
                    btnExit.Visibility = Visibility.Collapsed;
                if (btnModify != null)
                    btnModify.Visibility = Visibility.Collapsed;
            }
            else
            {
                if (btnConfirm != null)
                    btnConfirm.Visibility = Visibility.Collapsed;
                if (btnCancel != null)
                    btnCancel.Visibility = Visibility.Collapsed;
                if (btnExit != null)
                    btnExit.Visibility = Visibility.Visible;
                // Modify appears only when the last DataQuality from ContinueDataChanged was good,
                // so a dialog with bad data cannot enter edit mode.
                if (btnModify != null)
                    btnModify.Visibility = RuntimeHelper.QualityIsGood(DataQuality) ? Visibility.Visible : Visibility.Collapsed;
            }

            (m_window as IDialogBase).SetToModifyMode(state);
        }

        /// <summary>
        /// Modify goes through the icon's authorization check, which calls CompleteModify with the
        /// login result; Confirm hands control to the window's BeginWrite, which ends in
        /// ContinueWrite.
        /// </summary>
        private void btnCommand_Click(object sender, RoutedEventArgs e)
        {
            if (sender == btnExit)
                BeginExit();
            else if (sender == btnCancel)
            {
                // Leaving edit mode first matters: DigitalDialog's OnDataChanged returns early
                // while Modifymode is true, so the refreshed values can replace the edited ones
                // only once it is false.
                this.SetToModifyMode(false);
                this.CurrentOPCGroup.Refresh("", true);
            }
            else if (sender == btnModify)
                m_icon.UserIsAuthorized(m_icon.SecurityWriteLevel, m_icon.Relogin, new IconBase.LoginDelegate(CompleteModify));
            else if (sender == btnConfirm)
                (m_window as IDialogBase).BeginWrite();
        }

        /// <summary>
        /// Callback of the authorization check; edit mode is entered only when the login succeeded,
        /// otherwise nothing changes.
        /// </summary>
        internal void CompleteModify(bool userlogged)
        {
            if (!userlogged) return;
            this.SetToModifyMode(true);
        }

        /// <summary>
        /// If a created group exists, it is removed first and the window closes from
        /// RemoveGroupCompleted; with no created group, the window closes at once through
        /// DialogResult.
        /// </summary>
        private void BeginExit()
        {
            if (this.CurrentOPCGroup != null && CurrentOPCGroup.GroupCreated)
            {
                // Unsubscribing with a new delegate works because delegate equality compares
                // target and method; it stops data updates from reaching the window while the
                // group is removed.
                this.CurrentOPCGroup.DataChanged -= new OPCGroup.DataChangedDelegate((m_window as IDialogBase).OnDataChanged);
                this.CurrentOPCGroup.RemoveGroupCompleted += new OPCGroup.RemoveGroupCompletedDelegate(this.RemoveGroupCompleted);
                this.CurrentOPCGroup.Remove();
            }
            else
                m_window.DialogResult = true;
        }

        /// <summary>
        /// Unsubscribes itself so it runs once per exit; the window closes only if the group
        /// reports it is no longer created, otherwise the dialog stays open with the communication
        /// warning.
        /// </summary>
        private void RemoveGroupCompleted(object sender, OPCGroup.RemoveGroupCompletedEventArgs e)
        {
            this.CurrentOPCGroup.RemoveGroupCompleted -= this.RemoveGroupCompleted;
            if (!e.Group.GroupCreated)
                m_window.DialogResult = true;
            else
                ShowComError();
        }

        /// <summary>
        /// Reuses the progress panel as a warning banner, making it visible even if it had been
        /// collapsed.
        /// </summary>
        internal void ShowComError()
        {
            ProgressPanel.Visibility = Visibility.Visible;
            ProgressPanel.ProgressMessage = Strings.MESSAGE_COMERROR;
            ProgressPanel.ShowWarning();
        }

        /// <summary>
        /// Completion handler subscribed in ContinueWrite; it unsubscribes itself so each write
        /// triggers it once, not once per earlier write.
        /// </summary>
        internal void WriteCompleted(object sender, OPCGroup.WriteCompletedEventArgs e)
        {
            ProgressPanel.Stop();
            ProgressPanel.Visibility = Visibility.Collapsed;

            this.CurrentOPCGroup.WriteCompleted -= this.WriteCompleted;

            // Copies the results into a list for GetWriteErrorReport, which pairs them with
            // Writingitems.
            List<OPC.OPCNetWriteResult> results = new List<OPC.OPCNetWriteResult>();
            foreach (OPC.OPCNetWriteResult res in e.Results)
                results.Add(res);

            string errortext = IconBase.GetWriteErrorReport(this.Writingitems, results);
            // Success is decided by MasterResult alone; the per-item error report is shown only
            // when it is false.
            bool allok = e.MasterResult;

            if (allok)
            {
                MessageBox.Show(Strings.MESSAGE_WRITESUCCESS, Strings.CAPTION_WRITING, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Information);
            }
            else
            {
                MessageBox.Show(Strings.MESSAGE_WRITEFAILED + Environment.NewLine + Environment.NewLine + errortext, Strings.CAPTION_WRITING, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);

                // After a failure, the group is refreshed so the dialog shows the values the items
                // actually hold.
                this.CurrentOPCGroup.Refresh("", false);
            }

            // Re-enables the buttons ContinueWrite disabled, then returns to view mode whether the
            // write succeeded or not.
            this.btnConfirm.IsEnabled = true;
            this.btnCancel.IsEnabled = true;
            this.SetToModifyMode(false);
        }

        /// <summary>
        /// True as soon as one created item is still waiting for its initial data; null or
        /// uncreated items are skipped, so an empty array gives false.
        /// </summary>
        public static bool QualityIsUncertain(OPCItem[] items)
        {
            foreach (OPCItem item in items)
            {
                if (item != null && item.ItemCreated && RuntimeHelper.QualityIsWaitingForInitialData(item.Quality))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Same scan as QualityIsUncertain but for bad quality; one bad created item is enough.
        /// </summary>
        public static bool QualityIsBad(OPCItem[] items)
        {
            foreach (OPCItem item in items)
            {
                if (item != null && item.ItemCreated && RuntimeHelper.QualityIsBad(item.Quality))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Requires every item to be created and good: a single uncreated item gives false, and an
        /// empty argument list gives true.
        /// </summary>
        public static bool QualityIsGood(params OPCItem[] items)
        {
            foreach (OPCItem item in items)
            {
                if (!item.ItemCreated || !RuntimeHelper.QualityIsGood(item.Quality))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Single-item form of QualityIsGood; a null item gives false.
        /// </summary>
        internal static bool ItemCreatedAndQualityIsGood(OPCItem item)
        {
            return item != null && item.ItemCreated && RuntimeHelper.QualityIsGood(item.Quality);
        }
        /// <summary>
        /// True for a created item whose quality is good or uncertain; a null item gives false.
        /// </summary>
        internal static bool ItemCreatedAndQualityIsUncertain(OPCItem item)
        {
            return item != null && item.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain(item.Quality);
        }

        /// <summary>
        /// Second half of a write started by the window's BeginWrite: errors in Errors are shown
        /// and stop the write; otherwise the items are written asynchronously and the result
        /// arrives in WriteCompleted.
        /// </summary>
        internal void ContinueWrite(List<OPCItem> itemstowrite, List<object> values)
        {
            if (this.Errors.Count > 0)
            {
                this.ErrorsWindow.Errors = this.Errors;
                this.ErrorsWindow.Show();
            }
            else
            {
                this.ErrorsWindow.Hide();

                // An empty list means nothing is to be written, so the user is warned and returned
                // to view mode.
                if (itemstowrite.Count > 0)
                {
                    ProgressPanel.ProgressMessage = Strings.MESSAGE_WRITINGDATA;
                    ProgressPanel.Visibility = Visibility.Visible;
                    ProgressPanel.Start();
                    // Confirm and Cancel stay disabled until WriteCompleted, so no second write or
                    // cancel can start while this one is pending.
                    btnConfirm.IsEnabled = false;
                    btnCancel.IsEnabled = false;

                    // Subscribed before Write so the completion cannot be missed.
                    this.CurrentOPCGroup.WriteCompleted += new OPCGroup.WriteCompletedDelegate(this.WriteCompleted);
                    this.CurrentOPCGroup.Write(itemstowrite, values);

                    this.Writingitems = itemstowrite;
                }
                else
                {
                    MessageBox.Show(Strings.MESSAGE_NOMODIFYDATA, Strings.CAPTION_WRITING, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Warning);
                    this.SetToModifyMode(false);
                }
            }
        }

        /// <summary>
        /// Called by the window after a data change outside edit mode. Any bad created item turns
        /// the progress panel into the communication warning and hides Modify; otherwise the panel
        /// is hidden and Modify shown. DataQuality records the outcome for SetToModifyMode.
        /// </summary>
        internal void ContinueDataChanged()
        {
            if (QualityIsBad(this.CurrentOPCGroup.Items.ToArray()))
            {
                this.ProgressPanel.Visibility = Visibility.Visible;

                if (this.btnModify != null)
                    this.btnModify.Visibility = Visibility.Collapsed;
                this.DataQuality = OPC.Quality.BAD;

                this.ShowComError();
            }
            else
            {
                if (this.btnModify != null)
                    this.btnModify.Visibility = Visibility.Visible;

                this.ProgressPanel.Stop();
                this.ProgressPanel.Visibility = Visibility.Collapsed;
                this.DataQuality = OPC.Quality.GOOD;
            }
        }

        /// <summary>
        /// Replaces the canvas content with a centered bold message; the text spans the canvas
        /// Width and the grid takes its ActualHeight, which is zero before the canvas has been laid
        /// out.
        /// </summary>
        internal static void DrawBadDiagram(System.Windows.Controls.Canvas functionDiagram)
        {
            functionDiagram.Children.Clear();

            System.Windows.Controls.Grid grid = new System.Windows.Controls.Grid();
            functionDiagram.Children.Add(grid);

            System.Windows.Controls.TextBlock txtbad = new System.Windows.Controls.TextBlock();
            txtbad.Text = Strings.STRING_BADCURVE;
            grid.Margin = new Thickness(0.0);
            txtbad.Margin = new Thickness(0.0);
            txtbad.FontSize = 14;
            txtbad.FontWeight = FontWeights.Bold;
            txtbad.Width = functionDiagram.Width;
            txtbad.HorizontalAlignment = System.Windows.HorizontalAlignment.Center;
            txtbad.VerticalAlignment = System.Windows.VerticalAlignment.Center;
            txtbad.TextAlignment = TextAlignment.Center;

            grid.HorizontalAlignment = System.Windows.HorizontalAlignment.Center;
            grid.VerticalAlignment = System.Windows.VerticalAlignment.Center;
            grid.Height = functionDiagram.ActualHeight;
            grid.Children.Add(txtbad);
        }
    }
}
