/*
 * Holds what the add-in's view models share: the MapInfo Pro application given at construction,
 * the event source built from it, and the window whose docking settings are exposed. Changes are
 * announced through INotifyPropertyChanged so bound views can refresh.
 */
using System.Collections.Generic;

namespace CynoDor.RibbonSDK.ViewModel
{
    using MapInfo.Events;
    using MapInfo.Types;
    using System.Collections.Generic;
    using System.ComponentModel;

    public class ViewModelBase : INotifyPropertyChanged
    {
        protected IMapInfoEvents MapInfoEvent;
        private readonly IMapInfoPro _mapInfoApplication;
        public IWindowInfo WindowInfo { get; set; }
        public List<KeyValuePair<string, string>> Properties { get; protected set; }
        public IMapInfoPro MapInfoApplication => this._mapInfoApplication;
        private IMapBasicApplication ThisApplication { get; set; }

        /// <summary>
        /// Does nothing when no handler is attached. The name is passed as a string, so it must
        /// match the bound property exactly.
        /// </summary>
        public void RaisePropertyChanged(string prop)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(prop));
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public ViewModelBase(IMapInfoPro mapInfoApplication)
        {
            this._mapInfoApplication = mapInfoApplication;
            // Derived classes attach their handlers to this event source, and the base constructor
            // runs before their constructor bodies, so it already exists when they subscribe.
            this.MapInfoEvent = MapInfoEvents.InitializeEvents(mapInfoApplication, ThisApplication);
        }

        /// <summary>
        /// Builds a new reader on every access, so each value comes from the docking manager at the
        /// time it is read.
        /// </summary>
        public WindowsDockingProperties DockingProperties { get => new WindowsDockingProperties((this.WindowInfo), this.MapInfoApplication); }

        public virtual void UpdatePropertiesForTabbedDocking()
        {
        }
    }
}
