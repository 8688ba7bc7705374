namespace CynoDor.Wpf.Layout
{
    /// <summary>
    /// Handler of DialogLayoutControl.ButtonClick.
    /// </summary>
    public delegate void ButtonClickEventHander(object sender, ButtonClickEventArgs e);
}
