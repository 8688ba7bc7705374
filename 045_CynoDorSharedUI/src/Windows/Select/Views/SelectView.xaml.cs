/*
 * A window for choosing one item that creates its own SelectViewModel as DataContext. Items and
 * SelectedItem pass straight through to that view model, so callers can set the list and read the
 * choice from the window itself.
 */
using System.Collections.Generic;
using CynoDor.SharedUI.Windows.Select.ViewModels;
using MahApps.Metro.Controls;

namespace CynoDor.SharedUI.Windows.Select.Views
{
    public partial class SelectView : MetroWindow
    {
        public IEnumerable<object> Items
        {
            // These properties work only while DataContext is still a SelectViewModel.
            get { return ((SelectViewModel) DataContext).Items; }
            set { ((SelectViewModel) DataContext).Items = value; }
        }

        public object SelectedItem
        {
            get { return ((SelectViewModel) DataContext).SelectedItem; }
            set { ((SelectViewModel) DataContext).SelectedItem = value; }
        }

        public SelectView()
        {
            InitializeComponent();

            DataContext = new SelectViewModel {Window = this};
        }
    }
}
