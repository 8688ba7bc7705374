using System;

namespace CynoDor.Gis
{
    /// <summary>
    /// Base class for common GIS methods.
    /// </summary>
    [Serializable]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public abstract class BaseCommonGis : Contracts.Gis.IGisCommon
    {
        /// <summary>
        /// Is GIS izitialized?
        /// </summary>
        private bool _IsInitialized;

        /// <summary>
        /// Is GIS izitialized?
        /// </summary>
        public bool IsInitialized
        {
            // Plain flag with no side effects. It reads false until something sets it.
            get { return _IsInitialized; }
            set { _IsInitialized = value; }
        }

        /// <summary>
        /// Each adapter supplies its own quote handling for its command syntax.
        /// </summary>
        public abstract string HandleQuotes(string val);

    }
}
