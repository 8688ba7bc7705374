/*
 * Holds the bindable state of one icon entry in a tree view: its header, key, image and size
 * class. Each setter ignores a value equal to the current one and otherwise raises a change
 * notification, so bindings refresh only on real changes. Setting the icon type also sets the
 * pixel size.
 */
using System;
using CynoDor.SharedUI.ViewModel;
using System.Windows.Media.Imaging;

namespace CynoDor.Icons.IconChooser.ViewModels
{
    public class IconViewModel : TreeViewItemViewModel
    {
        private string _header;
        private string _key;
        private BitmapImage _iconSource;
        private IconType _iconType;
        private int _iconSize;

        public IconViewModel(TreeViewItemViewModel parent) : base(parent, false)
        {
        }

        public string Header
        {
            get { return _header; }
            set
            {
                if (string.Equals(_header, value, StringComparison.Ordinal)) return;
                _header = value;
                RaisePropertyChanged(nameof(Header));
            }
        }

        public string Key
        {
            get { return _key; }
            set
            {
                if (string.Equals(_key, value, StringComparison.Ordinal)) return;
                _key = value;
                RaisePropertyChanged(nameof(Key));
            }
        }

        public BitmapImage IconSource
        {
            get { return _iconSource; }
            set
            {
                if (Equals(_iconSource, value)) return;
                _iconSource = value;
                RaisePropertyChanged(nameof(IconSource));
            }
        }

        public IconType IconType
        {
            get { return _iconType; }
            set
            {
                // The field starts as Undefined, so assigning Undefined returns here and IconSize
                // stays 0 until another type is set.
                if (_iconType == value) return;
                _iconType = value;
                RaisePropertyChanged(nameof(IconType));
                // Small gives 16, while Large, Undefined and None all give 32; the size
                // notification follows the type notification.
                IconSize =  value == IconType.Small ? 16 : 32;
            }
        }

        public int IconSize
        {
            get { return _iconSize; }
            set
            {
                // A size set directly is not carried back to IconType, so the two can differ.
                if (_iconSize == value) return;
                _iconSize = value;
                RaisePropertyChanged(nameof(IconSize));
            }
        }
    }
}
