using System.Windows.Forms;

namespace CynoDor.Shared.Error.Views
{
    public class TextboxUnfocusable : TextBox
    {
        private const int WM_SETFOCUS = 0x7;
        private const int WM_KILLFOCUS = 0x8;

        /// <summary>
        /// Any focus message reaches the base box as a loss of focus, so the caret never shows.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            // Turn focus into loss of focus,
            // so users can't select text by keyboard
            if (m.Msg == WM_SETFOCUS) m.Msg = WM_KILLFOCUS;

            base.WndProc(ref m);
        }
    }
}
