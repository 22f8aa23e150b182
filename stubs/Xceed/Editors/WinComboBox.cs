// Stand-in for Xceed.Editors.WinComboBox, written from the callers in GroupAdministrator: the
// template of a grid combo editor. It is never shown itself; the grid reads its items when a combo cell
// is edited.
using System.Collections.Generic;
using System.Drawing;

namespace Xceed.Editors
{
    public class WinComboBox
    {
        readonly List<object> items = new List<object>();

        public WinComboBox()
        {
            AllowFreeText = true;
        }

        /// <summary>The choices. An item may be a string or an array whose first element is shown.</summary>
        public List<object> Items
        {
            get { return items; }
        }

        /// <summary>False: a cell can only take one of the items.</summary>
        public bool AllowFreeText { get; set; }

        /// <summary>Size of the drop-down list (width, height in pixels).</summary>
        public Size DropDownSize { get; set; }

        /// <summary>The text an item shows and puts into a cell.</summary>
        internal static string DisplayText(object item)
        {
            if (item == null)
                return string.Empty;
            System.Array array = item as System.Array;
            if (array != null && !(item is string))
            {
                if (array.Length == 0)
                    return string.Empty;
                object first = array.GetValue(0);
                return first == null ? string.Empty : first.ToString();
            }
            return item.ToString();
        }
    }
}
