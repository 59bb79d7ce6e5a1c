namespace SelriVo.IO.Drivers
{
    /// <summary>
    /// A very simple class for storing the previous sent and received bytes from the protocol
    /// </summary>
    public class ActionBuffer
    {
        /// <summary>
        /// Holds the most recent bytes sent; each new exchange replaces the previous value.
        /// </summary>
        public byte[] SendBuffer { get; set; }

        public byte[] ReceivedBuffer { get; set; }
    }
}
