/*
 * View model for one node of a WPF tree that supports lazy loading. A node created with
 * lazyLoadChildren gets a placeholder child, and expanding the node swaps the placeholder for real
 * children from LoadChildren, which subclasses override. Expanding a node also expands every
 * ancestor through Parent. Selection and background changes raise SaveChanges for listeners. A
 * static attached property, set on TreeViewItem controls, scrolls an item into view when it
 * becomes selected.
 */
using CynoDor.SharedUI.Contracts;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace CynoDor.SharedUI.ViewModel
{
    public class TreeViewItemViewModel : ViewModelBase, ITreeViewNode
    {
        #region Fields

        /// <summary>
        /// True only for placeholder nodes made by the private constructor.
        /// </summary>
        bool _isDummy;
        ObservableCollection<TreeViewItemViewModel> _children;
        bool _isExpanded;
        bool _isSelected;
        bool _isEditable;
        bool _isVisible = true;
        /// <summary>
        /// Both constructors set this to true; _isVisible starts true through its initializer.
        /// </summary>
        bool _isEnabled;
        bool _isInEditMode;
        SolidColorBrush _borderBrush;
        TreeViewItemViewModel _parent;

        #endregion

        #region Events

        public delegate void SaveChangesEventHandler();

        /// <summary>
        /// Raised after IsSelected or Background actually changes, following the property
        /// notification.
        /// </summary>
        public event SaveChangesEventHandler SaveChanges;

        #endregion

        #region Constructors

        /// <summary>
        /// Placeholder constructor: it leaves Children and Parent null and does not subscribe to
        /// PropertyChanged.
        /// </summary>
        private TreeViewItemViewModel()
        {
            IsDummy = true;
            IsEnabled = true;
        }

        /// <summary>
        /// With lazyLoadChildren false, Children starts empty and expansion never calls
        /// LoadChildren, because HasDummyChild stays false unless a placeholder is added.
        /// </summary>
        protected TreeViewItemViewModel(TreeViewItemViewModel parent, bool lazyLoadChildren)
        {
            IsDummy = false;
            IsEnabled = true;
            Parent = parent;
            Children = new ObservableCollection<TreeViewItemViewModel>();

            if (lazyLoadChildren)
            {
                Children.Add(DummyChild);
            }

            PropertyChanged += TreeViewItemViewModel_PropertyChanged;
        }

        #endregion

        #region Properties

        public bool IsDummy
        {
            get => _isDummy; set
            {
                if (_isDummy == value)
                {
                    return;
                }

                _isDummy = value;
                RaisePropertyChanged(nameof(IsDummy));
            }
        }

        public ObservableCollection<TreeViewItemViewModel> Children
        {
            get => _children; set
            {
                if (Equals(Children, value))
                {
                    return;
                }

                _children = value;
                // Also notifies under the qualified name of the explicit interface member. It
                // refreshes HasDummyChild because that value is computed from Children. Calling
                // Add or Clear on the collection itself raises neither notification.
                RaisePropertyChanged("CynoDor.SharedUI.Contracts.ITreeViewNode.Children");
                RaisePropertyChanged(nameof(HasDummyChild));
                RaisePropertyChanged(nameof(Children));
            }
        }

        /// <summary>
        /// Creates a new placeholder on each read, so nodes never share a placeholder.
        /// </summary>
        private TreeViewItemViewModel DummyChild => new TreeViewItemViewModel();

        /// <summary>
        /// Builds a fresh list copy on each call; a null Children, as on a placeholder, yields an
        /// empty list.
        /// </summary>
        List<ITreeViewNode> ITreeViewNode.Children => Children?.Select(c => (c as ITreeViewNode)).ToList() ?? new List<ITreeViewNode>();

        /// <summary>
        /// It indicates whether this node still holds the placeholder child used for lazy loading
        /// </summary>
        public bool HasDummyChild
        {
            get
            {
                if (Children != null && Children.Count > 0)
                {
                    // Any placeholder in the collection counts, not only the first child.
                    return Children.FirstOrDefault(c => c.IsDummy) != null;
                }

                return false;
            }
        }

        /// <summary>
        /// Setting true runs the upward expansion and the lazy load even when the value did not
        /// change; setting false collapses only this node.
        /// </summary>
        public virtual bool IsExpanded
        {
            get => _isExpanded;
            set
            {
                if (value != _isExpanded)
                {
                    _isExpanded = value;

                    RaisePropertyChanged(nameof(IsExpanded));
                }

                // Expand all the way up to the root.
                if (_isExpanded && Parent != null)
                {
                    // Each parent's setter expands its own parent in turn, so a node three levels
                    // below the root expands all three ancestors before its own children load.
                    Parent.IsExpanded = true;
                }

                // Lazy load the child items, if necessary.
                if (_isExpanded && HasDummyChild)
                {
                    // Clearing first removes the placeholder, so HasDummyChild turns false and
                    // later expansions do not call LoadChildren again unless it adds a new
                    // placeholder.
                    Children.Clear();
                    LoadChildren();
                }
            }
        }

        /// <summary>
        /// Nullable, but IsChecked reads null as false.
        /// </summary>
        protected bool? _isChecked = false;


        public virtual bool IsChecked
        {
            get { return _isChecked.GetValueOrDefault(); }
            set
            {
                // Raised on every set, also without a change; BaseTreeViewItem reacts to each one.
                _isChecked = value;
                RaisePropertyChanged(nameof(IsChecked));
            }
        }

        /// <summary>
        /// Only a real change notifies and raises SaveChanges.
        /// </summary>
        public virtual bool IsSelected
        {
            get => _isSelected;
            set
            {
                if (value != _isSelected)
                {
                    _isSelected = value;
                    RaisePropertyChanged(nameof(IsSelected));
                    SaveChanges?.Invoke();
                }
            }
        }

        public bool IsEditable
        {
            get => _isEditable; set
            {
                if (_isEditable == value)
                {
                    return;
                }

                _isEditable = value;
                RaisePropertyChanged(nameof(IsEditable));
            }
        }

        public bool IsVisible
        {
            get => _isVisible; set
            {
                if (_isVisible == value)
                {
                    return;
                }

                _isVisible = value;
                RaisePropertyChanged(nameof(IsVisible));
            }
        }

        public bool IsEnabled
        {
            get => _isEnabled; set
            {
                if (_isEnabled == value)
                {
                    return;
                }

                _isEnabled = value;
                RaisePropertyChanged(nameof(IsEnabled));
            }
        }

        public bool IsInEditMode
        {
            get => _isInEditMode; set
            {
                if (_isInEditMode == value)
                {
                    return;
                }

                _isInEditMode = value;
                RaisePropertyChanged(nameof(IsInEditMode));
            }
        }

        private SolidColorBrush _background = new SolidColorBrush(Colors.White);
        /// <summary>
        /// Compared by reference, so assigning a new brush of the same color still notifies and
        /// raises SaveChanges.
        /// </summary>
        public SolidColorBrush Background
        {
            get
            {
                return _background;
            }
            set
            {
                if (value != _background)
                {
                    _background = value;
                    RaisePropertyChanged(nameof(Background));
                    SaveChanges?.Invoke();
                }
            }
        }

        public SolidColorBrush BorderBrush
        {
            get => _borderBrush; set
            {
                if (Equals(_borderBrush, value))
                {
                    return;
                }

                _borderBrush = value;
                RaisePropertyChanged(nameof(BorderBrush));
            }
        }

        /// <summary>
        /// Called from IsExpanded after the placeholder has been cleared; the base version adds
        /// nothing, which leaves the node without children.
        /// </summary>
        protected virtual void LoadChildren()
        {
            // do nothing: can be overridden in the subclasses
        }

        public TreeViewItemViewModel Parent
        {
            get => _parent; set
            {
                if (Equals(_parent, value))
                {
                    return;
                }

                _parent = value;
                // Notifies under both the qualified interface name and Parent, so bindings to
                // either member refresh.
                RaisePropertyChanged("CynoDor.SharedUI.Contracts.ITreeViewNode.Parent");
                RaisePropertyChanged(nameof(Parent));
            }
        }

        ITreeViewNode ITreeViewNode.Parent => Parent;
        #endregion

        private void TreeViewItemViewModel_PropertyChanged(
            object sender,
            PropertyChangedEventArgs e)
        {
        }

        #region BringIntoViewWhenSelected

        /// <summary>
        /// An attached property registered on this class but meant for TreeViewItem; its change
        /// callback subscribes or unsubscribes that item's Selected event.
        /// </summary>
        public static readonly DependencyProperty IsBroughtIntoViewWhenSelectedProperty =
                DependencyProperty.RegisterAttached(
                    "IsBroughtIntoViewWhenSelected",
                    typeof(bool),
                    typeof(TreeViewItemViewModel),
                    new UIPropertyMetadata(false, IsBroughtIntoViewWhenSelectedChanged));

        public static bool GetIsBroughtIntoViewWhenSelected(TreeViewItem treeViewItem)
        {
            return Convert.ToBoolean(treeViewItem.GetValue(IsBroughtIntoViewWhenSelectedProperty));
        }

        public static void SetIsBroughtIntoViewWhenSelected(TreeViewItem treeViewItem, bool value)
        {
            treeViewItem.SetValue(IsBroughtIntoViewWhenSelectedProperty, value);
        }


        /// <summary>
        /// Ignores targets that are not TreeViewItem and values that are not bool. WPF calls this
        /// only on an actual change, so setting true twice does not add a second handler.
        /// </summary>
        static void IsBroughtIntoViewWhenSelectedChanged(DependencyObject depObj, DependencyPropertyChangedEventArgs e)
        {
            if (!(depObj is TreeViewItem item))
            {
                return;
            }

            if (!(e.NewValue is bool))
            {
                return;
            }

            if (Convert.ToBoolean(e.NewValue))
            {
                item.Selected += TreeViewItemSelected;
            }

            else
            {
                item.Selected -= TreeViewItemSelected;
            }
        }

        static void TreeViewItemSelected(object sender, RoutedEventArgs e)

        {
            // Only react to the Selected event raised by the TreeViewItem
            // whose IsSelected property was modified.  Ignore all ancestors
            // who are merely reporting that a descendant's Selected fired.
            if (!Equals(sender, e.OriginalSource))
            {
                return;
            }

            // BringIntoView asks the enclosing scrolling container to scroll the item into view.
            if (e.OriginalSource is TreeViewItem treeViewItem)
            {
                treeViewItem.BringIntoView();
            }
        }
        #endregion // BringIntoViewWhenSelected
    }
}
