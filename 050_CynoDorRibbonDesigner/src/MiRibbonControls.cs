#region using
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using Fluent;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Children of a preview control, shown in its panel.
    /// </summary>
    public class MiRibbonChildList : Collection<IMiRibbonChildControl>
    {
        readonly Panel _panel;

        public MiRibbonChildList(Panel panel)
        {
            _panel = panel;
        }

        protected override void InsertItem(int index, IMiRibbonChildControl item)
        {
            base.InsertItem(index, item);
            _panel.Children.Insert(index, (UIElement)item);
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            _panel.Children.RemoveAt(index);
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            _panel.Children.Clear();
        }
    }

    /// <summary>
    /// A tab of the preview; its groups stand side by side.
    /// </summary>
    public class MiRibbonTab : RibbonTabItem, IMiRibbonParentControl, IMiRibbonChildControl
    {
        public MiRibbonTab(MiRibbonTabVI viewItem)
        {
            ViewItem = viewItem;
            Header = viewItem.Header;
            var panel = new StackPanel { Orientation = Orientation.Horizontal };
            Content = panel;
            RibbonChildren = new MiRibbonChildList(panel);
            MouseLeftButtonUp += ViewHelper.MiRibbonControl_Edit;
        }

        public MiUiBaseVI ViewItem { get; set; }
        public MiWorker Worker { get; set; }
        public IMiRibbonParentControl RibbonParent { get; set; }
        public MiUiChildVI ChildViewItem => ViewItem as MiUiChildVI;
        public IList<IMiRibbonChildControl> RibbonChildren { get; }
        public void Clear() => RibbonChildren.Clear();
    }

    /// <summary>
    /// Base of the preview controls: icon and caption above the children (if any). Clicking
    /// selects the control's view item.
    /// </summary>
    public class MiRibbonItem : ContentControl, IMiRibbonImageControl, IMiLabelControl, IMiRibbonParentControl
    {
        readonly TextBlock _header = new TextBlock { HorizontalAlignment = HorizontalAlignment.Center };
        readonly Image _image = new Image { Stretch = System.Windows.Media.Stretch.None };
        object _smallIcon, _largeIcon;
        RibbonControlSize _size;

        public MiRibbonItem(MiUiChildVI viewItem, Orientation childOrientation = Orientation.Vertical)
        {
            ViewItem = viewItem;
            Margin = new Thickness(2);
            var childPanel = new StackPanel { Orientation = childOrientation };
            Content = new StackPanel { Children = { _image, _header, childPanel } };
            RibbonChildren = new MiRibbonChildList(childPanel);
            if (viewItem == null)
                return;
            Header = viewItem.Header;
            ToolTip = viewItem.NodeInfo;
            Visibility = viewItem.Visible ? Visibility.Visible : Visibility.Collapsed;
            if (viewItem is MiUiImageVI imageVI)
            {
                SmallIcon = imageVI.SmallIcon;
                LargeIcon = imageVI.LargeIcon;
                Size = imageVI.IsLarge ? RibbonControlSize.Large : RibbonControlSize.Small;
            }
            MouseLeftButtonUp += ViewHelper.MiRibbonControl_Edit;
        }

        public MiUiBaseVI ViewItem { get; set; }
        public MiWorker Worker { get; set; }
        public IMiRibbonParentControl RibbonParent { get; set; }
        public MiUiChildVI ChildViewItem => ViewItem as MiUiChildVI;
        public IList<IMiRibbonChildControl> RibbonChildren { get; }
        public void Clear() => RibbonChildren.Clear();

        public object Header
        {
            get => _header.Text;
            set => _header.Text = value?.ToString();
        }

        public object SmallIcon
        {
            get => _smallIcon;
            set { _smallIcon = value; ShowIcon(); }
        }

        public object LargeIcon
        {
            get => _largeIcon;
            set { _largeIcon = value; ShowIcon(); }
        }

        public RibbonControlSize Size
        {
            get => _size;
            set { _size = value; ShowIcon(); }
        }

        void ShowIcon()
        {
            _image.Source = (Size == RibbonControlSize.Large ? LargeIcon ?? SmallIcon : SmallIcon ?? LargeIcon) as System.Windows.Media.ImageSource;
        }
    }

    public class MiRibbonGroup : MiRibbonItem
    {
        public MiRibbonGroup(MiRibbonGroupVi viewItem) : base(viewItem, Orientation.Horizontal)
        {
            BorderBrush = System.Windows.Media.Brushes.Gray;
            BorderThickness = new Thickness(0, 0, 1, 0);
        }
    }

    public class MiRibbonButton : MiRibbonItem { public MiRibbonButton(MiUiCommandVI viewItem) : base(viewItem) { } }
    public class MiRibbonToolButton : MiRibbonItem { public MiRibbonToolButton(MiUiCommandVI viewItem) : base(viewItem) { } }
    public class MiRibbonMenuItem : MiRibbonItem { public MiRibbonMenuItem(MiUiCommandVI viewItem) : base(viewItem) { } }
    public class MiRibbonTextBox : MiRibbonItem { public MiRibbonTextBox(MiUiCommandVI viewItem) : base(viewItem) { } }
    public class MiRibbonCheckBox : MiRibbonItem { public MiRibbonCheckBox(MiUiCommandVI viewItem) : base(viewItem) { } }
    public class MiRibbonDropDownButton : MiRibbonItem { public MiRibbonDropDownButton(MiRibbonImageContainerVi viewItem) : base(viewItem) { } }
    public class MiRibbonSplitButton : MiRibbonItem { public MiRibbonSplitButton(MiRibbonImageContainerVi viewItem) : base(viewItem) { } }
    public class MiRibbonGalleryControl : MiRibbonItem { public MiRibbonGalleryControl(MiRibbonImageContainerVi viewItem) : base(viewItem, Orientation.Horizontal) { } }
    public class MiRibbonGalleryGroup : MiRibbonItem { public MiRibbonGalleryGroup(MiUiContainerVI viewItem) : base(viewItem, Orientation.Horizontal) { } }
    public class MiDropDownMenuGroup : MiRibbonItem { public MiDropDownMenuGroup(MiUiContainerVI viewItem) : base(viewItem) { } }
    public class MiRibbonButtonPanel : MiRibbonItem { public MiRibbonButtonPanel(MiUiContainerVI viewItem) : base(viewItem, Orientation.Horizontal) { } }
    public class MiStackPanel : MiRibbonItem { public MiStackPanel(MiUiContainerVI viewItem) : base(viewItem) { } }
    public class MiRibbonComboBox : MiRibbonItem { public MiRibbonComboBox(MiUiContainerVI viewItem) : base(viewItem) { } }
    public class MiRibbonSeparator : MiRibbonItem { public MiRibbonSeparator(MiUiDummyVI viewItem) : base(viewItem) { Header = "|"; } }
    public class MiMenuSeparator : MiRibbonItem { public MiMenuSeparator(MiUiDummyVI viewItem) : base(viewItem) { Header = "—"; } }
    public class MiTextBlock : MiRibbonItem { public MiTextBlock(MiUiDummyVI viewItem) : base(viewItem) { } }
}
