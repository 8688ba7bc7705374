using System;

// ReSharper disable InconsistentNaming
namespace CynoDor.Project.Contracts.Annotations
{
    /// <summary>
    ///     Specify how method treats collection-like argument via <see cref="CollectionAccessAttribute" />: <see cref="CollectionAccessType.None" />,
    ///     <see cref="CollectionAccessType.Read" />, <see cref="CollectionAccessType.ModifyExistingContent" />, <see cref="CollectionAccessType.UpdatedContent" />
    /// </summary>
    [Flags]
    public enum CollectionAccessType
    {
        /// <summary>
        /// No bits set, so a flag test against None always fails.
        /// </summary>
        None = 0,

        Read = 1,

        /// <summary>
        /// Updating content also counts as modifying, so a test for ModifyExistingContent matches
        /// UpdatedContent too.
        /// </summary>
        ModifyExistingContent = 2,

        /// <summary>
        /// Combines ModifyExistingContent with bit 4, giving the value 6.
        /// </summary>
        UpdatedContent = ModifyExistingContent | 4
    }
}
