// Stand-in for DevComponents.DotNetBar ribbon items, written from the Group Administrator callers: items carry
// Name/Text/Tag/Enabled/Checked, raise Click with themselves as sender, and ToString() gives their Text.
// The control that shows an item (RibbonBar, RibbonControl) lays it out and draws it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>Base of every ribbon item.</summary>
    public class BaseItem
    {
        private string text;
        private bool enabled = true;
        private bool visible = true;

        internal BaseItem ParentItem;
        internal Control HostControl;
        internal Rectangle Bounds;

        public BaseItem()
        {
            SubItems = new SubItemsCollection(this);
        }

        public string Name { get; set; }
        public object Tag { get; set; }

        public string Text
        {
            get { return text; }
            set { text = value; Redraw(); }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { enabled = value; Redraw(); }
        }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; Redraw(); }
        }

        public SubItemsCollection SubItems { get; private set; }

        public event EventHandler Click;

        /// <summary>The user clicked the item: the handlers get the item itself as sender.</summary>
        internal void PerformClick()
        {
            if (!enabled) return;
            EventHandler h = Click;
            if (h != null) h(this, EventArgs.Empty);
        }

        internal Control FindHost()
        {
            BaseItem item = this;
            while (item.ParentItem != null) item = item.ParentItem;
            return item.HostControl;
        }

        internal void Redraw()
        {
            Control host = FindHost();
            if (host != null) host.Invalidate();
        }

        internal IEnumerable<BaseItem> Children { get { return SubItems.List; } }

        public override string ToString()
        {
            return Text;
        }
    }

    /// <summary>The SubItems / Items lists: AddRange is all the callers use.</summary>
    public sealed class SubItemsCollection
    {
        internal readonly List<BaseItem> List = new List<BaseItem>();
        private readonly BaseItem ownerItem;
        private readonly Control ownerControl;

        internal SubItemsCollection(BaseItem owner) { ownerItem = owner; }
        internal SubItemsCollection(Control owner) { ownerControl = owner; }

        public void AddRange(BaseItem[] items)
        {
            foreach (BaseItem item in items)
            {
                item.ParentItem = ownerItem;
                item.HostControl = ownerControl;
                List.Add(item);
                RibbonTabItem tab = item as RibbonTabItem;
                RibbonControl ribbon = ownerControl as RibbonControl;
                if (tab != null && ribbon != null && tab.CheckedWanted) ribbon.SelectTab(tab);
            }
            if (ownerControl != null) { ownerControl.PerformLayout(); ownerControl.Invalidate(); }
            else if (ownerItem != null) ownerItem.Redraw();
        }
    }

    public class ButtonItem : BaseItem
    {
        private bool isChecked;

        public bool Checked
        {
            get { return isChecked; }
            set { isChecked = value; Redraw(); }
        }

        public eButtonStyle ButtonStyle { get; set; }
        public eButtonColor ColorTable { get; set; }
        public Icon Icon { get; set; }
        public Image Image { get; set; }
        public int ImagePaddingHorizontal { get; set; }
        public int ImagePaddingVertical { get; set; }
        public eImagePosition ImagePosition { get; set; }
        public bool SplitButton { get; set; }
        public int SubItemsExpandWidth { get; set; }
    }

    /// <summary>Groups items; a Vertical container stacks them in one column.</summary>
    public class ItemContainer : BaseItem
    {
        public ItemContainer()
        {
            BackgroundStyle = new ElementStyle();
            TitleStyle = new ElementStyle();
        }

        public ElementStyle BackgroundStyle { get; private set; }
        public ElementStyle TitleStyle { get; private set; }
        public eHorizontalItemsAlignment HorizontalItemAlignment { get; set; }
        public int ItemSpacing { get; set; }
        public eOrientation LayoutOrientation { get; set; }
        public Size MinimumSize { get; set; }
    }

    /// <summary>Names the control (label, spinner, list) it stands for; that control sits on the bar at its own
    /// Location.</summary>
    public class ControlContainerItem : BaseItem
    {
        public bool AllowItemResize { get; set; }
        public eMenuVisibility MenuVisibility { get; set; }
        public Control Control { get; set; }
    }

    public class LabelItem : BaseItem
    {
    }

    public class QatCustomizeItem : BaseItem
    {
    }

    /// <summary>The application button at the ribbon's top left: a click opens the menu of its sub-items' buttons.</summary>
    public class Office2007StartButton : ButtonItem
    {
        public bool AutoExpandOnClick { get; set; }
        public bool CanCustomize { get; set; }
        public bool ShowSubItems { get; set; }
        public eHotTrackingStyle HotTrackingStyle { get; set; }
    }

    /// <summary>A ribbon tab: Checked = true selects it in its RibbonControl, which shows its Panel.</summary>
    public class RibbonTabItem : BaseItem
    {
        private RibbonPanel panel;

        internal bool CheckedWanted;

        public bool Checked
        {
            get
            {
                RibbonControl ribbon = HostControl as RibbonControl;
                return ribbon != null ? ribbon.SelectedRibbonTabItem == this : CheckedWanted;
            }
            set
            {
                CheckedWanted = value;
                RibbonControl ribbon = HostControl as RibbonControl;
                if (value && ribbon != null) ribbon.SelectTab(this);
            }
        }

        public RibbonPanel Panel
        {
            get { return panel; }
            set
            {
                panel = value;
                RibbonControl ribbon = HostControl as RibbonControl;
                if (ribbon != null) ribbon.UpdatePanels();
            }
        }

        public RibbonTabItemGroup Group { get; set; }
    }

    /// <summary>A titled group of tabs, drawn as a band above its tabs.</summary>
    public class RibbonTabItemGroup
    {
        public RibbonTabItemGroup()
        {
            Style = new ElementStyle();
        }

        public string GroupTitle { get; set; }
        public string Name { get; set; }
        public ElementStyle Style { get; private set; }
    }

    public sealed class RibbonTabItemGroupCollection
    {
        internal readonly List<RibbonTabItemGroup> List = new List<RibbonTabItemGroup>();

        internal RibbonTabItemGroupCollection() { }

        public void AddRange(RibbonTabItemGroup[] groups)
        {
            List.AddRange(groups);
        }
    }
}
