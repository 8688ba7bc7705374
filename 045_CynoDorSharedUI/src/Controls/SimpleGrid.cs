using System.Windows.Controls;

namespace CynoDor.SharedUI.Controls
{
    /// <summary>
    /// The grid 037's shell view lays its content in (a plain Grid).
    /// </summary>
    public class SimpleGrid : Grid
    {
    }

    /// <summary>
    /// The check box 043's search masks create (a plain CheckBox).
    /// </summary>
    public class CheckBox : System.Windows.Controls.CheckBox
    {
    }
}
