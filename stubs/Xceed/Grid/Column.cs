// Stand-in for the Xceed grid's columns, written from the callers in GroupAdministrator: a column
// has a field name (also its title), a data type, width, display position, visibility, read-only flag,
// the text shown for empty cells and an optional combo editor. Columns are found by field name or by
// their position in add order.
using System;
using System.Collections;
using System.Collections.Generic;
using Xceed.Grid.Editors;

namespace Xceed.Grid
{
    public class Column
    {
        readonly string fieldName;
        readonly Type dataType;
        int width = 100;
        int visibleIndex = -1;
        bool visible = true;
        bool readOnly;
        string nullText = string.Empty;
        ComboBoxEditor cellEditorManager;
        internal GridControl grid;

        public Column(string fieldName, Type dataType)
        {
            this.fieldName = fieldName ?? string.Empty;
            this.dataType = dataType ?? typeof(object);
        }

        internal string FieldName
        {
            get { return fieldName; }
        }

        internal Type DataType
        {
            get { return dataType; }
        }

        /// <summary>The heading; it is the field name.</summary>
        public string Title
        {
            get { return fieldName; }
        }

        /// <summary>Position in the grid's Columns (add order), -1 when the column is in no grid.</summary>
        public int Index
        {
            get { return grid == null ? -1 : grid.Columns.IndexOf(this); }
        }

        /// <summary>Width in pixels. A change raises WidthChanged, whether made by code or by the user.</summary>
        public int Width
        {
            get { return width; }
            set
            {
                int newWidth = Math.Max(0, value);
                if (newWidth == width)
                    return;
                width = newWidth;
                EventHandler handler = WidthChanged;
                if (handler != null)
                    handler(this, EventArgs.Empty);
                Changed();
            }
        }

        public event EventHandler WidthChanged;

        /// <summary>Display position among the columns; by default the position the column was added at.</summary>
        public int VisibleIndex
        {
            get { return visibleIndex; }
            set { visibleIndex = value; Changed(); }
        }

        internal bool VisibleIndexSet
        {
            get { return visibleIndex >= 0; }
        }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; Changed(); }
        }

        /// <summary>Keeps the user from editing the column's cells; code may still write them.</summary>
        public bool ReadOnly
        {
            get { return readOnly; }
            set { readOnly = value; Changed(); }
        }

        /// <summary>Shown in (and returned by Cell.NullText for) cells that hold no value.</summary>
        public string NullText
        {
            get { return nullText; }
            set { nullText = value ?? string.Empty; Changed(); }
        }

        /// <summary>The combo editor the column's cells are edited with; null: a text box.</summary>
        public ComboBoxEditor CellEditorManager
        {
            get { return cellEditorManager; }
            set
            {
                cellEditorManager = value;
                if (grid != null)
                    grid.EditorChanged(this);
            }
        }

        void Changed()
        {
            if (grid != null)
                grid.LayoutChanged();
        }
    }

    /// <summary>The grid's columns in add order.</summary>
    public class ColumnList : IEnumerable<Column>
    {
        readonly GridControl grid;
        readonly List<Column> items = new List<Column>();

        internal ColumnList(GridControl grid)
        {
            this.grid = grid;
        }

        public int Count
        {
            get { return items.Count; }
        }

        public Column this[int index]
        {
            get { return items[index]; }
        }

        /// <summary>The column with this field name, or null.</summary>
        public Column this[string fieldName]
        {
            get
            {
                foreach (Column column in items)
                {
                    if (column.FieldName == fieldName)
                        return column;
                }
                return null;
            }
        }

        public void Add(Column column)
        {
            if (column == null)
                throw new ArgumentNullException("column");
            if (column.grid != null)
                throw new InvalidOperationException("The column already belongs to a grid.");
            if (!column.VisibleIndexSet)
                column.VisibleIndex = items.Count;
            column.grid = grid;
            items.Add(column);
            grid.ColumnsChanged();
        }

        public void Clear()
        {
            foreach (Column column in items)
                column.grid = null;
            items.Clear();
            grid.ColumnsChanged();
        }

        internal int IndexOf(Column column)
        {
            return items.IndexOf(column);
        }

        /// <summary>Enumerates by position, so handlers may change columns' properties meanwhile.</summary>
        public IEnumerator<Column> GetEnumerator()
        {
            for (int i = 0; i < items.Count; i++)
                yield return items[i];
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
