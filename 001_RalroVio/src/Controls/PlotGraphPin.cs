namespace RalroVio.Controls
{
    /// <summary>
    /// EU codes of the plot pins that are not sensor EUs (used by PLC.DiagnosticDisplay: a panel
    /// variable shown as a bit mask). The code lies above the panel's standard (0..7) and generated EUs.
    /// </summary>
    public class PlotGraphPinCollection
    {
        public enum CustomEUCode : byte { BITMASK = 254 }
    }
}
