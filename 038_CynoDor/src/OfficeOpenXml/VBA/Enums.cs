using System;
using System.Runtime.InteropServices;

namespace OfficeOpenXml.VBA
{
    /// <summary>
    /// Specifies the type of visual basic module.
    /// </summary>
    [ComVisible(true)]
    public enum eModuleType
    {
        /// <summary>
        /// Document module
        /// </summary>
        Document, //0
        /// <summary>
        /// regulare module
        /// </summary>
        Module, //1
        /// <summary>
        /// Class module
        /// </summary>
        Class, //2
        /// <summary>
        /// Designer module
        /// </summary>
        Designer //3
    }

    /// <summary>
    /// Tells whether a module attribute value is stored as a string or not.
    /// </summary>
    [ComVisible(true)]
    public enum eAttributeDataType
    {
        String = 0,
        NonString = 1
    }
    
    /// <summary>
    /// Callback that receives the new module name when it changes.
    /// </summary>
    internal delegate void ModuleNameChange(string value);
}
