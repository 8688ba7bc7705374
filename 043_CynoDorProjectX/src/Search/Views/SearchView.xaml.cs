using MahApps.Metro.Controls;

namespace CynoDor.ProjectX.Search.Views
{
	/// <summary>
	/// Interaction logic for SearchView.xaml
	/// </summary>
	public partial class SearchView
	{
		#region Constructor
		/// <summary>
		/// Code-behind for the search window; the panel is bound to the SearchControl content
		/// control.
		/// </summary>
		public SearchView()
		{
			InitializeComponent();
		}
		#endregion
	}
}
