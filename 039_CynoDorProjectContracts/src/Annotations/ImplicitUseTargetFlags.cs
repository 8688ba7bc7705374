using System;

namespace CynoDor.Project.Contracts.Annotations
{
    /// <summary>
    ///     Specify what is considered to be used implicitly via <see cref="UsedImplicitlyAttribute" /> when marked with
    ///     <see cref="ImplicitUseTargetFlags.WithMembers" /> or <see cref="ImplicitUseTargetFlags.WithInheritors" />:
    ///     <see cref="ImplicitUseTargetFlags.Default" />, <see cref="ImplicitUseTargetFlags.Itself" />,
    ///     <see cref="ImplicitUseTargetFlags.Members" />, <see cref="ImplicitUseTargetFlags.WithMembers" />,
    ///     <see cref="ImplicitUseTargetFlags.WithInheritors" />.
    /// </summary>
    [Flags]
    public enum ImplicitUseTargetFlags
    {
        /// <summary>
        /// Equal to Itself, so Default and Itself both have the value 1.
        /// </summary>
        Default = Itself,
        /// <summary>
        /// Members alone is 2, and WithMembers is 3, so it includes Itself.
        /// </summary>
        Itself = 1,

        /// <summary>Members of entity marked with attribute are considered used.</summary>
        Members = 2,

        /// <summary> Entity marked with attribute and all its members considered used.</summary>
        WithMembers = Itself | Members,

        /// <summary>
        ///     Entity marked with attribute and all its inheritors considered used.
        /// </summary>
        WithInheritors = 4,
    }
}
