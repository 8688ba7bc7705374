// Stand-in for Fluent.Ribbon's RibbonWindow, Ribbon, RibbonTabItem and RibbonControlSize: a plain
// window and a tab strip (one tab's content shown at a time, or none while collapsed).
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace Fluent
{
    public class RibbonWindow : Window
    {
    }

    public enum RibbonControlSize
    {
        Small,
        Middle,
        Large
    }

    public class RibbonTabItem : TabItem
    {
    }

    public class Ribbon : Control
    {
        private readonly TabControl _tabControl = new TabControl();

        public static readonly DependencyProperty SelectedTabIndexProperty = DependencyProperty.Register(
            "SelectedTabIndex", typeof(int), typeof(Ribbon), new PropertyMetadata(-1, (d, e) => ((Ribbon)d)._tabControl.SelectedIndex = (int)e.NewValue));

        public static readonly DependencyProperty IsCollapsedProperty = DependencyProperty.Register(
            "IsCollapsed", typeof(bool), typeof(Ribbon), new PropertyMetadata(false, (d, e) => ((Ribbon)d).OnIsCollapsedChanged(e)));

        public Ribbon()
        {
            _tabControl.ItemsSource = Tabs;
            _tabControl.SelectionChanged += (s, e) => SelectedTabIndex = _tabControl.SelectedIndex;
            AddVisualChild(_tabControl);
        }

        public event DependencyPropertyChangedEventHandler IsCollapsedChanged;

        public ObservableCollection<RibbonTabItem> Tabs { get; } = new ObservableCollection<RibbonTabItem>();

        public int SelectedTabIndex
        {
            get => (int)GetValue(SelectedTabIndexProperty);
            set => SetValue(SelectedTabIndexProperty, value);
        }

        public bool IsCollapsed
        {
            get => (bool)GetValue(IsCollapsedProperty);
            set => SetValue(IsCollapsedProperty, value);
        }

        private void OnIsCollapsedChanged(DependencyPropertyChangedEventArgs e)
        {
            _tabControl.Visibility = (bool)e.NewValue ? Visibility.Collapsed : Visibility.Visible;
            IsCollapsedChanged?.Invoke(this, e);
        }

        protected override int VisualChildrenCount => 1;

        protected override System.Windows.Media.Visual GetVisualChild(int index) => _tabControl;

        protected override Size MeasureOverride(Size constraint)
        {
            _tabControl.Measure(constraint);
            return _tabControl.DesiredSize;
        }

        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            _tabControl.Arrange(new Rect(arrangeBounds));
            return arrangeBounds;
        }
    }
}
