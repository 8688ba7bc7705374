namespace CynoDor.Wpf.Layout
{
    /// <summary>
    /// The footer button of a DialogLayoutControl that was clicked.
    /// </summary>
    public enum DialogLayoutButtonType
    {
        Ok,
        Cancel,
        Help
    }
}
