namespace PLCSketch.UI
{
    using System;
    using System.Collections;
    using System.Windows.Forms;

    /// <summary>
    /// Orders a list view's items by the text of one column (used by
    /// UIModifyHMITree): as numbers when both texts are numbers, else as text ignoring case.
    /// </summary>
    public class ListViewColumnSorter : IComparer
    {
        public int SortColumn;
        public SortOrder Order = SortOrder.None;

        public int Compare(object x, object y)
        {
            if (Order == SortOrder.None) return 0;
            string a = Text((ListViewItem)x), b = Text((ListViewItem)y);
            double da, db;
            int result = double.TryParse(a, out da) && double.TryParse(b, out db) ? da.CompareTo(db)
                : string.Compare(a, b, StringComparison.CurrentCultureIgnoreCase);
            return Order == SortOrder.Ascending ? result : -result;
        }

        private string Text(ListViewItem item)
        {
            return SortColumn < item.SubItems.Count ? item.SubItems[SortColumn].Text : "";
        }
    }
}
