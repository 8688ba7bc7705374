/*
 * A named entity with Id and Name from INamedEntity that also exposes read-only Content text.
 */
namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IContentEntity : INamedEntity
    {
        string Content { get; }
    }
}
