using System;

namespace CynoDor.Project.Contracts.Annotations
{
    /// <summary>
    ///     Marks publicly available API which should not be removed and so is treated as used (030 marks its view model
    ///     properties with it).
    /// </summary>
    [AttributeUsage(AttributeTargets.All, Inherited = false)]
    public sealed class PublicAPIAttribute : Attribute
    {
    }
}
