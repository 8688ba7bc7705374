using System;
using System.Windows.Threading;

namespace MarketplaceContentManagement
{
    /// <summary>
    /// Runs work on the UI dispatcher's thread as Dispatcher.Invoke(Action) does: at once when the caller is on that
    /// thread, else queued at Send priority and waited for. Mono's WindowsBase (where the library runs outside
    /// Windows) has no Invoke(Action) and runs no queue for the own thread, so the own-thread case is run directly.
    /// </summary>
    internal static class DispatcherExtensions
    {
        internal static void InvokeOnUi(this Dispatcher dispatcher, Action action)
        {
            if (dispatcher.CheckAccess())
            {
                action();
            }
            else
            {
                dispatcher.Invoke(DispatcherPriority.Send, action);
            }
        }
    }
}
