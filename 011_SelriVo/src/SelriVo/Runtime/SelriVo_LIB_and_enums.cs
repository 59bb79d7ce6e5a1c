// -------------------------------------------------------------------------
// SelriVo DataStructures - enumerations and small auxiliary classes
// -------------------------------------------------------------------------

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;

// =============================================================================
// 1. SelriVo.Runtime . UserSecurityCategories (global enum)
// =============================================================================

namespace SelriVo.Runtime
{
    /// <summary>Security category of a runtime user (0..255).</summary>
    public enum UserSecurityCategories : byte
    {
        Admin      = 255,
        Manager    = 200,
        Supervisor = 100,
        Maintainer = 50,
        Guest      = 0
    }
}


// =============================================================================
// 2. SelriVo.Runtime.ScadaServices . CommunicationState
// =============================================================================

namespace SelriVo.Runtime.ScadaServices
{
    /// <summary>Communication state of the services client.</summary>
    public enum CommunicationState
    {
        Created    = 0,
        Opening    = 1,
        Opened     = 2,
        Closing    = 3,
        Closed     = 4,
        Faulted    = 5
    }
}


// =============================================================================
// 3. SelriVo.Runtime.Controls . UIWindow
// =============================================================================

namespace SelriVo.Runtime.Controls
{

    /// <summary>
    /// Base window.  Sets the <c>BitmapScalingMode</c> to low quality when the
    /// host OS reports version 6.2 or later.
    /// </summary>
    public class UIWindow : Window, IComponentConnector
    {

        private bool _contentLoaded;

        public UIWindow()
        {
            this.InitializeComponent();

            if (Environment.OSVersion.Version.Major == 6
                && Environment.OSVersion.Version.Minor >= 2)
            {
                this.SetValue(
                    RenderOptions.BitmapScalingModeProperty,
                    BitmapScalingMode.LowQuality);
            }
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        [System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            System.Uri resourceLocater = new System.Uri(
                "/SelriVo.Runtime;component/controls/uiwindow.xaml",
                System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        [System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        [System.ComponentModel.EditorBrowsableAttribute(
             System.ComponentModel.EditorBrowsableState.Never)]
        void IComponentConnector.Connect(int connectionId, object target)
        {
            this._contentLoaded = true;
        }
    }
}
