// Stand-in for Qios.DevSuite.Components: composite items (groups, texts, buttons, hosted controls, input
// boxes) as plain WinForms controls, with the configuration members the designer code sets. Not Qios.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Qios.DevSuite.Components
{
    /// <summary>
    /// Mimics composite items with plain WinForms controls: each item wraps a HostControl made in
    /// its constructor, and its Configuration passes only Direction (the flow direction of a
    /// group's panel) and Padding on to that control. Adding an item through a collection's Add
    /// also adds its HostControl to the owning FlowLayoutPanel, so items show in the order they are
    /// added. Buttons raise ItemActivated on a click, or from PerformClick while they are enabled.
    /// </summary>
    public enum QTristateBool { Undefined = 0, False = 1, True = 2 }
    public enum QPartDirection { Horizontal, Vertical }
    public enum QCompositeItemLayout { Flow, Snake, IconTextVertical }
    public enum QCompositeScrollVisibility { Auto, Show, Hide }
    [Flags] public enum QDrawTextOptions { None = 0, NoPrefix = 1 }
    public enum QPartAlignment { Near, Centered, Far }
    public enum QCompositeMenuItemContentType { Default, IconOnly }

    public struct QPadding
    {
        public QPadding(int left, int top, int bottom, int right)
        {
            Left = left; Top = top; Bottom = bottom; Right = right;
        }
        public int Left, Top, Bottom, Right;
        internal Padding ToPadding() { return new Padding(Left, Top, Right, Bottom); }
    }

    public class QFontDefinition
    {
        public QFontDefinition(string fontFamily, bool bold, bool italic, bool underline, bool strikeout, float size)
        {
            FontFamily = fontFamily; Bold = bold; Italic = italic; Underline = underline; Strikeout = strikeout; Size = size;
        }
        public string FontFamily { get; }
        public bool Bold { get; }
        public bool Italic { get; }
        public bool Underline { get; }
        public bool Strikeout { get; }
        public float Size { get; }

        internal Font ToFont(Font baseFont)
        {
            FontStyle style = (Bold ? FontStyle.Bold : 0) | (Italic ? FontStyle.Italic : 0) | (Underline ? FontStyle.Underline : 0) | (Strikeout ? FontStyle.Strikeout : 0);
            return new Font(FontFamily ?? baseFont.FontFamily.Name, Size > 0 ? Size : baseFont.Size, style);
        }
    }

    public class QCompositeEventArgs : EventArgs
    {
        public QCompositeEventArgs(QCompositeItemBase item) { Item = item; }
        public QCompositeItemBase Item { get; }
    }

    public delegate void QCompositeEventHandler(object sender, QCompositeEventArgs e);

    /// <summary>A colour per theme; Current is the "Default" one.</summary>
    public class QColor
    {
        private readonly Dictionary<string, Color> _colors = new Dictionary<string, Color>();
        private readonly Color _default;
        public QColor(Color defaultColor) { _default = defaultColor; }
        public void SetColor(string theme, Color color, bool fireEvent) { _colors[theme] = color; }
        public Color Current { get { Color c; return _colors.TryGetValue("Default", out c) ? c : _default; } }
    }

    public class QColorScheme
    {
        public QColor CompositeText { get; } = new QColor(SystemColors.ControlText);
        public QColor CompositeScrollButtonHotBackground1 { get; } = new QColor(SystemColors.Control);
        public QColor CompositeScrollButtonHotBackground2 { get; } = new QColor(SystemColors.Control);
        public bool InheritCurrentThemeFromGlobal { get; set; } = true;
    }

    public class QIconConfiguration
    {
        public Size IconSize { get; set; } = new Size(16, 16);
        public QPadding Padding { get; set; }
    }

    public class QScrollConfiguration
    {
        public QCompositeScrollVisibility ScrollVertical { get; set; }
    }

    /// <summary>The configuration of a composite item; only Direction and Padding change the layout.</summary>
    public class QCompositeItemConfiguration
    {
        private readonly QCompositeItemBase _owner;
        private QPartDirection _direction;
        private QPadding _padding;
        internal QCompositeItemConfiguration(QCompositeItemBase owner) { _owner = owner; }

        public QPartDirection Direction
        {
            get { return _direction; }
            set { _direction = value; if (_owner != null) _owner.ApplyDirection(value); }
        }
        public QPadding Padding
        {
            get { return _padding; }
            set { _padding = value; if (_owner != null) _owner.HostControl.Padding = value.ToPadding(); }
        }
        public QCompositeItemLayout Layout { get; set; }
        public QScrollConfiguration ScrollConfiguration { get; } = new QScrollConfiguration();
        public QTristateBool Visible { get; set; }
        public QPartAlignment AlignmentVertical { get; set; }
        public QDrawTextOptions DrawTextOptions { get; set; }
        public QFontDefinition FontDefinition { get; set; }
        public bool StretchHorizontal { get; set; }
        public bool StretchVertical { get; set; }
        public bool ShrinkVertical { get; set; } = true;
        public QIconConfiguration IconConfiguration { get; } = new QIconConfiguration();
        public Size MinimumSize { get; set; }
    }

    /// <summary>An item of a ribbon page, panel or group, shown by its HostControl.</summary>
    public abstract class QCompositeItemBase
    {
        protected QCompositeItemBase(Control host)
        {
            HostControl = host;
            Configuration = new QCompositeItemConfiguration(this);
        }
        public Control HostControl { get; }
        public QCompositeItemConfiguration Configuration { get; }
        public string ItemName { get; set; }
        public bool Enabled { get { return HostControl.Enabled; } set { HostControl.Enabled = value; } }
        public bool Visible { get { return HostControl.Visible; } set { HostControl.Visible = value; } }

        internal virtual void ApplyDirection(QPartDirection direction) { }
    }

    /// <summary>Items of a container: each item's control is added to the container's flow panel.</summary>
    public class QCompositeItemCollection : List<QCompositeItemBase>
    {
        private readonly FlowLayoutPanel _panel;
        internal QCompositeItemCollection(FlowLayoutPanel panel) { _panel = panel; }

        public new void Add(QCompositeItemBase item)
        {
            base.Add(item);
            _panel.Controls.Add(item.HostControl);
        }
    }

    internal static class QFlow
    {
        internal static FlowLayoutPanel Create()
        {
            return new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = new Padding(1) };
        }
    }

    public class QCompositeGroup : QCompositeItemBase
    {
        public QCompositeGroup() : base(QFlow.Create())
        {
            Items = new QCompositeItemCollection((FlowLayoutPanel)HostControl);
        }
        public QCompositeItemCollection Items { get; }
        public QColorScheme ColorScheme { get; } = new QColorScheme();

        internal override void ApplyDirection(QPartDirection direction)
        {
            ((FlowLayoutPanel)HostControl).FlowDirection = direction == QPartDirection.Vertical ? FlowDirection.TopDown : FlowDirection.LeftToRight;
        }
    }

    /// <summary>Hosts any WinForms control in a composite container.</summary>
    public class QCompositeItemControl : QCompositeItemBase
    {
        private Control _control;
        public QCompositeItemControl() : base(new Panel { Size = new Size(1, 1), Margin = new Padding(1) }) { }

        public Control Control
        {
            get { return _control; }
            set
            {
                HostControl.Controls.Clear();
                _control = value;
                if (value != null) { value.Dock = DockStyle.Fill; HostControl.Controls.Add(value); }
            }
        }
        public Size ControlSize
        {
            get { return HostControl.Size; }
            set { HostControl.Size = value; if (_control != null) _control.Size = value; }
        }
    }

    public class QCompositeText : QCompositeItemBase
    {
        public QCompositeText() : base(new Label { AutoSize = true }) { }
        public string Title { get { return HostControl.Text; } set { HostControl.Text = value; } }
        public QColorScheme ColorScheme { get; } = new QColorScheme();
    }

    public class QCompositeButton : QCompositeItemBase
    {
        public QCompositeButton() : base(new Button { AutoSize = true })
        {
            HostControl.Click += (s, e) => ItemActivated?.Invoke(this, new QCompositeEventArgs(this));
        }
        public string Title { get { return HostControl.Text; } set { HostControl.Text = value; } }
        public event QCompositeEventHandler ItemActivated;

        /// <summary>A click as the user makes it: raises ItemActivated.</summary>
        public void PerformClick() { if (HostControl.Enabled) ItemActivated?.Invoke(this, new QCompositeEventArgs(this)); }
    }

    public class QCompositeItemInputBox : QCompositeItemBase
    {
        public QCompositeItemInputBox() : base(new TextBox()) { }
        public TextBox InputBox { get { return (TextBox)HostControl; } }
        public Size ControlSize { get { return HostControl.Size; } set { HostControl.Size = value; } }
    }
}
