using System;

// ReSharper disable InconsistentNaming

namespace CynoDor.Project.Contracts.Annotations
{
    /// <summary>
    ///     Condition for a method parameter, rearding a <see cref="AssertionMethodAttribute" />: <see cref="AssertionConditionType.IS_TRUE" />,
    ///     <see cref="AssertionConditionType.IS_FALSE" />, <see cref="AssertionConditionType.IS_NULL" />,
    ///     <see cref="AssertionConditionType.IS_NOT_NULL" />
    /// </summary>
    public enum AssertionConditionType
    {
        /// <summary>
        ///     Designates a <see cref="bool" /> parameter of a method indicating elimination of an execution path.
        /// </summary>
        IS_TRUE,

        /// <summary>
        ///     Designates a <see cref="bool" /> parameter of a method indicating elimination of an execution path.
        /// </summary>
        IS_FALSE,

        /// <summary>
        ///     Special value for <see cref="Object" /> parameters when they should be <see langword="null" />
        /// </summary>
        IS_NULL,

        /// <summary>
        ///     Special value for <see cref="Object" /> parameters when they should be not <see langword="null" />
        /// </summary>
        IS_NOT_NULL
    }
}
