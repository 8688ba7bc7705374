/*
 * Declares a CLS-compliant interface with a replaceable IGisData and a read-only IGisApplication,
 * and suppresses warning 1591 (missing XML docs) around it.
 */
#pragma warning disable 1591

namespace CynoDor.Contracts.Gis {
    using System;
    using System.Windows.Forms;
    
    [System.CLSCompliant(true)]
    public interface IGisMain
    {
        // プロパティ
        IGisData GisData { get; set; }
        IGisApplication GisApplication { get; }


    }
}
#pragma warning restore 1591
