/*
 * A metadata record with Type, Ref, Ref2, Key and Value, all read-only strings.
 */
using CynoDor.Project.Contracts.Attributes;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IMetaData
    {
        string Type { get; }
        string Ref { get; }
        string Ref2 { get; }

        string Key { get; }
        string Value { get; }
    }
}
