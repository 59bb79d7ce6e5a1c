using System;

namespace PLCSketch
{
    /// <summary>
    /// Summary description for Parameters.
    /// </summary>
    public class Parameters
    {
        public Parameters()
        {
            // The default clock is 20000000, that is 20 MHz.
            this.CPU_CLOCK_FREQUENCY = 20000000;		// Resetta le proprietà
        }

        /// <summary>
        /// Frequenza di clock di default (non utilizzata ma dovrebbe servire)
        /// </summary>
        public Single CPU_CLOCK_FREQUENCY;
    }
}
