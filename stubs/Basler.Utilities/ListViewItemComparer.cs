// Stands in for ListViewItemComparer of the maker's Basler.Utilities library: sorts ListView rows by one column.
using System;
using System.Collections;
using System.Windows.Forms;

namespace Basler.Utilities
{
    public class ListViewItemComparer : IComparer
    {
        public enum SortType { String }

        private readonly int column;
        private readonly SortOrder order;

        public ListViewItemComparer(int column, SortOrder order, SortType type)
        {
            this.column = column;
            this.order = order;
        }

        public int Compare(object x, object y)
        {
            int result = string.Compare(Text(x), Text(y), StringComparison.CurrentCultureIgnoreCase);
            return order == SortOrder.Descending ? -result : order == SortOrder.None ? 0 : result;
        }

        private string Text(object item)
        {
            ListViewItem row = (ListViewItem)item;
            return column < row.SubItems.Count ? row.SubItems[column].Text : string.Empty;
        }
    }
}
