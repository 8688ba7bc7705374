/*
 * Two group-collection metadata actions: adding a map, deleting a group.
 */
using System.Windows;

namespace CynoDor.Project.Contracts.Entities
{
    public enum GroupCollectionMetaDataAction
    {
        AddMap,
        DeletedGroup
    }

}
