using System.Windows.Forms;

namespace CynoDor.Shared.Error.Views
{
	/// <summary>
	/// Text box that never takes the focus.
	/// </summary>
	public class TextboxUnfocusable : System.Windows.Forms.TextBox
	{

		const int WM_SETFOCUS = 0x7;
		const int WM_KILLFOCUS = 0x8;

		protected override void WndProc(ref System.Windows.Forms.Message m)
		{

			if (m.Msg == WM_SETFOCUS)
			{
				// Every focus gain is turned into a focus loss, so the box never shows a caret.
				m.Msg = WM_KILLFOCUS;
			}

			base.WndProc(ref m);
		}

	}
}
