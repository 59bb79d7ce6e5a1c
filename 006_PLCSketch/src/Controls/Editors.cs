/*
 * Declares the two-member Editors enum used elsewhere in the controls namespace.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace PLCSketch.Controls {
    /// <summary>
    /// Values follow declaration order: STANDARD is 0, which is also the default, and
    /// MULTILINE_TEXT is 1.
    /// </summary>
    public enum Editors { STANDARD, MULTILINE_TEXT }
}
