#region using
using System.Windows;
#endregion


namespace CynoDor.RibbonDesigner
{
    #region Delegates
    /// <summary>
    /// Handler for PropertyChanging event
    /// </summary>
    public delegate void PropertyChanging2EventHandler(object sender, PropertyChanging2EventArgs args);
    #endregion // Delegates
}
