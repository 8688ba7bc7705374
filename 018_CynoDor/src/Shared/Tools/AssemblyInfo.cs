using System.Reflection;

// ReSharper disable once CheckNamespace
namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Information about an assembly
    /// </summary>
    public class AssemblyInfo
    { 
        /// <summary>
        /// Returns the entry assembly or the calliing assembly if the entry one does not exist.
        /// </summary>
        /// <returns></returns>
        public static Assembly GetEntryAssembly() 
        { 
            return Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly(); 
        }

        public static Assembly GetExecutingAssembly()
        {
            return Assembly.GetExecutingAssembly();
        }
    }
}
