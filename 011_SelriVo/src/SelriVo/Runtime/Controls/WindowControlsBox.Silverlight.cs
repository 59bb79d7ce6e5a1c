/*
 * Provides close, minimize and maximize buttons that raise the public CloseClick, MinimizeClick
 * and MaximizeClick events, with this control as sender. Each button's matching overlay becomes
 * visible on hover. The constructor calls Init after InitializeComponent so the three named
 * buttons exist when their mouse handlers are attached. The boolean properties map to Visible or
 * Collapsed, so a hidden button takes up no space.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
namespace SelriVo.Runtime.Controls
{
  public partial class WindowControlsBox : UserControl
  {
    public event RoutedEventHandler CloseClick;
    public event RoutedEventHandler MinimizeClick;
    public event RoutedEventHandler MaximizeClick;
    public void Init()
    {
      btnClose.MouseEnter += new MouseEventHandler(btn_MouseEnter);
      btnClose.MouseLeave += new MouseEventHandler(btn_MouseLeave);
      btnMinimize.MouseEnter += new MouseEventHandler(btn_MouseEnter);
      btnMinimize.MouseLeave += new MouseEventHandler(btn_MouseLeave);
      btnMaximize.MouseEnter += new MouseEventHandler(btn_MouseEnter);
      btnMaximize.MouseLeave += new MouseEventHandler(btn_MouseLeave);
      btnClose.MouseLeftButtonDown += new MouseButtonEventHandler(btn_MouseDown);
      btnMinimize.MouseLeftButtonDown += new MouseButtonEventHandler(btn_MouseDown);
      btnMaximize.MouseLeftButtonDown += new MouseButtonEventHandler(btn_MouseDown);
    }

    #region Properties
    public bool CloseButtonVisible
    {
      get
      {
        return btnClose.Visibility == Visibility.Visible;
      }
      set
      {
        btnClose.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
      }
    }
    public bool MinimizeButtonVisible
    {
      get
      {
        return btnMinimize.Visibility == Visibility.Visible;
      }
      set
      {
        btnMinimize.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
      }
    }
    public bool MaximizeButtonVisible
    {
      get
      {
        return btnMaximize.Visibility == Visibility.Visible;
      }
      set
      {
        btnMaximize.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
      }
    }
    #endregion Properties
    #region Event Handlers
    /// <summary>
    /// The event fires on left-button press, not on release. Which event fires is chosen by
    /// comparing the sender with each button reference, and nothing happens if no one is
    /// subscribed.
    /// </summary>
    private void btn_MouseDown(object sender, MouseButtonEventArgs e)
    {
      if (sender == btnClose)
      {
        if(CloseClick != null)
          CloseClick(this, new RoutedEventArgs());
      }
      else if (sender == btnMinimize)
      {
        if(MinimizeClick != null)
          MinimizeClick(this, new RoutedEventArgs());
      }
      else if (sender == btnMaximize)
      {
        if(MaximizeClick != null)
          MaximizeClick(this, new RoutedEventArgs());
      }
    }
    /// <summary>
    /// Setting opacity to 0 hides the overlay without changing layout; entering the button sets it
    /// back to 1.
    /// </summary>
    private void btn_MouseLeave(object sender, MouseEventArgs e)
    {
      if (sender == btnClose)
        btnCloseShadowOver.Opacity = 0;
      else if (sender == btnMinimize)
        btnMinimizeShadowOver.Opacity = 0;
      else if (sender == btnMaximize)
        btnMaximizeShadowOver.Opacity = 0;
    }
    private void btn_MouseEnter(object sender, MouseEventArgs e)
    {
      if (sender == btnClose)
        btnCloseShadowOver.Opacity = 1;
      else if (sender == btnMinimize)
        btnMinimizeShadowOver.Opacity = 1;
      else if (sender == btnMaximize)
        btnMaximizeShadowOver.Opacity = 1;
    }
    #endregion Event Handlers
    public WindowControlsBox()
    {
      InitializeComponent();
      Init();
    }
  }
}
