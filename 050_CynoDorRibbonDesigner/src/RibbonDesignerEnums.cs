#region using
#endregion using

namespace CynoDor.RibbonDesigner
{
    #region Delegates
    /// <summary>
    /// File open handler
    /// </summary>
    /// <param name="sender">Opened AddInFile</param>
    public delegate void AddInFileOpenHandler(AddInFile sender);
    /// <summary>
    /// Handler for the ResetSelectedVIDelegate
    /// </summary>
    /// <param name="vi">Selected view item</param>
    public delegate void ResetSelectedVIHandler(MiUiBaseVI vi);
    #endregion // Delegates
}
