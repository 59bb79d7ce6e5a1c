/*
 * A short numeric field that can be linked to neighbouring fields to its left, right, top and
 * bottom, so that the arrow keys and typing move focus across a grid of such boxes. Every key goes
 * through OnKeyDown. Arrow keys call LeaveControl, which hands focus to the neighbour only when
 * the current text parses to a value inside MinValue..MaxValue, and otherwise puts the cursor back
 * at the start. Digit keys first pass through NumericTextBox's filter. Once the field already
 * holds two characters, a digit overwrites the character under the cursor, and filling the last
 * position moves on to RightTextBox.
 */
using System.Windows.Controls;
using System.Windows;
using System.Text;
using System.Windows.Input;

namespace SelriVo.Runtime.Controls
{
    public class LinkedNumericTextBox : NumericTextBox
    {
        private int minvalue;
        private int maxvalue;
        private bool isreadonly;



        public int MinValue
        {
            get { return this.minvalue; }
            set { this.minvalue = value; }
        }

        public int MaxValue
        {
            get { return this.maxvalue; }
            set { this.maxvalue = value; }
        }

        /// <summary>
        /// Hides TextBox.IsReadOnly rather than overriding it: this class's OnKeyDown reads this
        /// flag, while NumericTextBox.OnKeyDown, called further down, still reads
        /// TextBox.IsReadOnly.
        /// </summary>
        public new bool IsReadOnly
        {
            get { return this.isreadonly; }
            set { this.isreadonly = value; }
        }

        /// <summary>
        /// Neighbour links are plain public fields set by whoever builds the grid; a null link
        /// means that direction does not move focus.
        /// </summary>
        public LinkedNumericTextBox LeftTextBox = null;
        public LinkedNumericTextBox RightTextBox = null;
        public LinkedNumericTextBox TopTextBox = null;
        public LinkedNumericTextBox BottomTextBox = null;

        public LinkedNumericTextBox()
            : base()
        {
            // The defaults accept up to two characters and a range of 0 to 23; LeaveControl and
            // the overwrite logic in OnKeyDown both depend on these limits.
            this.Filter = Filters.UnsignedDecimal;
            this.GotFocus += new RoutedEventHandler(LinkedNumericTextBox_GotFocus);
            this.MinValue = 0;
            this.MaxValue = 23;
            this.MaxLength = 2;
        }

        private void LinkedNumericTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            // Placing the cursor at position 0 on focus means the next digit overwrites the first
            // character.
            this.SelectionStart = 0;
        }

        /// <summary>
        /// Focus only leaves when the text is a number in range: with the defaults, "07" moves on
        /// and "24" stays. Empty or non-numeric text makes int.Parse throw, and the catch likewise
        /// keeps focus here with the cursor reset to the start.
        /// </summary>
        protected void LeaveControl(LinkedNumericTextBox nextcontrol)
        {
            int value = 0;
            try
            {
                value = int.Parse(this.Text);
                if ((value >= this.MinValue) && (value <= this.MaxValue))
                     nextcontrol.Focus();
                else
                    this.SelectionStart = 0;
            }
            catch
            {
                this.SelectionStart = 0;
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            bool shift = false;
            char c = '\0';
            StringBuilder sb = new StringBuilder();

            if (IsReadOnly)
                return;

            shift = (Keyboard.Modifiers & ModifierKeys.Shift) != 0;


            // Arrow-key navigation runs before any filtering; the arrow keys then reach
            // NumericTextBox.OnKeyDown, which marks them handled because they are not digits,
            // Enter, Tab or Escape.
            if ((e.Key == Key.Down) && (this.BottomTextBox != null))
            {
                LeaveControl(BottomTextBox);
            }

            //TopTextBox Freccia Su
            if ((e.Key == Key.Up) && (this.TopTextBox != null))
            {
                LeaveControl(TopTextBox);
            }
            //Key2 LeftTextBox Freccia Sinistra
            if (e.Key == Key.Left)
            {
                //Movimento del cursore indietro
                int cursorpos = this.SelectionStart;
                // Left leaves the field only when the cursor is already at position 0.
                if (cursorpos == 0)
                {
                    if (this.LeftTextBox != null)
                    {
                        LeaveControl(this.LeftTextBox);
                    }
                }
            }

            //Key3 RightTextBox Freccia Destra
            if (e.Key == Key.Right)
            {
                //Movimento del cursore avanti
                int cursorpos = this.SelectionStart;
                // With MaxLength 2, this fires when the cursor sits at index 1, just before the
                // last character.
                if (cursorpos == (this.MaxLength - 1))
                {
                    if (RightTextBox != null)
                    {
                        LeaveControl(RightTextBox);
                    }
                }
            }

            // Backspace and Delete are marked handled here and are never passed to
            // NumericTextBox.OnKeyDown.
            if (e.Key == Key.Back)
            {
                e.Handled = true;

            }
            else if (e.Key == Key.Delete)
            {
                e.Handled = true;
            }
            else
            {

                // The base filter runs first and sets e.Handled; the digit mapping below only adds
                // overwrite-and-advance on top of it.
                base.OnKeyDown(e);

                //Controllando i tasti per inserire i numeri
                if (e.Key >= Key.D0 && e.Key <= Key.D9 && !shift)
                {
                    // Top-row digits count only without Shift, matching the base filter; for every
                    // other key c stays '\0', so nothing below runs.
                    if (e.Key == Key.D0)
                        c = '0';
                    else
                        if (e.Key == Key.D1)
                            c = '1';
                        else
                            if (e.Key == Key.D2)
                                c = '2';
                            else
                                if (e.Key == Key.D3)
                                    c = '3';
                                else
                                    if (e.Key == Key.D4)
                                        c = '4';
                                    else
                                        if (e.Key == Key.D5)
                                            c = '5';
                                        else
                                            if (e.Key == Key.D6)
                                                c = '6';
                                            else
                                                if (e.Key == Key.D7)
                                                    c = '7';
                                                else
                                                    if (e.Key == Key.D8)
                                                        c = '8';
                                                    else
                                                        if (e.Key == Key.D9)
                                                            c = '9';
                    
                }
                else
                    if (e.Key >= Key.NumPad0 && e.Key <= Key.NumPad9)
                    {
                        if (e.Key == Key.NumPad0)
                            c = '0';
                        else
                            if (e.Key == Key.NumPad1)
                                c = '1';
                            else
                                if (e.Key == Key.NumPad2)
                                    c = '2';
                                else
                                    if (e.Key == Key.NumPad3)
                                        c = '3';
                                    else
                                        if (e.Key == Key.NumPad4)
                                            c = '4';
                                        else
                                            if (e.Key == Key.NumPad5)
                                                c = '5';
                                            else
                                                if (e.Key == Key.NumPad6)
                                                    c = '6';
                                                else
                                                    if (e.Key == Key.NumPad7)
                                                        c = '7';
                                                    else
                                                        if (e.Key == Key.NumPad8)
                                                            c = '8';
                                                        else
                                                            if (e.Key == Key.NumPad9)
                                                                c = '9';
                        
                    }

                int cursorpos;
                if (c != '\0')
                {
                    cursorpos = this.SelectionStart;

                    // A cursor already past the last allowed character means the field is full, so
                    // the key is swallowed.
                    if (cursorpos == this.MaxLength)
                    {
                        e.Handled = true;
                        return;
                    }


                    sb.Append(this.Text);
                    

                    // Overwriting happens only when the text already holds two characters; with
                    // fewer characters, this method changes nothing further.
                    if (sb.Length == 2)
                    {
                        //Inseriamo il nuovo carattere al posto del cursore
                        sb[cursorpos] = c;
                        // Example: text "15" with the cursor at 0 and key 2 gives "25". With the
                        // cursor at 1, key 2 gives "12", and since 1 reaches MaxLength - 1, focus
                        // is offered to RightTextBox.
                        this.Text = sb.ToString();
                        //Spostiamo il cursore avanti alla posizione precedente.
                        this.SelectionStart = this.SelectionStart + 1;

                        //Se siamo arrivati all'ultima posizione, passiamo al campo successivo
                        if (cursorpos >= (this.MaxLength - 1))
                        {
                            // Without a right neighbour, the cursor wraps to the start so the next
                            // digit overwrites the first character again.
                            if (RightTextBox != null)
                            {
                                LeaveControl(RightTextBox);
                            }
                            else
                            {
                                this.SelectionStart = 0;
                            }
                        }
                    }
                }
            }
        }

    }
}
