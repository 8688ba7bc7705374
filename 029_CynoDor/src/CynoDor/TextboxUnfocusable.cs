/*
 * A text box that never keeps focus: each WM_SETFOCUS message is rewritten as WM_KILLFOCUS before
 * the base window procedure handles it.
 */
using System.Windows.Forms;
namespace CynoDor
{
	[global::System.Runtime.InteropServices.ComVisible(false)]
	public class TextboxUnfocusable : TextBox
	{
		public TextboxUnfocusable() : base()
		{
		}
		const int WM_SETFOCUS = 0x7;
		const int WM_KILLFOCUS = 0x8;
		protected override void WndProc(ref Message m)
		{
			if (m.Msg == WM_SETFOCUS) {
				m.Msg = WM_KILLFOCUS;
			}
			base.WndProc(ref m);
		}
	}
}
