/*
 * Keeps an observable list of MapInfo Pro windows in step with the application for binding, along
 * with a selected window. The constructor fills the list from the windows already open and then
 * subscribes to two events. Each created window adds an entry, and a window about to close removes
 * the entry with the same window id. When the selection is cleared, it falls back to the first
 * entry.
 */
using System.Collections.Generic;

namespace CynoDor.RibbonSDK.ViewModel
{
    using System.Collections.ObjectModel;
    using MapInfo.Events;
    using MapInfo.Types;

    public class ViewModelMain : ViewModelBase
    {
        /// <summary>
        /// Null means no explicit selection. The getter then picks the first entry and stores it
        /// here.
        /// </summary>
        private Model.MapInfoWindow _selectedMapInfoWindow;
        public ObservableCollection<Model.MapInfoWindow> MapInfoWindows { get; protected set; }
        public Model.MapInfoWindow SelectedMapInfoWindow
        {
            // Falls back to the first listed window when nothing is selected, and to no selection
            // when the list is empty.
            get { return this._selectedMapInfoWindow ?? (this._selectedMapInfoWindow = MapInfoWindows.Count > 0 ? MapInfoWindows[0] : null); }
            set
            {
                this._selectedMapInfoWindow = value;
                RaisePropertyChanged("SelectedMapInfoWindow");
            }
        }

        public ViewModelMain(IMapInfoPro mapInfoApplication)
            : base(mapInfoApplication)
        {
            MapInfoWindows = new ObservableCollection<Model.MapInfoWindow>();
            // Runs before subscribing, so the list starts with the windows already open and later
            // windows arrive through WindowCreated.
            FillMapInfoWindowsCollection();

            InitControls();
            SubscribeToMapInfoEvents();
        }

        protected void InitControls()
        {
        }

        protected void SubscribeToMapInfoEvents()
        {
            MapInfoEvent.WindowCreated += WindowCreatedInMapInfoPro;
            MapInfoEvent.PreviewWindowClosing += PreWindowClosedInMapInfoPro;
        }

        private void PreWindowClosedInMapInfoPro(object sender, IWindowInfo windowInfo)
        {
            // Walks from the end and stops at the first match, so only one entry is removed even
            // if two share an id. An id that is not listed leaves both the list and the selection
            // unchanged.
            for (var i = MapInfoWindows.Count - 1; i >= 0; i--)
            {
                var mapInfoWindow = MapInfoWindows[i];
                if (windowInfo.WindowId != mapInfoWindow.WindowId) continue;
                // Clears the selection after the removal, so a binding that reads it again falls
                // back to the first remaining window instead of keeping the one that is closing.
                MapInfoWindows.Remove(mapInfoWindow);
                SelectedMapInfoWindow = null;
                break;
            }
        }

        private void WindowCreatedInMapInfoPro(object sender, IWindowInfo windowInfo)
        {
            // A null window info adds no entry.
            if (windowInfo == null)
                return;

            var mapInfoWindow = new Model.MapInfoWindow(windowInfo);
            MapInfoWindows.Add(mapInfoWindow);
        }

        /// <summary>
        /// Detaches the same handler methods that SubscribeToMapInfoEvents attached; until this
        /// runs, the handlers keep receiving events.
        /// </summary>
        protected void UnSubscribeToMapInfoEvents()
        {
            MapInfoEvent.WindowCreated -= WindowCreatedInMapInfoPro;
            MapInfoEvent.PreviewWindowClosing -= PreWindowClosedInMapInfoPro;
        }

        private void FillMapInfoWindowsCollection()
        {
            // Each window the application reports at construction becomes one entry, in the order
            // Windows yields them.
            foreach (var windowInfo in MapInfoApplication.Windows)
            {
                var winRec = new Model.MapInfoWindow(windowInfo);
                MapInfoWindows.Add(winRec);
            }
        }
    }
}
