/*
 * Code-behind for the data-group switcher panel: it builds a GroupSwitcherViewModel from the
 * application and the add-in, uses it as DataContext, and forwards the apply button to the view
 * model's ApplyChanges.
 */
using System.Windows;
using System.Windows.Controls;
using CynoDor.AddIn.ViewModels;
using CynoDor.AddIn.Views;
using CynoDor.Extensions;
using MapInfo.Types;

namespace CynoDor.AddIn.Views
{
    public partial class GroupSwitcherView
    {
        public const string Name = "GroupSwitcher";
        public string DisplayName => "Datengruppen";
        public GroupSwitcherViewModel ViewModel { get; set; }

        public GroupSwitcherView(IMapInfoPro mapInfoApplication, CynoDorAddIn addIn)
        {
             // The property has a public setter, but replacing ViewModel later does not update
             // DataContext, which keeps this first instance.
             ViewModel = new GroupSwitcherViewModel(mapInfoApplication, addIn);
            DataContext = ViewModel;
            InitializeComponent();
         }

        private void ApplyChanges_Click(object sender, RoutedEventArgs e) => ViewModel.ApplyChanges();


       
    }
}
