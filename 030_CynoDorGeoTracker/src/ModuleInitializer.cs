/// <summary>
/// Called when the assembly is loaded. Starts the Caliburn bootstrapper.
/// </summary>
public static class ModuleInitializer
{
    [System.Runtime.CompilerServices.ModuleInitializer]
    public static void Initialize()
    {
        // Constructing the bootstrapper is enough; its constructor runs Caliburn initialization.
        new CynoDor.GeoTracker.AppBootstrapper();
    }
}
