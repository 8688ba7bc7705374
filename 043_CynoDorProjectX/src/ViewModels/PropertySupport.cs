using System;
using System.Linq.Expressions;

namespace CynoDor.ProjectX.ViewModels
{
    /// <summary>
    /// The name of a property from an expression, for change notification: () => Groups gives "Groups"
    /// </summary>
    public static class PropertySupport
    {
        public static string ExtractPropertyName<T>(Expression<Func<T>> propertyExpression)
        {
            return ((MemberExpression)propertyExpression.Body).Member.Name;
        }
    }
}
