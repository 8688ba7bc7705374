/*
 * Base identity for entities: a Guid Id and a Name, both read-only.
 */
using System;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface INamedEntity
    {
        Guid Id { get; }
        string Name { get; }
    }
}
