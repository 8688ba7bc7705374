/*
 * Derives from the WPF DatePicker and adds no members; only its type differs from the base.
 */
using System.Windows.Controls;

namespace CynoDor.ProjectX.Search.Controls
{
	class BorderlessDatePicker : DatePicker
	{
	}
}
