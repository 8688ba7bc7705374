// Stand-in for Caliburn.Micro's BootstrapperBase (WPF): hooks the WPF Application, serves IoC, calls Configure.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.Windows.Threading;

namespace Caliburn.Micro
{
    public abstract class BootstrapperBase
    {
        private readonly bool useApplication;
        private bool isInitialized;
        private IWindowManager windowManager;

        protected BootstrapperBase(bool useApplication = true)
        {
            this.useApplication = useApplication;
        }

        public void Initialize()
        {
            if (isInitialized) return;
            isInitialized = true;
            foreach (var assembly in SelectAssemblies())
                if (!ViewLocator.Assemblies.Contains(assembly)) ViewLocator.Assemblies.Add(assembly);
            if (useApplication && Application.Current != null)
            {
                Application.Current.Startup += OnStartup;
                Application.Current.Exit += OnExit;
                Application.Current.DispatcherUnhandledException += OnUnhandledException;
            }
            IoC.GetInstance = GetInstance;
            IoC.GetAllInstances = GetAllInstances;
            IoC.BuildUp = BuildUp;
            Configure();
        }

        protected virtual void Configure() { }

        protected virtual IEnumerable<Assembly> SelectAssemblies() => new[] { GetType().Assembly };

        /// <summary>Without a container: one window manager, every other type made new.</summary>
        protected virtual object GetInstance(Type service, string key)
        {
            if (service == typeof(IWindowManager) || service == typeof(WindowManager))
                return windowManager ?? (windowManager = new WindowManager());
            return Activator.CreateInstance(service);
        }

        protected virtual IEnumerable<object> GetAllInstances(Type service) => new[] { GetInstance(service, null) };

        protected virtual void BuildUp(object instance) { }

        protected virtual void OnStartup(object sender, StartupEventArgs e) { }

        protected virtual void OnExit(object sender, EventArgs e) { }

        protected virtual void OnUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e) { }

        protected void DisplayRootViewFor<TViewModel>(IDictionary<string, object> settings = null)
        {
            IoC.Get<IWindowManager>().ShowWindow(IoC.GetInstance(typeof(TViewModel), null), null, settings);
        }
    }
}
