using System.Reflection;

namespace CynoDor.Extensions.ReflectionExtensions
{
    public static class AssemblyReflectionExtensions
    {
        /// <summary>
        /// The assembly's trademark (AssemblyTrademark), "" when it has none.
        /// </summary>
        public static string GetTrademark(this Assembly assembly)
        {
            var attr = assembly.GetCustomAttribute<AssemblyTrademarkAttribute>();
            return attr == null ? "" : attr.Trademark;
        }
    }
}
