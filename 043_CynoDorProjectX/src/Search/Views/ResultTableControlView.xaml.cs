using System.Windows.Controls;

namespace CynoDor.ProjectX.Search.Views
{
	/// <summary>
	/// Interaction logic for ResultTableControlView.xaml
	/// </summary>
	public partial class ResultTableControlView
	{
		#region Constructor
		/// <summary>
		/// Code-behind for a result tab; the view holds no logic of its own.
		/// </summary>
		public ResultTableControlView()
		{
			InitializeComponent();
		}
		#endregion
    }
}
