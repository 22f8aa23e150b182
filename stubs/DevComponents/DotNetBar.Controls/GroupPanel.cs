// Stand-in for DevComponents.DotNetBar.Controls.GroupPanel, written from the Group Administrator callers: a panel
// with a caption band showing its Text above the child controls.
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar.Controls
{
    public class GroupPanel : Control
    {
        private const int CaptionHeight = 20;

        public GroupPanel()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
            Style = new ElementStyle();
            StyleMouseDown = new ElementStyle();
            StyleMouseOver = new ElementStyle();
        }

        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public Color DisabledBackColor { get; set; }
        public ElementStyle Style { get; private set; }
        public ElementStyle StyleMouseDown { get; private set; }
        public ElementStyle StyleMouseOver { get; private set; }

        public override Rectangle DisplayRectangle
        {
            get
            {
                Rectangle r = ClientRectangle;
                return new Rectangle(r.X + 1, r.Y + CaptionHeight, System.Math.Max(0, r.Width - 2), System.Math.Max(0, r.Height - CaptionHeight - 1));
            }
        }

        protected override void OnTextChanged(System.EventArgs e)
        {
            base.OnTextChanged(e);
            Invalidate();
        }

        /// <summary>
        /// This stub paints a fixed caption colour and border and never reads Style,
        /// StyleMouseOver, StyleMouseDown, ColorSchemeStyle or DisabledBackColor, whereas
        /// DotNetBar's panel draws from its style settings.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.Clear(CanvasColor.IsEmpty ? SystemColors.Control : CanvasColor);
            Rectangle caption = new Rectangle(0, 0, Width, CaptionHeight);
            using (var b = new SolidBrush(Color.FromArgb(193, 211, 236))) g.FillRectangle(b, caption);
            TextRenderer.DrawText(g, Text, new Font(Font, FontStyle.Bold), caption, Enabled ? Color.FromArgb(21, 66, 139) : SystemColors.GrayText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            g.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1);
            base.OnPaint(e);
        }
    }
}
