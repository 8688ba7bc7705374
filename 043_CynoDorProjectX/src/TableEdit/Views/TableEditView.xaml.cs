namespace CynoDor.ProjectX.TableEdit.Views
{
	/// <summary>
	/// Interaction logic for TableEditView.xaml: the window of TableEditViewModel (EntryPoints.ShowTablebrowser).
	/// </summary>
	public partial class TableEditView
	{
		public TableEditView()
		{
			InitializeComponent();
		}
	}
}
