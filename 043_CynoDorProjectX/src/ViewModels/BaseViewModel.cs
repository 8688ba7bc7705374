/*
 * Base view model offering string-named change notification over Caliburn.Micro's
 * NotifyOfPropertyChange.
 */
using Caliburn.Micro;

namespace CynoDor.ProjectX.ViewModels
{
    public class BaseViewModel : ViewAware
    {
        protected void OnPropertyChanged(string propertyName) => NotifyOfPropertyChange(propertyName);
    }
}
