namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Arguments of PropertyChanging2: the property, its new value, and the message a handler sets
    /// to veto the change.
    /// </summary>
    public class PropertyChanging2EventArgs : System.EventArgs
    {
        public PropertyChanging2EventArgs(string propertyName, object newValue)
        {
            PropertyName = propertyName;
            NewValue = newValue;
        }

        public string PropertyName { get; }
        public object NewValue { get; }
        /// <summary>
        /// Empty: the change may go ahead.
        /// </summary>
        public string Message { get; set; }
    }
}
