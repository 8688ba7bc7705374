/*
 * A named module with help text and a list of IMetaData entries.
 */
using System.Collections.Generic;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface IModuleDefault
    {
        string Name { get; }
        string Help { get; }

        List<IMetaData> MetaDatas { get; }
    }
}
