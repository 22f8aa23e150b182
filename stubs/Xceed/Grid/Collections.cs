// Stand-in for Xceed.Grid.Collections, written from the callers in GroupAdministrator: the grid's
// data rows (in the order they were added; nothing reorders them) and its live list of selected rows.
using System.Collections;
using System.Collections.Generic;

namespace Xceed.Grid.Collections
{
    /// <summary>The data rows of a grid, in add order.</summary>
    public class DataRowList : IEnumerable<DataRow>
    {
        readonly GridControl grid;
        readonly List<DataRow> items = new List<DataRow>();

        internal DataRowList(GridControl grid)
        {
            this.grid = grid;
        }

        public int Count
        {
            get { return items.Count; }
        }

        public DataRow this[int index]
        {
            get { return items[index]; }
        }

        public int IndexOf(DataRow row)
        {
            return items.IndexOf(row);
        }

        /// <summary>Appends an empty row (one null cell per column) and raises InitializingNewDataRow.</summary>
        public DataRow AddNew()
        {
            DataRow row = Append();
            grid.OnInitializingNewDataRow(row);
            return row;
        }

        internal DataRow Append()
        {
            DataRow row = new DataRow();
            if (grid.DataRowTemplate != null)
                row.Height = grid.DataRowTemplate.Height;
            row.grid = grid;
            items.Add(row);
            grid.LayoutChanged();
            return row;
        }

        public void Clear()
        {
            foreach (DataRow row in items.ToArray())
                grid.DetachRow(row);
            items.Clear();
            grid.LayoutChanged();
        }

        internal bool Remove(DataRow row)
        {
            return items.Remove(row);
        }

        /// <summary>Enumerates by position: cell writes (and the events they raise) may happen meanwhile.</summary>
        public IEnumerator<DataRow> GetEnumerator()
        {
            for (int i = 0; i < items.Count; i++)
                yield return items[i];
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>The rows the user has selected; a removed row leaves the list at once.</summary>
    public class SelectedRowList : IEnumerable<Row>
    {
        readonly List<Row> items = new List<Row>();

        internal SelectedRowList()
        {
        }

        public int Count
        {
            get { return items.Count; }
        }

        public Row this[int index]
        {
            get { return items[index]; }
        }

        internal void Add(Row row)
        {
            if (!items.Contains(row))
                items.Add(row);
        }

        internal void Remove(Row row)
        {
            items.Remove(row);
        }

        internal void Clear()
        {
            items.Clear();
        }

        internal List<Row> Items
        {
            get { return items; }
        }

        public IEnumerator<Row> GetEnumerator()
        {
            foreach (Row row in items.ToArray())
                yield return row;
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
