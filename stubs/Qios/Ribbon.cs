// Stand-in for Qios.DevSuite.Components.Ribbon: the ribbon is a TabControl, its pages are tab pages holding
// panels (group boxes) of items; a ribbon item is a button that raises ItemActivated when clicked. Not Qios.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Qios.DevSuite.Components.Ribbon
{
    /// <summary>
    /// Mimics the ribbon with WinForms: QRibbon is a TabControl, each page holds a FlowLayoutPanel
    /// of items that fills it, and a panel is a GroupBox hosting a QCompositeGroup whose
    /// configuration serves as the panel's item area. An ActiveTabPage set before that page is
    /// added is kept pending, and EndInit selects it if the page is present by then. Ribbon items
    /// are buttons, and a checked item is drawn as a flat button in the highlight colour.
    /// </summary>
    public class QTabStripConfiguration
    {
        public bool HelpButtonVisible { get; set; } = true;
        public bool MdiCloseButtonVisible { get; set; } = true;
        public bool MdiMinimizeButtonVisible { get; set; } = true;
        public bool MdiRestoreButtonVisible { get; set; } = true;
    }

    public class QToolTipConfiguration
    {
        public bool AnimateWindow { get; set; } = true;
        public int AutoPopDelay { get; set; } = 5000;
        public bool FlipWindow { get; set; }
    }

    public class QRibbon : TabControl, ISupportInitialize
    {
        private QRibbonPage _pending;

        public Guid PersistGuid { get; set; }
        public QTabStripConfiguration TabStripConfiguration { get; } = new QTabStripConfiguration();
        public QToolTipConfiguration ToolTipConfiguration { get; } = new QToolTipConfiguration();

        public QRibbonPage ActiveTabPage
        {
            get { return SelectedTab as QRibbonPage ?? _pending; }
            set { if (TabPages.Contains(value)) SelectedTab = value; else _pending = value; }
        }

        public void ActivateTabPage(QRibbonPage page) { ActiveTabPage = page; }

        /// <summary>Goes to the next page; after the last one only when wrap is set.</summary>
        public void ActivateNextTabPage(bool wrap)
        {
            if (TabCount == 0) return;
            int next = SelectedIndex + 1;
            if (next >= TabCount) { if (!wrap) return; next = 0; }
            SelectedIndex = next;
        }

        public void BeginInit() { }
        public void EndInit()
        {
            if (_pending != null && TabPages.Contains(_pending)) SelectedTab = _pending;
            _pending = null;
        }
    }

    public class QRibbonPageConfiguration
    {
        public QCompositeItemConfiguration DefaultItemConfiguration { get; } = new QCompositeItemConfigurationHolder().Configuration;
    }

    internal class QCompositeItemConfigurationHolder : QCompositeItemBase
    {
        internal QCompositeItemConfigurationHolder() : base(new Panel()) { }
    }

    public class QRibbonPage : TabPage, ISupportInitialize
    {
        private readonly FlowLayoutPanel _flow;

        public QRibbonPage()
        {
            _flow = QFlowPanel();
            Controls.Add(_flow);
            Items = new QCompositeItemCollection(_flow);
        }

        private static FlowLayoutPanel QFlowPanel()
        {
            return new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false, AutoScroll = true };
        }

        public int ButtonOrder { get; set; }
        public Guid PersistGuid { get; set; }
        public QCompositeItemCollection Items { get; }
        public QRibbonPageConfiguration Configuration { get; } = new QRibbonPageConfiguration();
        public QToolTipConfiguration ToolTipConfiguration { get; } = new QToolTipConfiguration();

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class QShowDialogConfiguration
    {
        public QTristateBool Visible { get; set; }
    }

    public class QCaptionConfiguration
    {
        public QTristateBool Visible { get; set; }
        public QShowDialogConfiguration ShowDialogConfiguration { get; } = new QShowDialogConfiguration();
    }

    public class QCollapsedConfiguration
    {
        public QTristateBool HasHotState { get; set; }
        public QIconConfiguration IconConfiguration { get; } = new QIconConfiguration();
    }

    public class QRibbonPanelConfiguration
    {
        internal QRibbonPanelConfiguration(QCompositeItemConfiguration itemArea) { ItemAreaConfiguration = itemArea; }
        public QCaptionConfiguration CaptionConfiguration { get; } = new QCaptionConfiguration();
        public QCollapsedConfiguration CollapsedConfiguration { get; } = new QCollapsedConfiguration();
        public QCompositeItemConfiguration ItemAreaConfiguration { get; }
        public bool ShrinkVertical { get; set; } = true;
    }

    /// <summary>A titled group of items on a page.</summary>
    public class QRibbonPanel : QCompositeItemBase
    {
        private readonly QCompositeGroup _area = new QCompositeGroup();

        public QRibbonPanel() : base(new GroupBox { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink })
        {
            _area.HostControl.Location = HostControl.DisplayRectangle.Location;
            HostControl.Controls.Add(_area.HostControl);
            Configuration = new QRibbonPanelConfiguration(_area.Configuration);
        }

        public new QRibbonPanelConfiguration Configuration { get; }
        public QCompositeItemCollection Items { get { return _area.Items; } }
        public string Title { get { return HostControl.Text; } set { HostControl.Text = value; } }
        public Icon Icon { get; set; }
    }

    public class QRibbonItemGroup : QCompositeItemBase
    {
        public QRibbonItemGroup() : base(new FlowLayoutPanel { AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false })
        {
            Items = new QCompositeItemCollection((FlowLayoutPanel)HostControl);
        }
        public QCompositeItemCollection Items { get; }
    }

    /// <summary>A ribbon button; Checked shows it pressed; a click raises ItemActivated.</summary>
    public class QRibbonItem : QCompositeItemBase
    {
        private readonly ToolTip _toolTip = new ToolTip();
        private Icon _icon;
        private bool _checked;
        private string _toolTipText;

        public QRibbonItem() : base(new Button { AutoSize = true, TextImageRelation = TextImageRelation.ImageAboveText })
        {
            HostControl.Click += (s, e) => ItemActivated?.Invoke(this, new QCompositeEventArgs(this));
        }

        public event QCompositeEventHandler ItemActivated;

        public string Title { get { return HostControl.Text; } set { HostControl.Text = value; } }
        public QCompositeMenuItemContentType ContentType { get; set; }
        public Shortcut Shortcut { get; set; }

        public Icon Icon
        {
            get { return _icon; }
            set { _icon = value; ((Button)HostControl).Image = value?.ToBitmap(); }
        }

        public bool Checked
        {
            get { return _checked; }
            set
            {
                _checked = value;
                ((Button)HostControl).FlatStyle = value ? FlatStyle.Flat : FlatStyle.Standard;
                HostControl.BackColor = value ? SystemColors.Highlight : SystemColors.Control;
            }
        }

        public string ToolTipText
        {
            get { return _toolTipText; }
            set { _toolTipText = value; _toolTip.SetToolTip(HostControl, value); }
        }

        /// <summary>A click as the user makes it: raises ItemActivated.</summary>
        public void PerformClick() { if (HostControl.Enabled) ItemActivated?.Invoke(this, new QCompositeEventArgs(this)); }
    }
}
