/*
 * Makes a plain left click on a data grid row toggle that row's selection, so rows build up a
 * multi-selection without holding a key. Clicks with Ctrl or Shift held, or clicks that land
 * outside any row, go to the grid's normal selection handling.
 */
using System.Windows.Controls;
using System.Windows.Input;
using JetBrains.Annotations;

namespace CynoDor.ProjectX.Search.Controls
{
	[UsedImplicitly]
	public class MultiSelectDataGrid : DataGrid
	{
		#region Constructor
		public MultiSelectDataGrid()
		{
			PreviewMouseLeftButtonDown += PreviewMouseLeftButtonDown2;
		}
		#endregion

		#region Events

		void PreviewMouseLeftButtonDown2(object sender, System.Windows.Input.MouseButtonEventArgs e)
		{
			var row = this.TryFindFromPoint<DataGridRow>(e.GetPosition(this));
			var modifiers = Keyboard.PrimaryDevice.Modifiers;
			if (!row.IsNotNull() || System.Convert.ToInt32(modifiers & ModifierKeys.Control) != 0 ||
			    System.Convert.ToInt32(modifiers & ModifierKeys.Shift) != 0) return;
			row.IsSelected = !row.IsSelected;
			// Marking the preview event handled keeps the DataGrid's own click handling from
			// running, which would otherwise replace the selection with just this row.
			e.Handled = true;
		}
		#endregion
	}
}
