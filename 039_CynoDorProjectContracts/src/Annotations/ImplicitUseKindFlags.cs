using System;

// ReSharper disable InconsistentNaming

namespace CynoDor.Project.Contracts.Annotations
{
    /// <summary>
    ///     Specify how marked symbol used implicitly and should not be reported as unused via <see cref="UsedImplicitlyAttribute" />: <see cref="ImplicitUseKindFlags.Default" />, <see cref="ImplicitUseKindFlags.Access" />, <see cref="ImplicitUseKindFlags.Assign" />,
    ///     <see cref="ImplicitUseKindFlags.InstantiatedWithFixedConstructorSignature" />,
    ///     <see cref="ImplicitUseKindFlags.InstantiatedNoFixedConstructorSignature" />.
    /// </summary>
    [Flags]
    public enum ImplicitUseKindFlags
    {
        /// <summary>
        /// Value 7 (1|2|4); it does not include InstantiatedNoFixedConstructorSignature (8).
        /// </summary>
        Default = Access | Assign | InstantiatedWithFixedConstructorSignature,

        /// <summary>Only entity marked with attribute considered used.</summary>
        Access = 1,

        /// <summary>Indicates implicit assignment to a member.</summary>
        Assign = 2,

        /// <summary>
        ///     Indicates implicit instantiation of a type with fixed constructor signature. That means any unused constructor
        ///     parameters wont be reported as such.
        /// </summary>
        InstantiatedWithFixedConstructorSignature = 4,

        /// <summary>Indicates implicit instantiation of a type.</summary>
        InstantiatedNoFixedConstructorSignature = 8
    }
}
