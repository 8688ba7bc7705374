/*
 * Contract for removing or refreshing a GroupCollection's ribbon entry, each returning a bool,
 * with an event for changes to group collections.
 */
using System;
using CynoDor.Project.Contracts.Entities;

namespace CynoDor.Project.Contracts.Interfaces
{
    public interface ICollectionChooserHelper
    {
        event EventHandler GroupCollectionsChanged;
        bool RemoveGroupCollectionFromRibbon(GroupCollection groupCollection);
        bool RefreshGroupCollectionInRibbon(GroupCollection groupCollection);
    }
}
