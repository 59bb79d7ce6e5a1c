/*
 * A TextBox subclass that edits a fixed-width value one character at a time in overwrite mode, and
 * hands focus on to neighbour boxes linked through LeftControl, RigthControl, UpControl and
 * DownControl. KeyDown accepts only the keys that fit the current Filter and writes the character
 * over the one under the caret. The edit is kept only when CheckValue, which parses the text
 * through GetValue, finds it between MinValue and MaxValue; KeyDown also handles the arrow keys.
 * KeyPress runs after KeyDown for the same keystroke and swallows the default typing. For
 * DisplayLetter it writes the real typed character at the position KeyDown saved in mKeyPos. The
 * Value property converts between a long and zero-padded text in the filter's base.
 */
using System;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace RalroVio.Controls
{
    public class NumericLinkText : TextBox
    {
        /// <summary>
        /// Interi has the same underlying value as Base10, so the two names compare equal and
        /// behave the same in every switch and test.
        /// </summary>
        public enum AcceptFilter { Base10,Hexadecimal,Binary,AllLetter,DisplayLetter, Interi = Base10 }

        private long mMinValue;
        private long mMaxValue;
        private AcceptFilter mFilter;
        private int mDigits;
        /// <summary>
        /// Caret position captured by KeyDown so that KeyPress, which follows it for the same
        /// keystroke, writes at the spot where the key was pressed even though KeyDown may already
        /// have moved the caret.
        /// </summary>
        private int mKeyPos;

        /// <summary>
        /// Links to the neighbouring boxes; a null link means there is no neighbour in that
        /// direction, and the matching GoTo method then returns false without moving focus.
        /// </summary>
        public NumericLinkText LeftControl;
        public NumericLinkText RigthControl;
        public NumericLinkText UpControl;
        public NumericLinkText  DownControl;
        /// <summary>
        /// When set with the Base10 filter, the last position (Digits - 1) accepts only the keys 5
        /// and 0, overriding the ordinary digit test.
        /// </summary>
        public bool Only5or0char;

        [System.ComponentModel.Browsable(true)]
        public virtual long MinValue
        {
            get { return mMinValue; }
            set
            {
                mMinValue = value;
            }
        }
        [System.ComponentModel.Browsable(true)]
        public virtual long MaxValue
        {
            get { return mMaxValue; }
            set
            {
                mMaxValue = value;
            }
        }
        [System.ComponentModel.Browsable(true)]
        public AcceptFilter Filter
        {
            get { return mFilter; }
            set { mFilter = value; }
        }
        [System.ComponentModel.Browsable(true)]
        public int Digits
        {
            get { return mDigits; }
            // Digits fixes the width used for zero padding and for the caret jumps, and it also
            // caps MaxLength.
            set
            {
                mDigits = value;
                MaxLength = value;
            }
        }

        /// <summary>
        /// Base10, Hexadecimal and Binary text is parsed in its own base; for the letter filters,
        /// and for empty text, the value is 0. Parsing throws on text that is not a number in
        /// that base or does not fit a long.
        /// </summary>
        private long GetValue(string txt)
        {
            if (txt != "")
            {
                if (Filter == AcceptFilter.Base10)
                    return long.Parse(txt);
                else if (Filter == AcceptFilter.Hexadecimal)
                    return Convert.ToInt64(txt, 16);
                else if (Filter == AcceptFilter.Binary)
                    return Convert.ToInt64(txt, 2);
            }
            else
                return 0;

            // Reached for the letter filters with non-empty text, which therefore always count as
            // 0.
            return 0;
        }
        public long Value
        {
            get
            {
                return GetValue(Text);
            }
            set
            {
                // With Digits 4, the value 42 becomes "0042" in Base10, and 255 becomes "00FF" in
                // Hexadecimal because ToUpper is applied to the padded digits; the letter filters
                // clear the text.
                if (Filter == AcceptFilter.Base10)
                    Text = value.ToString().PadLeft(Digits, '0');
                else if (Filter == AcceptFilter.Binary)
                    Text = Convert.ToString(value, 2).PadLeft(Digits, '0').ToUpper();
                else if (Filter == AcceptFilter.Hexadecimal)
                    Text = Convert.ToString(value, 16).PadLeft(Digits, '0').ToUpper();
                else
                    Text = "";
            }
        }
        /// <summary>
        /// Range test on the parsed text. Because letter-filter text parses as 0, for those filters
        /// this only passes when 0 lies between MinValue and MaxValue.
        /// </summary>
        public bool CheckValue(string txt)
        {
            var val = GetValue(txt);
            if (val < MinValue || val > MaxValue)
                return false;
            else
                return true;
        }

        /// <summary>
        /// e.Handled is set to true before the filter runs, so any key that is not accepted is
        /// swallowed; only the arrow branches set it back to false and let the TextBox move the
        /// caret.
        /// </summary>
        void NumericLinkText_KeyDown(object sender, KeyEventArgs e)
        {
            if (ReadOnly)
                return;

            // With the caret already past the last position, GoToRigthControl moves it back to
            // Digits - 1 and passes focus on, so pos below reads the last position of this box.
            if (SelectionStart == Digits)
            {
                GoToRigthControl();
            }
               


            StringBuilder strB = new StringBuilder(Text);
            var pos = this.SelectionStart;
            mKeyPos = pos;
            var act = false;
            e.Handled = true;

            switch (Filter)
            {
                case AcceptFilter.Base10:
                    if (e.KeyCode >= Keys.D0 && e.KeyCode <= Keys.D9)
                        act = true;

                    // Runs after the digit test and replaces its result, so at the last position a
                    // digit other than 5 or 0 is turned down.
                    if (Only5or0char && SelectionStart == Digits - 1)
                    {
                        if (e.KeyCode == Keys.D5 || e.KeyCode == Keys.D0)
                            act = true;
                        else
                            act = false;
                    }
                    break;

                case AcceptFilter.Binary:
                    if (e.KeyCode == Keys.D0 || e.KeyCode == Keys.D1)
                        act = true;
                    break;
                case AcceptFilter.Hexadecimal:
                    if ((e.KeyCode >= Keys.D0 && e.KeyCode <= Keys.D9) || (e.KeyCode >= Keys.A && e.KeyCode <= Keys.F))
                        act = true;
                    break;
                case AcceptFilter.AllLetter:
                    if (e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z)
                        act = true;
                    break;
                case AcceptFilter.DisplayLetter:
                    if ((e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z) ||
                   (e.KeyCode == Keys.Space) || (e.KeyCode >= Keys.D0 && e.KeyCode <= Keys.D9) ||
                   (e.KeyCode == Keys.Oemcomma) || (e.KeyCode == Keys.OemMinus) ||
                   (e.KeyCode == Keys.OemQuestion) ||
                   (e.KeyCode == Keys.OemOpenBrackets) ||
                   (e.KeyCode == Keys.OemCloseBrackets) || (e.KeyCode == Keys.OemPeriod))
                        act = true;
                    break;
            }
            // The typed character replaces the one under the caret; with the caret at the end of
            // shorter text, the text is extended by one character first.
            if (act)
            {
                // Setting a StringBuilder's Length beyond its content pads with '\0' characters;
                // with text "12" and the caret at 2, the length becomes 3 and index 2 can be
                // written.
                if (this.SelectionStart >= strB.Length)
                    strB.Length = this.SelectionStart + 1;
                // The character comes from KeyValue, and Shift picks upper or lower case, so in
                // Hexadecimal the letters A–F are stored in the case the user typed.
                if (e.Shift)
                    strB[this.SelectionStart] = char.ToUpper((char)e.KeyValue);
                else
                    strB[this.SelectionStart] = char.ToLower((char)e.KeyValue);

                // A rejected edit leaves Text unchanged; an accepted one moves the caret one step
                // right, and after the last digit focus passes to the right-hand box.
                if (CheckValue(strB.ToString()))
                {
                    e.Handled = true;
                    Text = strB.ToString();
                    this.SelectionStart = pos + 1;
                    if (this.SelectionStart >= Digits)
                    {
                        GoToRigthControl();
                    }
                }
                else
                    e.Handled = true;
            }

            if (e.KeyCode == Keys.Left)
            {
                e.Handled = false;
                if (this.SelectionStart == 0)
                {
                    GoToLeftControl();
                }
            }
            if (e.KeyCode == Keys.Right)
            {
                e.Handled = false;
                // Right on the last position or beyond moves to the right-hand box instead of
                // stopping at the end.
                if (this.SelectionStart >= Digits - 1)
                {
                    GoToRigthControl();
                }
            }
            if (e.KeyCode == Keys.Up)
            {
                e.Handled = false;
                GoToUpControl();
            }
            if (e.KeyCode == Keys.Down)
            {
                e.Handled = false;
                GoToDownControl();
            }

        }

        /// <summary>
        /// Parks this box's caret on its last character, then focuses the right-hand neighbour with
        /// its caret at the start and no selection.
        /// </summary>
        private bool GoToRigthControl()
        {
            SelectionStart = Digits-1;
            if (RigthControl != null)
            {
                RigthControl.Select();
                RigthControl.SelectionStart = 0;
                RigthControl.SelectionLength = 0;
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Mirror of GoToRigthControl: this caret goes to 0 and the left-hand neighbour's caret
        /// goes to its last position, Digits - 1.
        /// </summary>
        private bool GoToLeftControl()
        {
            SelectionStart = 0 ;
            if (LeftControl != null)
            {
                LeftControl.Select();
                LeftControl.SelectionStart = LeftControl.Digits-1;
                LeftControl.SelectionLength = 0;
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Up and Down keep the column: the neighbour's caret takes this box's current position
        /// before this caret is reset to 0 and focus moves.
        /// </summary>
        private bool GoToUpControl()
        {
            if (UpControl != null)
            {
                UpControl.SelectionLength = 0;
                UpControl.SelectionStart = SelectionStart;
                SelectionStart = 0;
                UpControl.Select();
                return true;
            }
            else
                return false;
        }
        private bool GoToDownControl()
        {
            if (DownControl != null)
            {
                DownControl.SelectionLength = 0;
                DownControl.SelectionStart = SelectionStart;
                SelectionStart = 0;
                DownControl.Select();
                return true;
            }
            else
                return false;
        }

         
        public NumericLinkText() : base()
        {
            Filter = AcceptFilter.Base10;
            Only5or0char = false;
            KeyPress += new KeyPressEventHandler(NumericLinkText_KeyPress);
            KeyDown += new KeyEventHandler(NumericLinkText_KeyDown);
        }

        void NumericLinkText_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (ReadOnly)
                return;

            // Only printable ASCII above space is rewritten here. Text.PadRight adds spaces when
            // mKeyPos lies past the end, and sel restores the caret that KeyDown had already
            // advanced, because assigning Text resets it.
            if (Filter == AcceptFilter.DisplayLetter && e.KeyChar > ' ' && e.KeyChar <= 127)
            {
                char[] charS = Text.PadRight(mKeyPos + 1).ToCharArray();
                charS[mKeyPos] = e.KeyChar;
                var sel = SelectionStart;
                Text = new  string (charS);
                SelectionStart = sel;
            }
            // Handled for every character, so the TextBox never inserts text by itself and all
            // edits go through these two handlers.
            e.Handled = true;
        }
    }
}
