using System.Reflection;

using System.Windows.Controls;

namespace CynoDor.Shared.Tools
{
    public class AssemblyInfo
    {

        public static Assembly GetEntryAssembly()
        { 
            Assembly ass = Assembly.GetEntryAssembly();
            
            if (ass == null)
            {
                ass = Assembly.GetCallingAssembly();
            }
            

            return ass;

        }
        
        public static Assembly GetExecutingAssembly()
        {
            return Assembly.GetExecutingAssembly();
        }
    }
}
