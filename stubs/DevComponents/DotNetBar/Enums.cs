// Stand-in for DevComponents.DotNetBar: the styling enums, with only the members the callers name.
namespace DevComponents.DotNetBar
{
    public enum eCornerType { Square, Rounded }
    public enum eMenuVisibility { VisibleAlways }
    public enum eImagePosition { Top }
    public enum eDotNetBarStyle { Office2007 }
    public enum eButtonStyle { ImageAndText }
    public enum eStyleBorderType { Solid }
    public enum eOrientation { Vertical }
    public enum eHorizontalItemsAlignment { Center }
    public enum eStyleTextAlignment { Near, Center }
    public enum eColorSchemePart
    {
        PanelBorder, ItemText, PanelBackground, PanelBackground2, BarBackground, PanelText,
        ItemPressedBackground, ItemPressedBackground2
    }
    public enum eButtonColor { OrangeWithBackground }
    public enum eSplitterStyle { Office2007 }
    public enum eHotTrackingStyle { Image }
}
