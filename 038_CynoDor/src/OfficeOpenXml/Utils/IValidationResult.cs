using System;
using System.Runtime.InteropServices;

namespace OfficeOpenXml.Utils
{
    /// <summary>
    /// Interface od list validation objects
    /// Implements a fluent interface
    /// </summary>
    [ComVisible(true)]
    public interface IValidationResult
    {
        /// <summary>
        /// Validates that the IF is true
        /// </summary>
        /// <returns>Throws an ArgumentException on error</returns>
        void IsTrue();

        /// <summary>
        /// Validates that the IF is false
        /// </summary>
        /// <returns>Throws an ArgumentException on error</returns>
        void IsFalse();
    }
}
