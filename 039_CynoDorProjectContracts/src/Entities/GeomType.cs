/*
 * Declares GeomType, an empty class with only a public parameterless constructor.
 */
namespace CynoDor.Project.Contracts.Entities
{
    public class GeomType
    {
        public GeomType() { }

    }
}
