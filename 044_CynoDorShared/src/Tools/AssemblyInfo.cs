using System.Reflection;

namespace CynoDor.Shared.Tools
{
    public class AssemblyInfo
    {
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
