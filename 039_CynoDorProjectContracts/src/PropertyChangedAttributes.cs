using System;

// Only these entities declare PropertyChanged over plain auto-properties and are woven; the other entities already hold
// their notifying setters (generated or woven before) and would notify twice if woven again.
[assembly: PropertyChanged.FilterType(@"CynoDor\.Project\.Contracts\.Entities\.(Macro|MetaDataConfig|RecycleBinTable|DatabasePath|Column)$")]

namespace PropertyChanged
{
    /// <summary>
    /// PropertyChanged.Fody's attributes (the weaver reads them by name). SuppressPropertyChangedWarnings is here also
    /// allowed on events, as the entity files place it; the served package's attribute assembly allows no events.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Event)]
    internal sealed class SuppressPropertyChangedWarningsAttribute : Attribute
    {
    }

    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    internal sealed class FilterTypeAttribute : Attribute
    {
        public FilterTypeAttribute(string filter)
        {
        }
    }
}
