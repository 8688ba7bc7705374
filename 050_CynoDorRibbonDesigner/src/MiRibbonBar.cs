#region using
using System.Windows;
using CynoDor.SharedUI.ViewModel;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// The ribbon preview: a Fluent ribbon filled from the ribbon bar's view items.
    /// </summary>
    public class MiRibbonBar : Fluent.Ribbon
    {
        public MiRibbonBar()
        {
            Worker = new MiWorker(this);
        }

        public MiWorker Worker { get; }
    }

    /// <summary>
    /// Builds the preview controls for the view items (ViewHelper.CreateControl) and puts them
    /// into their parents.
    /// </summary>
    public class MiWorker
    {
        readonly MiRibbonBar _bar;

        public MiWorker(MiRibbonBar bar)
        {
            _bar = bar;
        }

        public void InitControl(MiRibbonBarVI ribbonBarVI)
        {
            if (ribbonBarVI == null)
                return;
            foreach (var tabVI in ribbonBarVI.Children)
            {
                if (ViewHelper.CreateControl(tabVI) is MiRibbonTab tab)
                {
                    tab.Worker = this;
                    _bar.Tabs.Add(tab);
                    InitChildren(tab, tabVI as IMiUiParentVI);
                }
            }
        }

        void InitChildren(IMiRibbonParentControl parent, IMiUiParentVI parentVI)
        {
            if (parentVI == null)
                return;
            foreach (var childVI in parentVI.Children)
            {
                var child = ViewHelper.CreateControl(childVI);
                if (child == null)
                    continue;
                child.RibbonParent = parent;
                if (child is MiRibbonItem item)
                    item.Worker = this;
                parent.RibbonChildren.Add(child);
                if (child is IMiRibbonParentControl childParent)
                    InitChildren(childParent, childVI as IMiUiParentVI);
            }
        }
    }

    /// <summary>
    /// View model of the preview: the ribbon bar shown and the item selected.
    /// </summary>
    public class MiRibbonControlVM : ViewModelBase
    {
        MiUiBaseVI _selectedVI;
        MiRibbonBarVI _ribbonBarVI;

        public MiRibbonControlVM(Window windowOwner)
        {
            WindowOwner = windowOwner;
        }

        public Window WindowOwner { get; set; }

        public MiUiBaseVI SelectedVI
        {
            get => _selectedVI;
            set
            {
                if (_selectedVI == value) return;
                _selectedVI = value;
                RaisePropertyChanged(nameof(SelectedVI));
            }
        }

        public MiRibbonBarVI RibbonBarVI
        {
            get => _ribbonBarVI;
            set
            {
                if (_ribbonBarVI == value) return;
                _ribbonBarVI = value;
                RaisePropertyChanged(nameof(RibbonBarVI));
            }
        }
    }
}
