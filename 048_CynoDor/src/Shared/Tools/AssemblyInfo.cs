using System.Reflection;

namespace CynoDor.Shared.Tools
{
    internal class AssemblyInfo
    {
        public static Assembly GetEntryAssembly()
        {
            Assembly ret = Assembly.GetEntryAssembly();
            if (ret == null)
            {
                ret = Assembly.GetCallingAssembly();
            }
            return ret;
        }

        public static Assembly GetExecutingAssembly()
        {
            return Assembly.GetExecutingAssembly();
        }
    }
}
