using System.Reflection;

namespace CynoDor.Shared.Tools
{
    class AssemblyInfo
    {
        public static Assembly GetEntryAssembly()
        {
            // GetEntryAssembly is null when called from unmanaged code, so the caller's assembly
            // is used then.
            Assembly callingAssembly = System.Reflection.Assembly.GetEntryAssembly();
            if ((callingAssembly == null))
                callingAssembly = System.Reflection.Assembly.GetCallingAssembly();

            return callingAssembly;
        }

        public static Assembly GetExecutingAssembly()
        {
            return System.Reflection.Assembly.GetExecutingAssembly();
        }
    }
}
