// Stand-in for Caliburn.Micro's IWindowManager/WindowManager (WPF): finds the view by name, shows it in a Window bound to the model.
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;

namespace Caliburn.Micro
{
    public interface IWindowManager
    {
        bool? ShowDialog(object rootModel, object context = null, IDictionary<string, object> settings = null);
        void ShowWindow(object rootModel, object context = null, IDictionary<string, object> settings = null);
    }

    public class WindowManager : IWindowManager
    {
        public virtual bool? ShowDialog(object rootModel, object context = null, IDictionary<string, object> settings = null)
        {
            return CreateWindowAsync(rootModel, true, context, settings).Result.ShowDialog();
        }

        public virtual void ShowWindow(object rootModel, object context = null, IDictionary<string, object> settings = null)
        {
            CreateWindowAsync(rootModel, false, context, settings).Result.Show();
        }

        /// <summary>Completes at once: the view is made, bound (name conventions: ViewModelBinder), given the settings and the model activated.</summary>
        protected virtual Task<Window> CreateWindowAsync(object rootModel, bool isDialog, object context, IDictionary<string, object> settings)
        {
            var view = ViewLocator.LocateForModel(rootModel);
            var window = view as Window ?? new Window { Content = view, SizeToContent = SizeToContent.WidthAndHeight };
            window.DataContext = rootModel;
            if (rootModel is IHaveDisplayName named && !string.IsNullOrEmpty(named.DisplayName)
                && !System.Windows.Data.BindingOperations.IsDataBound(window, Window.TitleProperty))
                window.Title = named.DisplayName;
            if (settings != null)
                foreach (var setting in settings)
                    window.GetType().GetProperty(setting.Key)?.SetValue(window, setting.Value);
            ViewModelBinder.Bind(rootModel, view, context);
            (rootModel as IActivate)?.ActivateAsync(CancellationToken.None);
            if (rootModel is IDeactivate deactivate)
                window.Closed += (s, e) => deactivate.DeactivateAsync(true, CancellationToken.None);
            return Task.FromResult(window);
        }
    }
}
