// Stand-in for the Xceed grid's styling and small types, written from the callers in
// GroupAdministrator: the licence key (a plain property), the style sheet the grid paints with,
// the enums the Designer sets and the InitializingNewDataRow event types.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Xceed.Grid
{
    /// <summary>Holds the licence key the form sets. A plain property: nothing is checked.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public enum GridScrollBars
    {
        ForcedHorizontal
    }

    public enum UIVirtualizationMode
    {
        Rows
    }

    public delegate void InitializingNewDataRowEventHandler(object sender, InitializingNewDataRowEventArgs e);

    public class InitializingNewDataRowEventArgs : EventArgs
    {
        internal InitializingNewDataRowEventArgs(DataRow row)
        {
            Row = row;
        }

        internal DataRow Row { get; private set; }
    }

    /// <summary>The splitter between fixed and scrolling columns; this grid has no fixed columns.</summary>
    public class FixedColumnSplitter
    {
        internal FixedColumnSplitter()
        {
        }

        public bool Visible { get; set; }
    }

    /// <summary>Colours of one kind of row (alternating data rows) or of the selection.</summary>
    public class VisualGridElementStyle
    {
        public VisualGridElementStyle()
        {
        }

        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
    }

    /// <summary>The look of one part of the grid.</summary>
    public class GridElementStyle
    {
        internal GridElementStyle()
        {
        }

        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
        public System.Windows.Forms.BorderStyle BorderStyle { get; set; }
        public Color SelectionBackColor { get; set; }
        public Color SelectionForeColor { get; set; }
        public Color InactiveSelectionBackColor { get; set; }
        public Color InactiveSelectionForeColor { get; set; }
        public Color GridLineColor { get; set; }
        public Color CellBackColor { get; set; }
        public Color CellForeColor { get; set; }
        public Font CellFont { get; set; }
    }

    /// <summary>The data-row styles of a style sheet; row i uses entry i modulo Count.</summary>
    public class VisualGridElementStyleList
    {
        readonly List<VisualGridElementStyle> items = new List<VisualGridElementStyle>();

        internal VisualGridElementStyleList()
        {
        }

        public void Add(VisualGridElementStyle style)
        {
            items.Add(style);
        }

        public VisualGridElementStyle this[int index]
        {
            get { return items[index]; }
        }

        internal int Count
        {
            get { return items.Count; }
        }
    }

    /// <summary>A set of styles the grid paints with once applied.</summary>
    public class StyleSheet
    {
        public StyleSheet()
        {
            Grid = new GridElementStyle();
            FixedFooter = new GridElementStyle();
            FixedHeader = new GridElementStyle();
            GridFooter = new GridElementStyle();
            GridHeader = new GridElementStyle();
            ColumnManagerRow = new GridElementStyle();
            RowSelectorPane = new GridElementStyle();
            GroupByRow = new GridElementStyle();
            GroupMargin = new GridElementStyle();
            GroupManagerRow = new GridElementStyle();
            DataRows = new VisualGridElementStyleList();
        }

        public GridElementStyle Grid { get; private set; }
        public GridElementStyle FixedFooter { get; private set; }
        public GridElementStyle FixedHeader { get; private set; }
        public GridElementStyle GridFooter { get; private set; }
        public GridElementStyle GridHeader { get; private set; }
        public GridElementStyle ColumnManagerRow { get; private set; }
        public GridElementStyle RowSelectorPane { get; private set; }
        public GridElementStyle GroupByRow { get; private set; }
        public GridElementStyle GroupMargin { get; private set; }
        public GridElementStyle GroupManagerRow { get; private set; }
        public VisualGridElementStyleList DataRows { get; private set; }
    }
}
