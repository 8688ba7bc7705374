/*
 * Derives from the WPF GroupBox and adds no members of its own.
 */
using System.Windows.Controls;

namespace CynoDor.ProjectX.Search.Controls
{
	public class TileBox : GroupBox
	{
	}
}
