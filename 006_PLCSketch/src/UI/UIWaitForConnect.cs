namespace PLCSketch.UI
{
    using System;
    using System.Windows.Forms;
    using SelriVo.IO.Drivers;

    /// <summary>
    /// Reverse TCP connection (used by Channel.Open): listens at
    /// App.TcpIpReverseChannelSettings and waits until the device connects (OK) or the user cancels.
    /// </summary>
    public class UIWaitForConnect : Form
    {
        private IOEngine m_engine;
        private IOChannel m_channel;
        private Timer m_timer;

        public UIWaitForConnect(IOEngine engine, out IOChannel channel)
        {
            TCPIPListenerConfiguration settings = App.TcpIpReverseChannelSettings;
            m_engine = engine;
            if (!engine.ListenerStarted)
                engine.StartListener(settings.Address, settings.ListenPort, settings.RecognizeAnyPlant, null);
            channel = m_channel = engine.CreateIOChannel(settings.Address, settings.ListenPort, (byte[])null);

            Label label = new Label();
            label.Text = string.Format("{0}:{1} ...", settings.Address, settings.ListenPort);
            label.SetBounds(12, 12, 300, 40);
            Button cancel = new Button();
            cancel.Text = "Cancel";
            cancel.DialogResult = DialogResult.Cancel;
            cancel.SetBounds(237, 60, 75, 25);
            Controls.Add(label);
            Controls.Add(cancel);
            CancelButton = cancel;
            ClientSize = new System.Drawing.Size(324, 97);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Text = Application.ProductName;

            m_timer = new Timer();
            m_timer.Interval = 250;
            m_timer.Tick += delegate { if (m_channel.Connected) DialogResult = DialogResult.OK; };
            m_timer.Start();
            FormClosed += delegate { m_timer.Stop(); };
        }
    }
}
