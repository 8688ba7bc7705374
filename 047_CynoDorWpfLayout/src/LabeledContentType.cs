namespace CynoDor.Wpf.Layout
{
    /// <summary>
    /// The editor LabeledContentControl builds beside its label. None and Custom build none.
    /// </summary>
    public enum LabeledContentType
    {
        None,
        Custom,
        Label,
        TextBox,
        ComboBox,
        DatePicker,
        CheckBox
    }
}
