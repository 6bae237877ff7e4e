using System;
using System.Windows.Forms;

namespace penDirector
{
    /// <summary>
    /// A details list view whose last column takes the width left over when the list is resized.
    /// </summary>
    public class ProperResizingListView : ListView
    {
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (View != View.Details || Columns.Count == 0)
            {
                return;
            }
            int used = 0;
            for (int i = 0; i < Columns.Count - 1; i++)
            {
                used += Columns[i].Width;
            }
            int rest = ClientSize.Width - used;
            if (rest > 0)
            {
                Columns[Columns.Count - 1].Width = rest;
            }
        }
    }
}
