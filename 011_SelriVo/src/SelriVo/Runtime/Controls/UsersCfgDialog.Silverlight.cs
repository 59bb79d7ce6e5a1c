/*
 * Shows the plant's users in an editable grid, lets the operator add and delete rows, checks the
 * list on OK and sends it back for saving. Loading and saving are both asynchronous: Init
 * subscribes to the load-completed event and starts the load, and OK subscribes to the
 * save-completed event before it starts the save. Each completion handler unsubscribes itself.
 * Three lists hold the same descriptor objects: the grid's list, the list that is sent, and a
 * load-time snapshot used to name rows in save errors. m_confirming stops OK and Cancel from
 * acting while a save is pending.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Linq;
using SelriVo.Runtime.Converters;
using SelriVo.Runtime.ScadaServices;

namespace SelriVo.Runtime.Controls
{
  public partial class UsersCfgDialog : ChildWindow
  {
    /// <summary>
    /// Shared message box for every prompt; the delete confirmation reads its DialogResult after it
    /// closes.
    /// </summary>
    MessageBox m_MessageBox;
    /// <summary>
    /// True from the moment OK passes its re-entry check until validation fails or the save
    /// completes; while it is set, both OK and Cancel return at once.
    /// </summary>
    private bool m_confirming = false;
    private List<UserDescriptor> m_users;
    /// <summary>
    /// Starts as a copy of the loaded list. New rows are added to it, and a deleted row is removed
    /// from it only if it was never stored (ID 0). A deleted stored row stays in this list with
    /// CancelRequest set.
    /// </summary>
    private List<UserDescriptor> m_userstosend;
    /// <summary>
    /// Load-time snapshot; the save handler looks up the row that matches a result index here.
    /// </summary>
    private List<UserDescriptor> m_originalusers;

    public void Init()
    {
      ResourceDictionary theme = new ResourceDictionary();

      theme.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);

      Resources.MergedDictionaries.Add(theme);
      Style = (Style)Resources["DialogWindowStyle"];

      //Level Converter + Provider
      UserLevelConverter userLevel = new UserLevelConverter();
      // Categories is static and shared, so it is cleared first to avoid keeping entries from an
      // earlier dialog. It is then filled with the levels the current user may assign. For
      // example, level 150 gives Supervisor, Maintainer and Guest, and level 0 gives an empty
      // list.
      LevelsProvider.Categories.Clear();
      if ((byte)RuntimeHelper.UIEngine.CurrentUser.Level > 255)
        LevelsProvider.Categories.Add((string)userLevel.Convert(UserSecurityCategories.Admin, null, null, null));
      if ((byte)RuntimeHelper.UIEngine.CurrentUser.Level > 200)
        LevelsProvider.Categories.Add((string)userLevel.Convert(UserSecurityCategories.Manager, null, null, null));
      if ((byte)RuntimeHelper.UIEngine.CurrentUser.Level > 100)
        LevelsProvider.Categories.Add((string)userLevel.Convert(UserSecurityCategories.Supervisor, null, null, null));
      if ((byte)RuntimeHelper.UIEngine.CurrentUser.Level > 50)
        LevelsProvider.Categories.Add((string)userLevel.Convert(UserSecurityCategories.Maintainer, null, null, null));
      if ((byte)RuntimeHelper.UIEngine.CurrentUser.Level > 0)
        LevelsProvider.Categories.Add((string)userLevel.Convert(UserSecurityCategories.Guest, null, null, null));

      // Subscribe before starting the load so the completion is not missed; the handler removes
      // this subscription.
      RuntimeHelper.UIEngine.LoadUsersCompleted += new UIEngine.LoadUsersCompletedDelegate(HMIEngine_LoadUsersCompleted);
      grdUsers.ItemsSource = null;
      grdUsers.BeginningEdit += new EventHandler<DataGridBeginningEditEventArgs>(grdUsers_BeginningEdit);
      grdUsers.CellEditEnded += new EventHandler<DataGridCellEditEndedEventArgs>(grdUsers_CellEditEnded);
      m_MessageBox = new MessageBox();
      progresspanel.Visibility = Visibility.Visible;
      progresspanel.ProgressMessage = Strings.MESSAGE_LOADINGUSERSCONFIGURATION;
      progresspanel.Start();
      // InitializeComponent must already have run, because this method uses grdUsers and
      // progresspanel.
      RuntimeHelper.UIEngine.LoadUsersConfiguration(RuntimeHelper.UIEngine.CurrentPlant.ApplicationName);
    }
    #region grdUsers Event Handlers
    void grdUsers_BeginningEdit(object sender, DataGridBeginningEditEventArgs e)
    {
      UserDescriptor user = (UserDescriptor)((DataGridRow)e.Row).DataContext;
      if (user == null)
        return;
      // Columns are identified by their header text, so renaming a header in markup disables this
      // check. The new password can only be edited on rows marked for reset.
      if(e.Column.Header.ToString()=="Nuova Password")
      {
        if(!user.ResetPassword)
        {
          e.Cancel = true;
          m_MessageBox.ShowDialog(Strings.MESSAGE_USERSCONFIGURATION_SETRESET, Strings.CAPTION_USERSCONFIGURATION,
            MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
        }
      }
      if (e.Column.Header.ToString() == "Reset")
      {
        // ID 0 marks a row not yet stored. Such rows are created with ResetPassword already set,
        // so the Reset box cannot be changed on them.
        if (user.ID==0)
        {
          e.Cancel = true;
          m_MessageBox.ShowDialog(Strings.MESSAGE_USERSCONFIGURATION_NEWUSERPASSWORD, Strings.CAPTION_USERSCONFIGURATION,
            MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
        }
      }
    }
    void grdUsers_CellEditEnded(object sender, DataGridCellEditEndedEventArgs e)
    {
      // Runs only after a committed edit of the Reset column, and shows the notice only when the
      // box was checked.
      if (e.EditAction ==  DataGridEditAction.Commit && e.Column.Header.ToString() == "Reset")
      {
        UserDescriptor user = (UserDescriptor)((DataGridRow)e.Row).DataContext;
        if (user.ResetPassword)
          m_MessageBox.ShowDialog(Strings.MESSAGE_USERSCONFIGURATION_RESETPASSWORD,
            Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
      }
    }
    #endregion grdUsers Event Handlers

    #region HMIEngine Event Handlers
    void HMIEngine_LoadUsersCompleted(object sender, UIEngine.LoadUsersCompletedEventArgs e)
    {
      RuntimeHelper.UIEngine.LoadUsersCompleted -= new UIEngine.LoadUsersCompletedDelegate(HMIEngine_LoadUsersCompleted);
      if (e.Result == true)
      {
        // new List<T>(source) copies references, so edits made in the grid are also seen through
        // the other two lists, but adding or removing grid rows does not change them.
        this.m_users = e.Users;
        m_originalusers = new List<UserDescriptor>(m_users); //This list will be used for error diplaying
        m_userstosend = new List<UserDescriptor>(m_users);
        if(m_users.Count==0)
          grdUsers.ItemsSource = null;
        else
          grdUsers.ItemsSource = this.m_users;
      }
      else
      {
        // On failure the dialog closes through Cancel; m_confirming is false here, so Cancel sets
        // DialogResult to false.
        m_MessageBox.ShowDialog(Strings.MESSAGE_UNHAUTORIZEDUSER, Strings.CAPTION_USERSCONFIGURATION,
          MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
        CancelButton_Click(null, null);
      }
      progresspanel.Stop();
      progresspanel.Visibility = Visibility.Collapsed;
      this.UpdateLayout();
    }
    void HMIEngine_SaveUsersCompleted(object sender, UIEngine.SaveUsersCompletedEventArgs e)
    {
      RuntimeHelper.UIEngine.SaveUsersCompleted -= new UIEngine.SaveUsersCompletedCompletedDelegate(HMIEngine_SaveUsersCompleted);
      // Clearing the flag lets OK and Cancel work again whatever the outcome.
      m_confirming = false;
      this.Cursor = Cursors.Arrow;
      progresspanel.Stop();
      progresspanel.Visibility = Visibility.Collapsed;

      if (e.Result == true)
      {
        // Setting DialogResult closes the ChildWindow; the confirmation message is then shown on
        // its own.
        this.DialogResult = true;
        m_MessageBox.ShowDialog(Strings.MESSAGE_USERSCONFIGURATIONMODIFIED, Strings.CAPTION_USERSCONFIGURATION,
          MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
      }
      else if (e.Results == null)
        m_MessageBox.ShowDialog(Strings.ERROR_USERSCONFIGURATION_FAILED, Strings.CAPTION_USERSCONFIGURATION,
          MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
      else
      {
        bool failedRequest = false;
        for (int i = 0; i < e.Results.Count; i++)
        {
          // failedRequest becomes true if at least one result is something other than Failed. For
          // example, results {Failed, Failed} leave it false and show the generic message, while
          // {Success, Duplicated} set it and lead to the per-row report.
          if(e.Results[i] != AddUserResult.Failed)
          {
            failedRequest = true;
          }
        }

        if (failedRequest)
        {
          // Only the first row whose result is not Success produces a message; each branch ends
          // with break.
          for (int i = 0; i < e.Results.Count; i++)
          {
            if (e.Results[i] == AddUserResult.Success)
              continue;
            // The index of the result is used as the index into the load-time snapshot, so the
            // name shown is taken from the row at that position.
            UserDescriptor descr = m_originalusers[i];
            if (e.Results[i] == AddUserResult.BadUserName)
            {
              m_MessageBox.ShowDialog(string.Format(Strings.ERROR_USERSCONFIGURATION_BADUSRNAME, descr.Name),
                Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
              break;
            }
            if (e.Results[i] == AddUserResult.Duplicated)
            {
              m_MessageBox.ShowDialog(string.Format(Strings.ERROR_USERSCONFIGURATION_DUPLICATEDUSRNAME, descr.Name, descr.UserName),
                Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
              break;
            }
            if (e.Results[i] == AddUserResult.Failed)
            {
              m_MessageBox.ShowDialog(string.Format(Strings.ERROR_USERSCONFIGURATION_BADUSRNAME, descr.Name, descr.UserName),
                Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
              break;
            }
            m_MessageBox.ShowDialog(string.Format(Strings.ERROR_USERSCONFIGURATION_USERFAILED, descr.Name),
              Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            break;
          }
        }
        else
          m_MessageBox.ShowDialog(Strings.ERROR_USERSCONFIGURATION_FAILED, Strings.CAPTION_USERSCONFIGURATION,
            MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
      }
    }
    #endregion HMIEngine Event Handlers

    #region OK/Cancel
    private void OKButton_Click(object sender, RoutedEventArgs e)
    {
      if (m_confirming == true)
        return;
      m_confirming = true;
      this.Cursor = Cursors.Wait;
      bool error = false;
      UserDescriptor dup = null;
      // IsMatch is not anchored, so it succeeds if any run of letters, digits or ._%+- appears in
      // the uppercased text. For example, "jo!" becomes "JO!", which matches "JO" but still fails
      // the length check (3 < 4).
      System.Text.RegularExpressions.Regex rgx = new System.Text.RegularExpressions.Regex(@"\b[A-Z0-9._%+-]+\b");
      foreach (UserDescriptor descr in m_users)
      {
        foreach (UserDescriptor descr2 in m_users)
        {
          // The cast to object makes this a reference comparison, so a row is never flagged
          // against itself; only a second row with the same UserName counts. The search is
          // quadratic and stops at the first duplicate found.
          if( (object)descr != descr2
            && descr.UserName == descr2.UserName)
          {
            dup = descr;
            break;
          }
        }
        if(dup!=null)
        {
          break;
        }
      }
      if (dup != null)
      {
        m_MessageBox.ShowDialog(Strings.ERROR_USERSCONFIGURATION_DUPLICATEDNAMES,
              Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
        error = true;
      }

      if (error == false )
      { 
        // Checks run row by row and stop at the first failing row, so only one error message
        // appears. A row is checked for empty names, then for its user name (at least 4
        // characters), then for its password (at least 6 characters, checked only when reset is
        // requested).
        foreach (UserDescriptor descr in m_users)
        { 
          if(descr.Name=="" || descr.UserName == "")
          {
            m_MessageBox.ShowDialog(Strings.ERROR_USERSCONFIGURATION_EMPTYNAMES,
              Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            error = true;
            break;
          }
          if (!rgx.IsMatch(descr.UserName.ToUpper()) || descr.UserName.Length<4)
          {
            m_MessageBox.ShowDialog(string.Format(Strings.ERROR_USERSCONFIGURATION_BADUSRNAME, descr.Name),
              Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            error = true;
            break;
          }
          if (descr.ResetPassword && (descr.Password.Length < 6 || !rgx.IsMatch(descr.Password.ToUpper())))
          {
            m_MessageBox.ShowDialog(Strings.ERROR_USERSCONFIGURATION_RESETPASSWORDEMPTY,
              Strings.CAPTION_USERSCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            error = true;
            break;
          }
        }
      }
      
      if (error == false)
      {
        // Subscribed just before the save starts; the handler unsubscribes. What is sent is
        // m_userstosend, which includes deleted stored rows flagged with CancelRequest.
        RuntimeHelper.UIEngine.SaveUsersCompleted += new UIEngine.SaveUsersCompletedCompletedDelegate(HMIEngine_SaveUsersCompleted);
        RuntimeHelper.UIEngine.SaveUsersConfiguration(m_userstosend);
      }
      else
      {
        // Restore the flag and cursor so the user can correct the rows and press OK again.
        m_confirming = false;
        this.Cursor = Cursors.Arrow;
      }
    }
    private void CancelButton_Click(object sender, RoutedEventArgs e)
    {
      if (m_confirming == true)
        return;
      this.DialogResult = false;
    }
    #endregion OK/Cancel

    #region Users Buttons
    private void btnAdd_Click(object sender, RoutedEventArgs e)
    {
      // The check runs before adding, so with MaxUsers 10 a row can be added while there are fewer
      // than 8, which gives at most 8 rows.
      if (m_users.Count < RuntimeHelper.UIEngine.CurrentLicense.MaxUsers-2)
      {
        UserDescriptor descr = new UserDescriptor();
        descr.Name = "";
        descr.UserName = "";
        descr.ID = 0;
        descr.Password = "";
        // A new row starts with reset on, which unlocks its password column and makes OK require a
        // valid password for it.
        descr.ResetPassword = true;
        descr.Level = UserSecurityCategories.Guest;
        m_users.Add(descr);
        m_userstosend.Add(descr);
        // The grid is bound to a plain List, which raises no change events, so clearing and
        // setting ItemsSource again forces the grid to redraw.
        grdUsers.ItemsSource = null;
        grdUsers.ItemsSource = this.m_users;
      }
      else
      {
        m_MessageBox.ShowDialog(Strings.ERROR_USERSCONFIGURATION_MAXUSERS, Strings.CAPTION_USERSCONFIGURATION,
          MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
      }
    }
    private void btnDelete_Click(object sender, RoutedEventArgs e)
    {
      if (grdUsers.SelectedItem != null)
      {
        // The handler removes itself when the box closes, so each delete prompt is handled once.
        m_MessageBox.Closed += DeleteUser_Closed;
        m_MessageBox.ShowDialog(String.Format(Strings.QUESTION_DELETEUSER, 
          ((UserDescriptor)grdUsers.SelectedItem).Name), Strings.CAPTION_USERSCONFIGURATION,
          MessageBox.MessageBoxButtons.YesNo, MessageBox.MessageBoxIcons.Question);
      }
    }
    private void DeleteUser_Closed(object sender, EventArgs e)
    {
      m_MessageBox.Closed -= DeleteUser_Closed;
      if (m_MessageBox.DialogResult == true)
      {
        // The row is read from the grid's selection when the prompt closes, not when Delete was
        // pressed.
        UserDescriptor descr = (UserDescriptor)grdUsers.SelectedItem;
        m_users.Remove(descr);
        // A stored row is kept in the send list with CancelRequest set so the deletion reaches the
        // save call; a never-saved row is just dropped from both lists.
        if (descr.ID != 0)
          descr.CancelRequest = true;
        else
        { 
          m_userstosend.Remove(descr);
        }
        grdUsers.ItemsSource = null;
        grdUsers.ItemsSource = this.m_users;
      }
    }
    #endregion Users Buttons

    public UsersCfgDialog()
    {
      InitializeComponent();
      Init();
    }
  }
}
