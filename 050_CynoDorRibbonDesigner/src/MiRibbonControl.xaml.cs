/*
 * Wraps a Fluent ribbon bar that previews a ribbon model. It keeps three dependency properties
 * (selected item, ribbon model, collapsed state) in step with a lazily created view model and with
 * the ribbon bar. Values set through bindings are pushed into the view model, and view model
 * notifications are written back to the properties. Selecting an item brings its tab to the front,
 * and Refresh rebuilds all tabs from the current model.
 */
using System.Windows;
using System.Windows.Controls;
using Fluent;

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Interaction logic for MiRibbonControl.xaml
    /// </summary>
    public partial class MiRibbonControl : UserControl
    {
        /// <summary>
        /// Each callback forwards to an instance method of the control whose value changed; WPF
        /// skips the callback when the new value equals the old one, which keeps the two-way sync
        /// with the view model from looping.
        /// </summary>
        public static DependencyProperty SelectedVIProperty = DependencyProperty.Register("SelectedVI", typeof(MiUiBaseVI), typeof(MiRibbonControl), new PropertyMetadata((object)null, SelectedVIPropertyChanged));
        public static DependencyProperty RibbonBarVIProperty = DependencyProperty.Register("RibbonBarVI", typeof(MiRibbonBarVI), typeof(MiRibbonControl), new PropertyMetadata((object)null, RibbonBarVIPropertyChanged));
        public static DependencyProperty IsCollapsedProperty = DependencyProperty.Register("IsCollapsed", typeof(bool), typeof(MiRibbonControl), new PropertyMetadata(false, IsCollapsedPropertyChanged));

        private Window _windowOwner;
        public MiRibbonControl()
        {
            InitializeComponent();
            // Reading ViewModel here creates it before WindowOwner can be set, so it starts with a
            // null owner and gets the real one later through the WindowOwner setter.
            CntUserControlGrid.DataContext = ViewModel;
            CntRibbonBar.IsCollapsedChanged += CntRibbonBar_IsCollapsedChanged;
        }

        public MiUiBaseVI SelectedVI
        {
            get => (MiUiBaseVI)GetValue(SelectedVIProperty);
            set => SetValue(SelectedVIProperty, value);
        }

        private static void SelectedVIPropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            (sender as MiRibbonControl)?.SelectedVI_Changed();
        }

        public MiRibbonBarVI RibbonBarVI
        {
            get => (MiRibbonBarVI)GetValue(RibbonBarVIProperty);
            set => SetValue(RibbonBarVIProperty, value);
        }

        private static void RibbonBarVIPropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            (sender as MiRibbonControl)?.RibbonBarVI_Changed();
        }

        public bool IsCollapsed
        {
            get => (bool)GetValue(IsCollapsedProperty);
            set => SetValue(IsCollapsedProperty, value);
        }

        private static void IsCollapsedPropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            (sender as MiRibbonControl)?.IsCollapsed_Changed();
        }

        public Window WindowOwner
        {
            get => _windowOwner;
            set
            {
                _windowOwner = value;
                ViewModel.WindowOwner = value;
            }
        }

        private MiRibbonControlVM _viewModel;
        public MiRibbonControlVM ViewModel
        {
            get
            {
                if (_viewModel == null)
                {
                    _viewModel = new MiRibbonControlVM(WindowOwner);
                    _viewModel.PropertyChanged += ViewModel_PropertyChanged;
                }
                return _viewModel;
            }
        }

        private void SelectCurrentTab()
        {
            var item = SelectedVI as MiUiChildVI;
            // Climbs parents until it reaches the item whose parent is the ribbon bar; for a
            // button in a group in a tab, the walk goes button, group, tab. Only a tab found there
            // changes the selected tab index.
            while (item != null && !(item.UiParent is MiRibbonBarVI))
            {
                item = item.UiParent as MiUiChildVI;
            }

            if (item is MiRibbonTabVI tabVi)
            {
                CntRibbonBar.SelectedTabIndex = tabVi.Index;
            }
        }

        public void Refresh()
        {
            CntRibbonBar.Tabs.Clear();
            // Tabs are cleared first so that InitControl builds the whole set from the current
            // model.
            CntRibbonBar.Worker.InitControl(RibbonBarVI);
            if (CntRibbonBar.Tabs.Count > 0)
            {
                CntRibbonBar.SelectedTabIndex = 0;
            }
        }

        public void SelectedVI_Changed()
        {
            ViewModel.SelectedVI = SelectedVI;
            SelectCurrentTab();
        }

        public void RibbonBarVI_Changed()
        {
            ViewModel.RibbonBarVI = RibbonBarVI;
            CntRibbonBar.SelectedTabIndex = 0;
        }

        private void ViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "SelectedVI")
            {
                SelectedVI = ViewModel.SelectedVI;
            }

            // The comparison avoids writing back a model the property already holds.
            if (e.PropertyName == "RibbonBarVI" && RibbonBarVI != ViewModel.RibbonBarVI)
            {
                RibbonBarVI = ViewModel.RibbonBarVI;
            }
        }

        private void IsCollapsed_Changed()
        {
            CntRibbonBar.IsCollapsed = IsCollapsed;
        }

        /// <summary>
        /// Any collapse change made by the ribbon itself is reverted to IsCollapsed, so the
        /// dependency property alone decides the collapsed state.
        /// </summary>
        private void CntRibbonBar_IsCollapsedChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (CntRibbonBar.IsCollapsed != IsCollapsed)
            {
                CntRibbonBar.IsCollapsed = IsCollapsed;
            }
        }
    }
}
