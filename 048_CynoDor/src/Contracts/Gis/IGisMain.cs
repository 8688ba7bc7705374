/*
 * Contract exposing a settable IGisData and a get-only IGisApplication.
 */
using System;

namespace CynoDor.Contracts.Gis
{
    [CLSCompliant(true)]
    public interface IGisMain
    {
        /// <summary>
        /// The setter lets callers replace the data object at any time.
        /// </summary>
        IGisData GisData { get; set; }

        IGisApplication GisApplication { get; }
        
    }
}
