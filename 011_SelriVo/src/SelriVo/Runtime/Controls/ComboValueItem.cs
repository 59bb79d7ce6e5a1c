using System.IO.Ports;

namespace SelriVo.Runtime.Controls
{
    /// <summary>
    /// ComboValueItem
    /// </summary>
    public class ComboValueItem
    {
        #region Public properies
        /// <summary>
        /// Gets or sets Value
        /// </summary>
        public int Value
        {
            // Integer value the item stands for, kept apart from the text the list shows.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets Description
        /// </summary>
        public string Description
        {
            // Text shown for the item in the drop-down list.
            get;
            set;
        }
        #endregion
    }

    /// <summary>
    /// ComboStopBitsItem
    /// </summary>
    public class ComboStopBitsItem
    {
        #region Public properies
        /// <summary>
        /// Gets or sets Value
        /// </summary>
        public StopBits Value
        {
            // Holds the StopBits member itself, so the selected item needs no mapping from an
            // integer.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets Description
        /// </summary>
        public string Description
        {
            // Display text for this stop-bit choice.
            get;
            set;
        }
        #endregion
    }

    /// <summary>
    /// ComboParityBitsItem
    /// </summary>
    public class ComboParityBitsItem
    {
        #region Public properies
        /// <summary>
        /// Gets or sets Value
        /// </summary>
        public Parity Value
        {
            // Holds the Parity member itself, like the stop-bit item.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets Description
        /// </summary>
        public string Description
        {
            get;
            set;
        }
        #endregion
    }
}
