/*
 * Holds the state of a window for picking one item: a title, the items to choose from and the
 * current selection. Each property raises a change notice only when the new value differs from the
 * stored one. The selection decides CanAccept, which gates AcceptCommand, while CancelCommand
 * relies on Cancel and CanCancel from the base view model.
 */
using System.Collections.Generic;
using System.ComponentModel;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.ViewModel;
using CynoDor.SharedUI.Windows.Select.Views;

namespace CynoDor.SharedUI.Windows.Select.ViewModels
{
    public class SelectViewModel : BaseWindowViewModel
    {
        private string _title;
        private IEnumerable<object> _items;
        private object _selectedItem;

        public RelayCommand AcceptCommand { get; private set; }
        public RelayCommand CancelCommand { get; private set; }

        public string Title
        {
            get { return _title; }
            set
            {
                if (string.Equals(_title, value)) { return; }
                _title = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(Title)));
            }
        }

        public IEnumerable<object> Items
        {
            get { return _items; }
            set
            {
                if (Equals(Items, value)) { return; }
                _items = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(Items)));
            }
        }

        public object SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                if (Equals(_selectedItem, value)) { return; }
                _selectedItem = value;
                // CanAccept has no setter, so the selection setter raises its notice. For example,
                // a selection going from null to an item turns CanAccept from false to true.
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(CanAccept)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SelectedItem)));
            }
        }

        public SelectViewModel()
        {
            // Accept and Cancel come from the base class, and Accept runs only while an item is
            // selected.
            AcceptCommand = new RelayCommand(x => Accept(), x => CanAccept);
            CancelCommand = new RelayCommand(x => Cancel(), x => CanCancel());
        }

        public new bool CanAccept 
        { 
            get { return SelectedItem != null; } 
        }
    }
}
