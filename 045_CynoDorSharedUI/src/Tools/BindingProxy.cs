using System.Windows;

namespace CynoDor.SharedUI.Util
{
    /// <summary>
    /// Being a Freezable lets the proxy inherit the DataContext as a resource, so elements outside
    /// the visual tree can bind through Data.
    /// </summary>
    public class BindingProxy : System.Windows.Freezable
    {
        #region Overrides of Freezable

        /// <summary>
        /// Required by Freezable for cloning; the clone starts with Data unset.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new BindingProxy();
        }

        #endregion

        public object Data
        {
            get => GetValue(DataProperty);
            set => SetValue(DataProperty, value);
        }

        // Using a DependencyProperty as the backing store for Data.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty DataProperty =
            DependencyProperty.Register("Data", typeof(object), typeof(BindingProxy), new UIPropertyMetadata(null));
    }
}
