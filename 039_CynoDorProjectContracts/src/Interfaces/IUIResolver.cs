/*
 * Uses reflection to pick the visible properties of a type and value, to test one PropertyInfo,
 * and to resolve reference-type values.
 */
using System;
using System.Reflection;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IUIResolver
    {
        object ResolveReferenceTypes(object value);
        PropertyInfo[] GetVisibleProperties(Type type, object value);
        bool IsPropertyVisible(PropertyInfo propertyInfo);
    }
}
