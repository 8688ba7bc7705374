/*
 * A Caliburn.Micro screen that hosts a SearchControlViewModel and relays between it and its
 * window. Assigning a different SearchConfig fires the screen's own PropertyChanged handler, which
 * sets the title to the config's name, hands the config to the child and stores the child's
 * InitSearch result in IsConfigValid. The child's size is copied into ComputedWidth and
 * ComputedHeight whenever the child reports a property change. The child's view-state requests
 * close, hide, minimize or restore the window. Search and ClearSearch forward to the child, and a
 * real close disposes it.
 */
using System;
using System.Linq;
using Caliburn.Micro;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.Project.ManagementData;
using CynoDor.SharedUI;

namespace CynoDor.ProjectX.Search.ViewModels
{
	public class SearchViewModel : Screen
	{
		#region Constructor

		/// <summary>
		/// Help topic and configuration used for non-Alkis searches; Help switches to a separate
		/// pair when the config's first result table belongs to an Alkis group.
		/// </summary>
		private const int HelpId = 90002;
		private const string HelpConfig = "CynoDor_Modul";
		private const string AlkisHelpConfiguration = "CynoDor_ALKIS";
		private const string BaseTitle = "Suche";

		public SearchViewModel()
		{
			Title = BaseTitle;
			SearchControl = new SearchControlViewModel();
			// Copies both sizes on any change of the child, whatever property changed; the setters
			// skip equal values, so only real changes raise notifications.
			SearchControl.PropertyChanged += delegate(object sender, System.ComponentModel.PropertyChangedEventArgs args)
			{
				ComputedWidth = SearchControl.ComputedWidth;
				ComputedHeight = SearchControl.ComputedHeight;
			};
			SearchControl.RequestViewState += SearchControlRequestViewState;
			PropertyChanged += delegate(object sender, System.ComponentModel.PropertyChangedEventArgs args)
			{
				if (args.PropertyName != nameof(SearchConfig)) return;
				SearchConfigChanged();
			};
		}

		/// <summary>
		/// Returns early when the view is not a Window, for example before a view is attached;
		/// values outside the four handled cases are ignored.
		/// </summary>
		private void SearchControlRequestViewState(ViewStateType type)
		{
			var control = GetView() as System.Windows.Window;
			if (control == null) return;

			switch (type)
			{
				case ViewStateType.Close:
					control.Close();
					break;
				case ViewStateType.Hide:
					control.Hide();
					break;
				case ViewStateType.Minimize:
					control.WindowState = System.Windows.WindowState.Minimized;
					break;
				case ViewStateType.Normal:
					control.WindowState = System.Windows.WindowState.Normal;
					break;
			}
		}
		#endregion

		#region Crash-Proceeding

		/// <summary>
		/// Disposes only on a real close; a plain deactivation keeps the child so the screen can be
		/// activated again.
		/// </summary>
		protected override async System.Threading.Tasks.Task OnDeactivateAsync(bool close, System.Threading.CancellationToken cancellationToken)
		{
			await base.OnDeactivateAsync(close, cancellationToken);
			if (!close) return;
			SearchControl.Dispose();
		}
		#endregion

		#region Properties

		private SearchConfig _searchConfig;
		private string _title;
		private SearchControlViewModel _searchControl;
		private double _computedWidth;
		private double _computedHeight;
		private bool _isConfigValid;

		public SearchConfig SearchConfig
		{
			get => _searchConfig;
			set
			{
				if (Equals(_searchConfig, value)) return;
				_searchConfig = value;
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(SearchConfig)));
			}
		}

		public string Title
		{
			get => _title;
			set
			{
				if (string.Equals(_title, value, StringComparison.Ordinal)) return;
				_title = value;
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(Title)));
			}
		}

		public SearchControlViewModel SearchControl
		{
			get => _searchControl;
			set
			{
				if (Equals(_searchControl, value)) return;
				_searchControl = value;
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(SearchControl)));
			}
		}

		public double ComputedWidth
		{
			get => _computedWidth;
			set
			{
				if (_computedWidth == value) return;
				_computedWidth = value;
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ComputedWidth)));
			}
		}

		public double ComputedHeight
		{
			get => _computedHeight;
			set
			{
				if (_computedHeight == value) return;
				_computedHeight = value;
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(ComputedHeight)));
			}
		}

		public bool IsConfigValid
		{
			get => _isConfigValid;
			set
			{
				if (_isConfigValid == value) return;
				_isConfigValid = value;
				OnPropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(IsConfigValid)));
			}
		}
		#endregion

		#region Globals

		public void Search()
		{
			// Starts the child's search without awaiting it, so this method returns before the
			// search finishes.
			SearchControl?.SearchAsync(false);
		}

		public void ClearSearch()
		{
			SearchControl?.ClearSearch();
		}

		public void Help()
		{
      if (IsAlkis()) Globals.InfoDev.ShowHelp(50009, AlkisHelpConfiguration);
      else Globals.InfoDev.ShowHelp(HelpId, HelpConfig);
		}

		/// <summary>
		/// Expects a non-null SearchConfig, because its Name is read first. InitSearch runs after
		/// the config is handed over, so it sees the new config.
		/// </summary>
		private void SearchConfigChanged()
		{
			Title = SearchConfig.Name;
			SearchControl.SearchConfig = SearchConfig;
			IsConfigValid = SearchControl.InitSearch();
			// Raised on the child rather than on this screen; that event also triggers the
			// constructor's handler, which copies both sizes here again.
			SearchControl.NotifyOfPropertyChange(nameof(ComputedWidth));
		}

		/// <summary>
		/// Looks only at the first result table and returns false when there is none. The table's
		/// group reference is lazy-loaded before the group's config file name is passed to
		/// GroupInitBL.IsAlkis.
		/// </summary>
		private bool IsAlkis()
		{
			var table = SearchConfig.ResultTables.FirstOrDefault();
			if (table == null) return false;

			var dataTable = Globals.InfoDev.ProjektManagementDataStoreBL.GetTable(table.Id);
			dataTable.GroupReference.LazyLoad();
			var group = dataTable.Group;
			return GroupInitBL.IsAlkis(group.ConfigFileName);
		}
		#endregion
	}
}
