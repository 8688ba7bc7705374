/*
 * Carries which dialog layout button was clicked, as event data fixed when the arguments are
 * created.
 */
using System;

namespace CynoDor.Wpf.Layout
{
    public class ButtonClickEventArgs : EventArgs
    {
        public readonly DialogLayoutButtonType ButtonType;
        public ButtonClickEventArgs(DialogLayoutButtonType buttonType)
        {
            this.ButtonType = buttonType;
        }
    }

}
