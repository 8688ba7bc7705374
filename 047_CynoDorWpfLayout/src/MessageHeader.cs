namespace CynoDor.Wpf.Layout
{
    using System.Windows.Controls;

    /// <summary>
    /// Content shown in the header of a DialogLayoutControl below the header text.
    /// </summary>
    public class MessageHeader : ContentControl
    {
    }
}
