// Stand-in for MapInfo Pro's .NET API (MapInfo.Types.dll, namespace MapInfo.Events): the host's events for an add-in.
using System;
using MapInfo.Types;

namespace MapInfo.Events
{
    public interface IMapInfoEvents
    {
        event EventHandler<MapInfoProExitingEventArgs> MapInfoProExiting;
        event EventHandler<WorkSpaceEventArgs> WorkspacesOpened;
        event EventHandler<TableEventArgs> TableOpened;
        event EventHandler<TableEventArgs> TableClosed;
        event EventHandler<SelectionChangedEventArgs> SelectionChanged;
        event EventHandler<LayerEventArgs> LayerUpdated;
        event EventHandler<IWindowInfo> FrontWindowChanged;
        event EventHandler CloseAllExecuted;
        event EventHandler<ProgramsChangedEventArgs> ProgramsChanged;
        event EventHandler<IWindowInfo> PreviewWindowClosing;
        event EventHandler<IWindowInfo> WindowCreated;
        event EventHandler<IMapInfoControl> HelpExecuted;
    }

    public static class MapInfoEvents
    {
        /// <summary>The host's events for the given MapBasic application; the stand-in host hands out its own.</summary>
        public static IMapInfoEvents InitializeEvents(IMapInfoPro mapInfoApplication, IMapBasicApplication mapBasicApplication)
        {
            return (mapInfoApplication as IMapInfoEventSource)?.Events;
        }
    }

    /// <summary>A host that raises the events (the stand-in host does).</summary>
    public interface IMapInfoEventSource
    {
        IMapInfoEvents Events { get; }
    }
}
