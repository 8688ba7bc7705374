using System;
using System.Runtime.CompilerServices;
using CynoDor.GeoTracker;
using Xunit;

namespace CynoDor.Tests
{
    // CynoDor.GeoTracker (030). Its module initializer starts the Caliburn bootstrapper (a WPF class) when the assembly
    // loads, and every job goes through Globals, which holds the CynoDor.RibbonSDK.Addin (a WPF element): under Mono,
    // which has no WPF, no class of the add-in runs, so its jobs are followed through the code, not tested here.
    public class Part030_GeoTrackerTests
    {
        [Fact]
        public void Load_RunsTheModuleInitializer_WhichStartsTheBootstrapper()
        {
            var module = typeof(GeoTrackerAddIn).Assembly.ManifestModule;

            var e = Record.Exception(() => RuntimeHelpers.RunModuleConstructor(module.ModuleHandle));

            // Under Mono the bootstrapper's WPF signatures (StartupEventArgs) cannot be loaded.
            var load = Assert.IsType<TypeLoadException>(Assert.IsType<TypeInitializationException>(e).InnerException);
            Assert.Contains("AppBootstrapper", load.Message);
        }
    }
}
