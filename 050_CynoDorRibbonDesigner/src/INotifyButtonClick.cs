/*
 * Declares a ButtonClick event and a RaiseButtonClick method that takes the sender object.
 */
using System;
using Fluent;
using System.Windows.Controls;

namespace CynoDor.RibbonDesigner
{
    public interface INotifyButtonClick
    {
        event EventHandler ButtonClick;
        void RaiseButtonClick(object sender);
    }
}
