// Stand-in for the Xceed grid's rows and cells, written from the callers in GroupAdministrator.
// A cell row holds one cell per current grid column, in add order, and hands out the same Cell objects
// each time. Data rows raise CellValueChanged through the grid's data-row template; the insertion row
// collects typed values and turns them into a new data row when it is committed (EndEdit).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;

namespace Xceed.Grid
{
    /// <summary>Base of every grid row.</summary>
    public class Row
    {
        internal GridControl grid;
        internal bool selected;
        int height = 20;

        internal Row()
        {
        }

        /// <summary>Height in pixels.</summary>
        public int Height
        {
            get { return height; }
            set
            {
                height = Math.Max(1, value);
                if (grid != null)
                    grid.LayoutChanged();
            }
        }

        /// <summary>
        /// True while the row is in the grid's SelectedRows. The user selects rows with the mouse; the
        /// setter is a test-only way to do the same from code.
        /// </summary>
        public bool IsSelected
        {
            get { return selected; }
            set
            {
                if (grid != null)
                    grid.SetRowSelected(this, value);
            }
        }

        /// <summary>Takes the row out of the grid (a data row out of DataRows and SelectedRows).</summary>
        public void Remove()
        {
            if (grid != null)
                grid.RemoveRow(this);
        }
    }

    /// <summary>A row made of cells.</summary>
    public class CellRow : Row
    {
        readonly CellList cells;

        internal CellRow()
        {
            cells = new CellList(this);
        }

        /// <summary>One cell per grid column, by field name or by column position (add order).</summary>
        public CellList Cells
        {
            get
            {
                cells.Sync();
                return cells;
            }
        }

        /// <summary>True between BeginEdit (or, on the insertion row, a typed value) and EndEdit.</summary>
        public bool IsBeingEdited { get; internal set; }

        public virtual void BeginEdit()
        {
            IsBeingEdited = true;
        }

        /// <summary>Ends the edit: a cell editor open in the row is committed. Harmless when not editing.</summary>
        public virtual void EndEdit()
        {
            if (grid != null)
                grid.CommitCellEditIn(this);
            IsBeingEdited = false;
        }

        internal CellList CellsUnsynced
        {
            get { return cells; }
        }

        internal virtual void OnCellValueChanged(Cell cell)
        {
            if (grid != null)
                grid.OnCellValueChanged(this, cell);
        }
    }

    /// <summary>A data row; one instance also serves as the grid's DataRowTemplate.</summary>
    public class DataRow : CellRow, ISupportInitialize
    {
        EventHandler cellValueChanged;

        public DataRow()
        {
        }

        /// <summary>
        /// Subscribed on the grid's DataRowTemplate: raised for a change of any data row's cell (from the
        /// user or from code) and for a typed value in the insertion row, while CurrentCell is the cell
        /// the user edits.
        /// </summary>
        public event EventHandler CellValueChanged
        {
            add { cellValueChanged += value; }
            remove { cellValueChanged -= value; }
        }

        internal void RaiseCellValueChanged(Cell cell)
        {
            EventHandler handler = cellValueChanged;
            if (handler != null)
                handler(cell, EventArgs.Empty);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>The row at the foot of the grid where the user types a new row.</summary>
    public class InsertionRow : CellRow
    {
        public InsertionRow()
        {
        }

        /// <summary>Commits the typed values as a new data row appended to DataRows.</summary>
        public override void EndEdit()
        {
            if (grid != null)
                grid.CommitCellEditIn(this);
            if (!IsBeingEdited)
                return;
            IsBeingEdited = false;
            if (grid != null)
                grid.CommitInsertionRow(this);
        }

        internal override void OnCellValueChanged(Cell cell)
        {
            IsBeingEdited = true;
            base.OnCellValueChanged(cell);
        }

        /// <summary>Empties the row without raising events.</summary>
        internal void Reset()
        {
            foreach (Cell cell in CellsUnsynced)
                cell.SetValueSilently(null);
            IsBeingEdited = false;
        }
    }

    /// <summary>The header row showing the column titles.</summary>
    public class ColumnManagerRow : Row, ISupportInitialize
    {
        public ColumnManagerRow()
        {
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>The fixed header rows or the footer rows of a grid.</summary>
    public class GridRowList
    {
        readonly GridControl grid;
        readonly List<Row> items = new List<Row>();

        internal GridRowList(GridControl grid)
        {
            this.grid = grid;
        }

        public void Add(Row row)
        {
            if (row == null)
                throw new ArgumentNullException("row");
            if (items.Contains(row))
                return;
            if (row.grid != null && row.grid != grid)
                throw new InvalidOperationException("The row already belongs to another grid.");
            row.grid = grid;
            items.Add(row);
            grid.LayoutChanged();
        }

        public void Clear()
        {
            foreach (Row row in items.ToArray())
                grid.DetachRow(row);
            items.Clear();
            grid.LayoutChanged();
        }

        internal bool Remove(Row row)
        {
            return items.Remove(row);
        }

        internal List<Row> Items
        {
            get { return items; }
        }
    }

    /// <summary>One cell of a cell row.</summary>
    public class Cell
    {
        readonly CellRow row;
        readonly Column column;
        object value;

        internal Cell(CellRow row, Column column)
        {
            this.row = row;
            this.column = column;
        }

        internal CellRow ParentRow
        {
            get { return row; }
        }

        public Column ParentColumn
        {
            get { return column; }
        }

        /// <summary>
        /// The value; a change raises the template's CellValueChanged and shows in the cell's open editor.
        /// ReadOnly limits only the user.
        /// </summary>
        public object Value
        {
            get { return value; }
            set
            {
                if (object.Equals(this.value, value))
                    return;
                this.value = value;
                if (row.grid != null)
                    row.grid.ValueWritten(this);
                row.OnCellValueChanged(this);
            }
        }

        internal void SetValueSilently(object newValue)
        {
            value = newValue;
        }

        /// <summary>Keeps the user from editing this cell.</summary>
        public bool ReadOnly { get; set; }

        /// <summary>The text shown while the cell holds no value: the column's NullText.</summary>
        public string NullText
        {
            get { return column.NullText; }
        }

        /// <summary>True when the cell or its column cannot be edited by the user.</summary>
        public bool IsReadOnlyAmbient
        {
            get { return ReadOnly || column.ReadOnly; }
        }

        /// <summary>Opens the cell's editor (a text box or the column's combo) when the grid is shown.</summary>
        public void EnterEdit()
        {
            if (row.grid != null)
                row.grid.EnterEdit(this);
        }
    }

    /// <summary>The cells of a row, by field name or by column position (add order).</summary>
    public class CellList : IEnumerable<Cell>
    {
        readonly CellRow row;
        List<Cell> items = new List<Cell>();
        int syncedVersion = -1;

        internal CellList(CellRow row)
        {
            this.row = row;
        }

        public int Count
        {
            get { return items.Count; }
        }

        public Cell this[int index]
        {
            get { return items[index]; }
        }

        /// <summary>The cell of the column with this field name, or null.</summary>
        public Cell this[string fieldName]
        {
            get
            {
                foreach (Cell cell in items)
                {
                    if (cell.ParentColumn.FieldName == fieldName)
                        return cell;
                }
                return null;
            }
        }

        /// <summary>Follows the grid's current columns, keeping the cells of columns still there.</summary>
        internal void Sync()
        {
            GridControl grid = row.grid;
            if (grid == null || syncedVersion == grid.ColumnsVersion)
                return;
            List<Cell> synced = new List<Cell>(grid.Columns.Count);
            foreach (Column column in grid.Columns)
            {
                Cell existing = null;
                foreach (Cell cell in items)
                {
                    if (cell.ParentColumn == column)
                    {
                        existing = cell;
                        break;
                    }
                }
                synced.Add(existing ?? new Cell(row, column));
            }
            items = synced;
            syncedVersion = grid.ColumnsVersion;
        }

        public IEnumerator<Cell> GetEnumerator()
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
