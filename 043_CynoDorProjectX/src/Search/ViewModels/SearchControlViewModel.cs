/*
 * Builds and drives a configurable database search panel. The search inputs, a tabbed set of
 * result tables and an engine that turns the inputs into queries are all created from one
 * SearchConfig. InitSearch must run first, on the UI thread, with SearchConfig already set: it
 * creates the engine, builds the WPF controls and picks the first result table as the active tab.
 * Each search column view model shares that engine and raises Search, which reruns the query for
 * the active tab only. Tab changes, selection counts and engine changes feed back into the map and
 * file card button states and the stored last query.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using Caliburn.Micro;
using CynoDor.Contracts.Gis;
using CynoDor.Developer;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.Management.Shared.Extensions;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.Search.Controls;
using CynoDor.ProjectX.Search.Engine;
using CynoDor.ProjectX.Search.Views;
using CynoDor.Project2;
using CynoDor.Shared;
using CynoDor.SharedUI.Layout;
using CynoDor.SharedUI.Windows.TaskDialog;

namespace CynoDor.ProjectX.Search.ViewModels
{
    public class SearchControlViewModel : ViewAware, IDisposable
    {
        /// <summary>
        /// Raised to ask the hosting view to minimize or close around the map and file card
        /// actions; nothing is raised when no handler is attached.
        /// </summary>
        public event RequestViewStateEventHandler RequestViewState;

        private UIElement _searchColumnsContainer;
        private UIElement _searchResultContainer;
        private bool _canShowFileCard;
        private bool _canShowInMap;
        private bool _showInMapVisible;
        /// <summary>
        /// Starts at the static defaults; CreateControls and the layout config overwrite these
        /// during InitSearch.
        /// </summary>
        private double _computedWidth = DefaultWidth;
        private double _computedHeight = DefaultHeight;
        /// <summary>
        /// Query text of the most recent search, shared across tabs; ClearResults resets it to an
        /// empty string so a tab switch does not rerun a search.
        /// </summary>
        private string _lastQuery;
        private SearchEngine _searchEngine;
        private string _searchName;
        private SearchConfig _searchConfig;
        private Table _resultTable;
        private ResultTableControlViewModel _resultTabVm;
        private List<SearchColumnControlViewModel> _searchColumnVms;
        private ObservableCollection<ResultTableControlViewModel> _resultTabControlVms;

        /// <summary>
        /// Per-group width: CreateControls multiplies it by the number of search groups, so three
        /// table groups give 900.
        /// </summary>
        private static double DefaultWidth = 300;
        private static double DefaultHeight = 550;

        public UIElement SearchColumnsContainer
        {
            get => _searchColumnsContainer;
            set
            {
                if (Equals(_searchColumnsContainer, value))
                    return;
                _searchColumnsContainer = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SearchColumnsContainer)));
            }
        }

        public UIElement SearchResultContainer
        {
            get => _searchResultContainer;
            set
            {
                if (Equals(_searchResultContainer, value))
                    return;
                _searchResultContainer = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SearchResultContainer)));
            }
        }

        public bool CanShowFileCard
        {
            get => _canShowFileCard;
            set
            {
                if (_canShowFileCard == value)
                    return;
                _canShowFileCard = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(CanShowFileCard)));
            }
        }

        public bool CanShowInMap
        {
            get => _canShowInMap;
            set
            {
                if (_canShowInMap == value)
                    return;
                _canShowInMap = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(CanShowInMap)));
            }
        }

        public bool ShowInMapVisible
        {
            get => _showInMapVisible;
            set
            {
                if (_showInMapVisible == value)
                    return;
                _showInMapVisible = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ShowInMapVisible)));
            }
        }

        public double ComputedWidth
        {
            get => _computedWidth;
            set
            {
                if (_computedWidth == value)
                    return;
                _computedWidth = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ComputedWidth)));
            }
        }

        public double ComputedHeight
        {
            get => _computedHeight;
            set
            {
                if (_computedHeight == value)
                    return;
                _computedHeight = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ComputedHeight)));
            }
        }

        private string LastQuery
        {
            get => _lastQuery;
            set
            {
                if (_lastQuery == value)
                    return;
                _lastQuery = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(LastQuery)));
            }
        }

        private SearchEngine SearchEngine
        {
            get => _searchEngine;
            set
            {
                if (Equals(_searchEngine, value))
                    return;
                _searchEngine = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SearchEngine)));
            }
        }

        public string SearchName
        {
            get => _searchName;
            set
            {
                if (_searchName == value)
                    return;
                _searchName = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SearchName)));
            }
        }

        /// <summary>
        /// Also raises change notifications for CloseOnShowInMap and CloseOnFilecard, since both
        /// are read from the config.
        /// </summary>
        public SearchConfig SearchConfig
        {
            get => _searchConfig;
            set
            {
                if (Equals(_searchConfig, value))
                    return;
                _searchConfig = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(CloseOnShowInMap)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(CloseOnFilecard)));
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SearchConfig)));
            }
        }

        private Table ResultTable
        {
            get => _resultTable;
            set
            {
                if (Equals(_resultTable, value))
                    return;
                _resultTable = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ResultTable)));
            }
        }

        private ResultTableControlViewModel ResultTabVM
        {
            get => _resultTabVm;
            set
            {
                if (Equals(_resultTabVm, value))
                    return;
                _resultTabVm = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ResultTabVM)));
            }
        }

        public List<SearchColumnControlViewModel> SearchColumnVMs
        {
            get => _searchColumnVms;
            set
            {
                if (Equals(_searchColumnVms, value))
                    return;
                _searchColumnVms = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(SearchColumnVMs)));
            }
        }

        public ObservableCollection<ResultTableControlViewModel> ResultTabControlVMs
        {
            get => _resultTabControlVms;
            set
            {
                if (Equals(_resultTabControlVms, value))
                    return;
                _resultTabControlVms = value;
                OnPropertyChanged(new PropertyChangedEventArgs(nameof(ResultTabControlVMs)));
            }
        }


        /// <summary>
        /// Missing advanced flags fall back to different defaults: show-in-map keeps the window
        /// open (false), while the file card closes it (true).
        /// </summary>
        private bool CloseOnShowInMap => SearchConfig.Advanced.CloseOnShowInMap ?? false;
        private bool CloseOnFilecard => SearchConfig.Advanced.CloseOnFilecard ?? true;

        /// <summary>
        /// InitSearch is queued on the current synchronization context. Its bool result is ignored,
        /// and the continuation does nothing on the UI context.
        /// </summary>
        public void InitSearchAsync()
        {
            // The scheduler comes from the current synchronization context, so this must be called
            // from a thread that has one (the UI thread); there InitSearch can safely create WPF
            // controls.
            Task.Factory.StartNew(InitSearch, CancellationToken.None, TaskCreationOptions.None, TaskScheduler.FromCurrentSynchronizationContext()).ContinueWith((task) =>
            {
                // do nothing
            }, CancellationToken.None, TaskContinuationOptions.None, TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// Returns false after showing a message box when the config, its search tables or its
        /// result tables are missing, or when the first result table has no database path.
        /// </summary>
        public bool InitSearch()
        {
            ApplicationInfo.GetInfo.Debug.Write($"BEGIN SearchID: {SearchConfig}", "SearchControlVM InitSearch start");
            // Wenn Config nicht vorhanden, dann abbrechen
            if (SearchConfig == null)
            {
                Helper.MessageBoxOk("Suche nicht gefunden! Es wurden keine Suchkonfiguration übergeben", TaskDialogIcon.Error);
                return false;
            }

            // Wenn keine Suchspalten definiert, dann abbrechen
            if (SearchConfig.Tables.Count == 0)
            {
                Helper.MessageBoxOk("Es wurden keine Suchspalten definiert!", TaskDialogIcon.Error);
                return false;
            }

            // Wenn keine Resultate-Tabellen vorhanden > abbrechen
            if (SearchConfig.ResultTables.Count == 0)
            {
                Helper.MessageBoxOk("Es wurden keine Ergebnisspalten definiert!", TaskDialogIcon.Error);
                return false;
            }

            SearchName = SearchConfig.Name;

            try
            {
                // The engine is created before CreateControls because every search column view
                // model receives this same instance.
                SearchEngine = new SearchEngine(SearchConfig);
                // =============================================
                //  Controls Suchspalten und Ergebnistabelle erstellen
                // =============================================
                CreateControls(SearchConfig);
                // FirstOrDefault cannot yield null here because the ResultTables count was checked
                // above; this makes the first result tab the active one without starting a search.
                SetResultTable(SearchConfig.ResultTables.FirstOrDefault().Id);
                if (ResultTable.DatabasePath.IsNull())
                {
                    Helper.MessageBoxOk("Alle Tabellen müssen Datenbanktabellen sein!", TaskDialogIcon.Error);
                    return false;
                }

                // =============================================
                //  Suche/SuchengINE                                
                // =============================================
                SearchEngine.Database = DatabaseInfo.GetDb(ResultTable.DatabasePath);
                // The engine gets the database and type of the active result table only, so it
                // queries whichever tab was active at init.
                SearchEngine.DatabaseType = ResultTable.Type();
                // When the engine reports a change, all results are cleared through
                // SearchChangedHandler.
                SearchEngine.SearchChanged += SearchChangedHandler;

                // Layout sizes override the width computed in CreateControls only when they are
                // greater than zero; a missing or zero value keeps the computed or default size.
                if (SearchConfig.Layout.Width > 0)
                    ComputedWidth = SearchConfig.Layout.Width.GetValueOrDefault();

                if (SearchConfig.Layout.Height > 0)
                    ComputedHeight = SearchConfig.Layout.Height.GetValueOrDefault();
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }

            ApplicationInfo.GetInfo.Debug.Write("END", "SearchControlVM");
            return true;
        }

        private Grid GetNewGridControl()
        {
            var grid = new Grid { VerticalAlignment = System.Windows.VerticalAlignment.Stretch };
            return grid;
        }

        /// <summary>
        /// Fills SearchColumnsContainer with a scrollable row of search groups and
        /// SearchResultContainer with one tab per result table, and resets SearchColumnVMs and
        /// ResultTabControlVMs.
        /// </summary>
        private void CreateControls(SearchConfig searchCfg)
        {
            var Container = new AutoGrid
            {
                LayoutMode = AutoGridLayoutMode.ColumnsFixed,
                ColumnSpacing = 10,
                ColumnWidth = new GridLength(1, GridUnitType.Star)
            };
            SearchColumnVMs = new List<SearchColumnControlViewModel>();

            // Suchspalten erstellen
            switch (searchCfg.Layout.LayoutType)
            {
                // MultiColumn merges the columns of all tables into one untitled group, so the
                // computed width becomes one DefaultWidth.
                case SearchLayoutType.MultiColumn:
                    var allColumns = new List<SearchColumn>();
                    foreach (var table in SearchConfig.Tables)
                    {
                        allColumns.AddRange(table.SearchColumns);
                    }
                    Container.Children.Add(GetSearchGroup(allColumns, null));
                    break;
                default:
                    foreach (var table in SearchConfig.Tables)
                    {
                        // A table gets a header when it asks for one or when there are several
                        // tables; a single table with LabelVisible false gets a null header.
                        Container.Children.Add(GetSearchGroup(table.SearchColumns, (table.LabelVisible || SearchConfig.Tables.Count > 1) ? table.Label : null));
                    }
                    break;;
            }

            var searchScrollBox = new ScrollViewer
            {
                VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
                Content = Container
            };
            SearchColumnsContainer = searchScrollBox;

            // Tabs erstellen
            ResultTabControlVMs = new ObservableCollection<ResultTableControlViewModel>();
            var tabControl = new TabControl
            {
                VerticalAlignment = VerticalAlignment.Stretch,
                HorizontalAlignment = HorizontalAlignment.Stretch
            };

            var searchResultGrid = GetNewGridControl();
            searchResultGrid.Children.Add(tabControl);

            foreach (var rt in searchCfg.ResultTables)
            {
                // The tag carries the result table id as a string. SelectedTabChangedHandler
                // parses it back into a Guid to find the matching view model.
                var resultControl = new ResultTableControlView { Tag = rt.Id.ToString() };
                // The last argument tells each tab view model whether more than one result table
                // exists.
                var viewmodel = new ResultTableControlViewModel(resultControl, rt,
                    searchCfg.ResultTables.Count > 1);
                ResultTabControlVMs.Add(viewmodel);
                tabControl.Items.Add(resultControl);
            }

            // Subscribed after all tabs are added, so filling the tab control does not reach the
            // handler.
            tabControl.SelectionChanged += SelectedTabChangedHandler;

            SearchResultContainer = searchResultGrid;

            // Example: the default layout with two search tables gives 2 × 300 = 600.
            ComputedWidth = Container.Children.Count * DefaultWidth;
        }

        /// <summary>
        /// Wraps the given columns in a titled TileBox; a null title leaves the header empty.
        /// </summary>
        private UIElement GetSearchGroup(IEnumerable<SearchColumn> columns, String title)
        {
            var container = new AutoGrid
            {
                LayoutMode = AutoGridLayoutMode.RowsFixed,
                RowSpacing = 4,
                ColumnSpacing = 5,
                AutoPlacement = true,
                VerticalAlignment = System.Windows.VerticalAlignment.Stretch,
                ColumnWidth = new GridLength(1, GridUnitType.Star)
            };

            foreach (var column in columns)
            {
                container.Children.Add(CreateSearchColumnControlView(column));
            }

            // Makes the grid a shared size scope so that SharedSizeGroup columns inside the child
            // column views can line up across rows.
            Grid.SetIsSharedSizeScope(container, true);

            // Titel, wenn es mehrere Suchtabellen gibt
            var titlebox = new TileBox
            {
                Header = title,
                Content = container
            };

            return titlebox;
        }

        /// <summary>
        /// Registers the column view model in SearchColumnVMs (needed later by ClearTerms and
        /// Dispose) and routes its Search event to SearchAsync.
        /// </summary>
        private SearchColumnControlView CreateSearchColumnControlView(SearchColumn column)
        {
            var view = new SearchColumnControlView();
            var viewmodel = new SearchColumnControlViewModel(SearchEngine, column);
            view.DataContext = viewmodel;
            viewmodel.Search += SearchAsync;
            SearchColumnVMs.Add(viewmodel);

            return view;
        }

        /// <summary>
        /// async void so it can serve as an event handler; Search runs on a thread pool thread, and
        /// errors are shown instead of propagated.
        /// </summary>
        public async void SearchAsync(bool ifAnySearchTerm = false)
        {
            try
            {
                await Task.Run(() => Search(ifAnySearchTerm));
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }
        }

        /// <summary>
        /// Builds the query for the active tab and runs it only when it differs from that tab's
        /// last query, so repeated triggers with unchanged terms do not hit the database.
        /// </summary>
        public void Search(bool ifAnySearchTerm = false)
        {
            try
            {
                // With ifAnySearchTerm set, a call with no entered terms returns without touching
                // the results.
                if (ifAnySearchTerm && !SearchEngine.HasSearchTerms) return;

                LastQuery = SearchEngine.GetSearchQuery(ResultTabVM.ResultTable);

                if (ResultTabVM.LastQuery.IsEqual(LastQuery, true)) return;

                // IsLoading brackets the blocking database call so the tab can show a busy state
                // while GetSearchResult runs.
                ResultTabVM.IsLoading = true;
                ResultTabVM.SearchDataTable = SearchEngine.GetSearchResult(LastQuery);
                // Stored on the tab so the next identical query for this tab is skipped above.
                ResultTabVM.LastQuery = LastQuery;
                ResultTabVM.IsLoading = false;
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }
        }

        /// <summary>
        /// Empties every search term first, then every tab's results and the shared LastQuery.
        /// </summary>
        public void ClearSearch()
        {
            try
            {
                ClearTerms();
                ClearResults();
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }
        }

        /// <summary>
        /// Makes the tab with tableId the active one, moves the SelectedCountChanged subscription
        /// to it and reloads table metadata; with search true it reruns the last query for the new
        /// tab.
        /// </summary>
        private void SetResultTable(Guid tableId, bool search = false)
        {
            // Für bestehende Tab-Iteme die Events löschen
            if (ResultTabVM != null) ResultTabVM.SelectedCountChanged -= SelectedCountChangedHandler;

            // aktuelles ResultVM suchen
            ResultTabVM = ResultTabControlVMs.FirstOrDefault(rt => rt.ResultTable.Id == tableId);
            // Both buttons take the tab's CanShow value; an unknown table id leaves ResultTabVM
            // null and disables both.
            CanShowInMap = CanShowFileCard = ResultTabVM?.CanShow.ConvertTo(false) ?? false;

            // Für neues ResultVM die Events hinzufügen
            if (ResultTabVM != null) ResultTabVM.SelectedCountChanged += SelectedCountChangedHandler;

            // Tabelle Info holen
            ResultTable = Globals.AppInfo.ProjektManagementDataStoreBL.GetTable(tableId);
            // The database path reference is loaded here because InitSearch reads DatabasePath
            // right after this call.
            ResultTable.DatabasePathReference.LazyLoad();
            // Wird für show in Karte benötigt
            ShowInMapVisible = ResultTable.IsMappable();
            // Only reruns when a query has already been made; the query is rebuilt for the new
            // tab's table inside Search.
            if (search && LastQuery.IsNotEmpty()) SearchAsync();
        }

        public void ShowInMap()
        {
            try
            {
                // When no selection can be built from the active tab, nothing is shown and the
                // window stays as it is.
                if (!SearchEngine.CreateSelection(ResultTabVM, IGis.TableType.MapInfo)) return;
                var cornerFactor = ResultTable.GetTableMetaDataValue(TableMetaDataKey.CornerRadiusFactor, false).ConvertTo<double>();

                // The window is minimized before the map selection is shown and closed afterwards,
                // only when CloseOnShowInMap is set.
                if (CloseOnShowInMap) RequestViewState?.Invoke(ViewStateType.Minimize);

                Globals.InfoDev.AppGis.ShowSelection("", cornerFactor);

                if (CloseOnShowInMap) RequestViewState?.Invoke(ViewStateType.Close);
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }
        }

        public void ShowFileCard()
        {
            try
            {
                // The selection uses the active result table's type, unlike ShowInMap, which uses
                // the MapInfo table type.
                if (!SearchEngine.CreateSelection(ResultTabVM, ResultTable.Type())) return;
                // Same minimize, show, close order as ShowInMap, but driven by CloseOnFilecard,
                // which defaults to true.
                if (CloseOnFilecard) RequestViewState?.Invoke(ViewStateType.Minimize);

                new Developer2.EntryPoints().ShowAutoKartei();

                if (CloseOnFilecard) RequestViewState?.Invoke(ViewStateType.Close);
            }
            catch (Exception e)
            {
                Globals.InfoDev.Message.Show(e);
            }
        }

        private void ClearTerms()
        {
            foreach (var vm in SearchColumnVMs)
            {
                vm.ClearSearchTerm();
            }
        }

        private void ClearResults()
        {
            foreach (var vm in ResultTabControlVMs)
            {
                vm.ClearResults();
            }
            LastQuery = "";
        }

        /// <summary>
        /// Enables both actions exactly when at least one row is selected; a count of zero disables
        /// them.
        /// </summary>
        private void SelectedCountChangedHandler(int count)
        {
            CanShowFileCard = CanShowInMap = count > 0;
        }

        /// <summary>
        /// Reacts to tab changes, turning the tab's tag back into a result table id and activating
        /// it with a rerun of the last query.
        /// </summary>
        private void SelectedTabChangedHandler(object sender, SelectionChangedEventArgs e)
        {
            // SelectionChanged is a routed event, so selection changes from nested selectors
            // inside a tab bubble up here; only events from the tab control itself are handled.
            if (!(e.Source is TabControl))
            {
                return;
            }

            var tabc = sender as TabControl;
            if (tabc?.SelectedItem == null) return;
            var selecteditem = tabc.SelectedItem as TabItem;
            var tag = new Guid(selecteditem?.Tag?.ConvertTo<string>());

            // An empty Guid is ignored so that no table lookup is made for it.
            if (tag.IsNull() || tag.Equals(Guid.Empty)) return;
            
            SetResultTable(tag, true);
        }

        /// <summary>
        /// Runs when the engine raises SearchChanged; clearing LastQuery also stops SetResultTable
        /// from re-searching on the next tab switch.
        /// </summary>
        private void SearchChangedHandler()
        {
            ClearResults();
        }

        /// <summary>
        /// Drops the view containers and engine reference, then disposes every search column and
        /// result tab view model created by CreateControls.
        /// </summary>
        public void Dispose()
        {
            SearchColumnsContainer = null;
            SearchResultContainer = null;
            SearchEngine = null;
            foreach (var vm in SearchColumnVMs)
            {
                vm.Dispose();
            }

            foreach (var vm in ResultTabControlVMs)
            {
                vm.Dispose();
            }
        }
    }
}
