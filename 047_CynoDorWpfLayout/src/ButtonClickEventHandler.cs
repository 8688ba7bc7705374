namespace CynoDor.Wpf.Layout
{
    /// <summary>
    /// Handler of DialogLayoutControl.ButtonClick.
    /// </summary>
    public delegate void ButtonClickEventHandler(object sender, ButtonClickEventArgs e);
}
