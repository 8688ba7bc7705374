using System;

namespace CynoDor.SharedUI.Annotations
{
    /// <summary>
    /// Marks a public view-model method as a command the view calls (e.g. through a Caliburn action).
    /// </summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class CommandAttribute : Attribute
    {
    }
}
