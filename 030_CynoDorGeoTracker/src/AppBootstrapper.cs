/*
 * Configures Caliburn.Micro for the add-in's windows, so views and view models are looked up in
 * this assembly and in the assembly of AboutViewModel. On exit the base handling runs first, then
 * the current thread's dispatcher is shut down. Unhandled dispatcher exceptions go to the base
 * handler first and are then shown through Globals.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.Windows.Threading;
using Caliburn.Micro;
using CynoDor.SharedUI.Windows.About.ViewModels;

namespace CynoDor.GeoTracker
{
    /// <summary>
    /// Caliburn bootstrapper for the addin's views and view models
    /// </summary>
    internal class AppBootstrapper : BootstrapperBase
    {
        /// <summary>
        /// Passing false stops Caliburn from hooking a WPF Application object, and Initialize then
        /// applies this configuration.
        /// </summary>
        public AppBootstrapper() : base(false)
        {
            this.Initialize();
        }

        /// <summary>
        /// Assemblies that hold views and view models
        /// </summary>
        protected override IEnumerable<Assembly> SelectAssemblies()
        {
            return new[]
            {
                Assembly.GetExecutingAssembly(),
                Assembly.GetAssembly(typeof(AboutViewModel))
            };
        }

        protected override void OnStartup(object sender, StartupEventArgs e)
        {
        }

        protected override void OnExit(object sender, EventArgs e)
        {
            base.OnExit(sender, e);
            Dispatcher.CurrentDispatcher.InvokeShutdown();
        }

        protected override void OnUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            base.OnUnhandledException(sender, e);
            Globals.Info.Message.Show(e.Exception);
        }
    }
}
