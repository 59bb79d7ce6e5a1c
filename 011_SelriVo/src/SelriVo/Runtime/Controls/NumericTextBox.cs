using System.Windows.Controls;
using System.Windows.Input;


namespace SelriVo.Runtime.Controls
{
    public class NumericTextBox : TextBox
    {

        /// <summary>
        /// Specifies the filter.
        /// </summary>
        public enum Filters : int
        {
            /// <summary>
            /// unsigned integer
            /// </summary>
            UnsignedInteger = 0,
            /// <summary>
            /// signed integer
            /// </summary>
            SignedInteger,
            /// <summary>
            /// unsigned decimal
            /// </summary>
            UnsignedDecimal,
            /// <summary>
            /// signed decimal
            /// </summary>
            SignedDecimal,
        }

        private Filters fd;

        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>The filter.</value>
        public Filters Filter
        {
            get { return this.fd; }
            set { this.fd = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NumericTextBox"/> class.
        /// </summary>
        public NumericTextBox()
            : base()
        {
            // Every key is blocked by default except the ones allowed below.
            this.Filter = Filters.SignedDecimal;
        }

        /// <summary>
        /// Gestisce l'evento KeyDown
        /// </summary>
        protected override void OnKeyDown(System.Windows.Input.KeyEventArgs e)
        {

            // This IsReadOnly is the base TextBox property; a derived class hiding it with new
            // does not change what this check reads.
            if (IsReadOnly)
                return;

            base.OnKeyDown(e);
            //Controllo tasto shift
            bool shift = (Keyboard.Modifiers & ModifierKeys.Shift) != 0;
            // Enter, Tab and Escape are left unhandled so that navigation and dialog keys still
            // reach the parent.
            e.Handled = true;

            if (e.Key == Key.Enter)
            {
                e.Handled = false;
                return;
            }

            if (e.Key == Key.Tab)
            {
                e.Handled = false;
                return;
            }
            else
                if (e.Key == Key.Escape)
                {
                    e.Handled = false;
                    return;
                }

            ////Controllando punto
            if (KeyInterop.VirtualKeyFromKey(e.Key) == 190 && (this.Filter == Filters.SignedDecimal || this.Filter == Filters.UnsignedDecimal))
            {
                e.Handled = false;
                return;
            }
            if (KeyInterop.VirtualKeyFromKey(e.Key) == 47 && (this.Filter == Filters.SignedDecimal || this.Filter == Filters.UnsignedDecimal))
            {
                e.Handled = false;
                return;
            }



            //Controllando segno meno
            if (KeyInterop.VirtualKeyFromKey(e.Key) == 189 && (this.Filter == Filters.SignedDecimal || this.Filter == Filters.SignedInteger))
            {
                e.Handled = false;
                return;
            }

            ////Controllando i tasti per inserire il numero
            if (e.Key >= Key.D0 && e.Key <= Key.D9 && !shift)
            {
                e.Handled = false;
                return;
            }

            if (e.Key >= Key.NumPad0 && e.Key <= Key.NumPad9)
            {
                e.Handled = false;
                return;
            }
        }
    }
}
