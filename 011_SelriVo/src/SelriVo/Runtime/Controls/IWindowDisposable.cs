namespace SelriVo.Runtime.Controls
{
    /// <summary>
    /// Controls must release their data here, because the window is about to close.
    /// </summary>
    public interface IWindowDisposable
    {
        /// <summary>
        /// Warns controls that window is going to be closed and that they can clear data if needed
        /// </summary>
        void WindowClosed();
    }
}
