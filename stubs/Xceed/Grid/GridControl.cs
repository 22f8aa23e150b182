// Stand-in for Xceed.Grid.GridControl, written from the callers in GroupAdministrator: an unbound,
// in-memory grid on Windows Forms. This file holds the model (columns, data rows, current cell,
// selection, insertion row, events); GridControl.View.cs draws it and takes mouse and keyboard input.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    public partial class GridControl : Control, ISupportInitialize
    {
        readonly ColumnList columns;
        readonly DataRowList dataRows;
        readonly SelectedRowList selectedRows;
        readonly GridRowList fixedHeaderRows;
        readonly GridRowList footerRows;
        readonly FixedColumnSplitter fixedColumnSplitter = new FixedColumnSplitter();
        readonly VisualGridElementStyle selectionVisualStyle = new VisualGridElementStyle();
        DataRow dataRowTemplate;
        Cell currentCell;
        StyleSheet styleSheet;
        int initCount;
        int columnsVersion;
        int eventDepth; // > 0 while a handler of the grid's events runs (it may show a modal message)

        public GridControl()
        {
            columns = new ColumnList(this);
            dataRows = new DataRowList(this);
            selectedRows = new SelectedRowList();
            fixedHeaderRows = new GridRowList(this);
            footerRows = new GridRowList(this);
            SelectionMode = SelectionMode.MultiExtended;
            InitializeView();
        }

        #region Model

        public ColumnList Columns
        {
            get { return columns; }
        }

        public DataRowList DataRows
        {
            get { return dataRows; }
        }

        /// <summary>The selected data rows; live: a row that is removed or unselected leaves it at once.</summary>
        public SelectedRowList SelectedRows
        {
            get { return selectedRows; }
        }

        /// <summary>Rows fixed above the data rows (the column headers).</summary>
        public GridRowList FixedHeaderRows
        {
            get { return fixedHeaderRows; }
        }

        /// <summary>Rows fixed below the data rows (the insertion row).</summary>
        public GridRowList FooterRows
        {
            get { return footerRows; }
        }

        /// <summary>The row whose CellValueChanged subscribers hear of every data row's cell changes.</summary>
        public DataRow DataRowTemplate
        {
            get { return dataRowTemplate; }
            set
            {
                if (dataRowTemplate != null && dataRowTemplate.grid == this)
                    dataRowTemplate.grid = null;
                dataRowTemplate = value;
                if (value != null)
                    value.grid = this;
            }
        }

        /// <summary>
        /// The cell with the focus. Moving it commits an open cell editor, and moving it off the insertion
        /// row commits that row when values were typed into it.
        /// </summary>
        public Cell CurrentCell
        {
            get { return currentCell; }
            set
            {
                if (value == currentCell)
                    return;
                if (value != null && value.ParentRow.grid != this)
                    throw new ArgumentException("The cell does not belong to this grid.");
                CommitEditor();
                InsertionRow leaving = currentCell == null ? null : currentCell.ParentRow as InsertionRow;
                if (leaving != null && leaving.IsBeingEdited && (value == null || value.ParentRow != leaving))
                    leaving.EndEdit();
                currentCell = value;
                if (value != null)
                    ScrollIntoView(value.ParentRow);
                Invalidate();
            }
        }

        /// <summary>The row of the current cell (the insertion row while the user types into it).</summary>
        public Row CurrentRow
        {
            get { return currentCell == null ? null : currentCell.ParentRow; }
        }

        public event InitializingNewDataRowEventHandler InitializingNewDataRow;

        public void BeginInit()
        {
            initCount++;
        }

        /// <summary>Ends one BeginInit; extra calls are harmless.</summary>
        public void EndInit()
        {
            if (initCount > 0)
                initCount--;
            if (initCount == 0)
                LayoutChanged();
        }

        internal int ColumnsVersion
        {
            get { return columnsVersion; }
        }

        internal void ColumnsChanged()
        {
            columnsVersion++;
            CancelEditor();
            if (currentCell != null && currentCell.ParentColumn.grid != this)
                currentCell = null;
            // The insertion row is kept across column rebuilds; what was typed for old columns is dropped.
            foreach (Row row in footerRows.Items)
            {
                InsertionRow insertion = row as InsertionRow;
                if (insertion != null)
                    insertion.Reset();
            }
            LayoutChanged();
        }

        internal void OnInitializingNewDataRow(DataRow row)
        {
            InitializingNewDataRowEventHandler handler = InitializingNewDataRow;
            if (handler == null)
                return;
            eventDepth++;
            try
            {
                handler(this, new InitializingNewDataRowEventArgs(row));
            }
            finally
            {
                eventDepth--;
            }
        }

        internal void OnCellValueChanged(CellRow row, Cell cell)
        {
            if (row == dataRowTemplate)
                return;
            if (dataRowTemplate != null)
            {
                eventDepth++;
                try
                {
                    dataRowTemplate.RaiseCellValueChanged(cell);
                }
                finally
                {
                    eventDepth--;
                }
            }
            Invalidate();
        }

        /// <summary>Appends a data row holding the insertion row's values, then empties the insertion row.</summary>
        internal void CommitInsertionRow(InsertionRow insertion)
        {
            Cell[] typed = new Cell[insertion.Cells.Count];
            for (int i = 0; i < typed.Length; i++)
                typed[i] = insertion.Cells[i];
            DataRow row = dataRows.Append();
            foreach (Cell cell in typed)
            {
                Cell target = row.Cells[cell.ParentColumn.FieldName];
                if (target != null)
                    target.SetValueSilently(cell.Value);
            }
            insertion.Reset();
            OnInitializingNewDataRow(row);
            ScrollIntoView(insertion);
            Invalidate();
        }

        /// <summary>Takes a row out of the grid: out of its collection, the selection and the current cell.</summary>
        internal void RemoveRow(Row row)
        {
            DataRow dataRow = row as DataRow;
            if (dataRow != null && dataRows.Remove(dataRow))
                DetachRow(row);
            else if (fixedHeaderRows.Remove(row) || footerRows.Remove(row))
                DetachRow(row);
            LayoutChanged();
        }

        /// <summary>Clears a row's ties to the grid; the caller removes it from its collection.</summary>
        internal void DetachRow(Row row)
        {
            if (currentCell != null && currentCell.ParentRow == row)
            {
                CancelEditor();
                currentCell = null;
            }
            if (row == selectionAnchor)
                selectionAnchor = null;
            selectedRows.Remove(row);
            row.selected = false;
            if (row != dataRowTemplate)
                row.grid = null;
        }

        /// <summary>Selects or unselects a data row (the mouse does this; tests may through Row.IsSelected).</summary>
        internal void SetRowSelected(Row row, bool selected)
        {
            DataRow dataRow = row as DataRow;
            if (dataRow == null || dataRows.IndexOf(dataRow) < 0)
                return;
            if (selected)
                selectedRows.Add(row);
            else
                selectedRows.Remove(row);
            row.selected = selected;
            Invalidate();
        }

        internal void ClearSelection()
        {
            foreach (Row row in selectedRows.Items)
                row.selected = false;
            selectedRows.Clear();
            Invalidate();
        }

        #endregion

        #region Settings

        /// <summary>Settable here (the form sets it before selecting a cell); Control.CanSelect is read-only.</summary>
        public new bool CanSelect { get; set; }

        public bool OverrideUIStyle { get; set; }

        public GridScrollBars ScrollBars { get; set; }

        /// <summary>MultiExtended: click, Ctrl+click and Shift+click (or drag) select several rows.</summary>
        public SelectionMode SelectionMode { get; set; }

        /// <summary>True: one click on an editable cell opens its editor.</summary>
        public bool SingleClickEdit { get; set; }

        public UIVirtualizationMode UIVirtualizationMode { get; set; }

        public FixedColumnSplitter FixedColumnSplitter
        {
            get { return fixedColumnSplitter; }
        }

        public Color SelectionBackColor { get; set; }

        public Color SelectionForeColor { get; set; }

        public VisualGridElementStyle SelectionVisualStyle
        {
            get { return selectionVisualStyle; }
        }

        /// <summary>Paints the grid with this style sheet from now on.</summary>
        public void ApplyStyleSheet(StyleSheet styleSheet)
        {
            this.styleSheet = styleSheet;
            LayoutChanged();
        }

        #endregion
    }
}
