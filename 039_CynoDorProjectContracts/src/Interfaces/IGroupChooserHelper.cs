/*
 * Each refresh or close method has a matching event; the event's bool argument matches the bool
 * parameter of RefreshGroupChooser.
 */
using System;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IGroupChooserHelper
    {
        event EventHandler<bool> RefreshGroupChooserEvent;
        void RefreshGroupChooser(bool refreshGroups = false);
        event EventHandler CloseGroupChooserEvent;
        void CloseGroupChooser();
    }
}
